''' <summary>
''' Shows the current license validation result in a Windows form. The constructor loads the status
''' straight away, and the refresh button repeats that load. The status label turns green when the
''' result is usable and red otherwise. The folder button makes sure the license directory exists
''' before opening it.
''' </summary>
Public Class LicencaStatusForm
    Public Sub New()
        InitializeComponent()
        AppBranding.AplicarIcone(Me)
        AtualizarStatus()
    End Sub

    Private Sub AtualizarStatus()
        Dim result As XWLicenseValidationResult = XWMonitorLicenseContext.Refresh()
        LblStatusValor.Text = result.StatusText
        LblMensagemValor.Text = result.Message
        LblDiasValor.Text = result.DaysRemaining.ToString()
        ' The expiry is stored as UTC and shown in local time as day/month/year. A result with no
        ' expiry shows "-".
        LblExpiraValor.Text = If(result.ExpiresAtUtc.HasValue, result.ExpiresAtUtc.Value.LocalDateTime.ToString("dd/MM/yyyy HH:mm:ss"), "-")
        LblClienteValor.Text = If(String.IsNullOrWhiteSpace(result.CustomerName), "-", result.CustomerName)
        TxtCaminhoLicenca.Text = result.LicenseFilePath

        If result.IsUsable Then
            LblStatusValor.ForeColor = Drawing.Color.DarkGreen
        Else
            LblStatusValor.ForeColor = Drawing.Color.DarkRed
        End If
    End Sub

    Private Sub BtnAtualizar_Click(sender As Object, e As EventArgs) Handles BtnAtualizar.Click
        AtualizarStatus()
    End Sub

    Private Sub BtnAbrirPasta_Click(sender As Object, e As EventArgs) Handles BtnAbrirPasta.Click
        Dim folder As String = XWLicenseManager.GetLicenseDirectory()
        ' CreateDirectory does nothing if the folder already exists, so the folder is created
        ' first to give the open call a real path even before any license file exists.
        IO.Directory.CreateDirectory(folder)
        AberturaPeloSistema.Abrir(folder)
    End Sub

    Private Sub BtnFechar_Click(sender As Object, e As EventArgs) Handles BtnFechar.Click
        Close()
    End Sub
End Class
