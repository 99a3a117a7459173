Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' Certificate links are saved to the file the moment they are made, and the settings shared with
''' the caller are changed directly.
''' </summary>
Public Class CertificadosForm
    Private ReadOnly _settings As MonitorAppSettings
    Private ReadOnly _settingsStore As MonitorAppSettingsStore
    Private ReadOnly _destinatario As MonitorDestinatarioConfig
    Private _salvou As Boolean

    ''' <summary>
    ''' Works on the selected recipient. Each link saves at once; closing after a save answers
    ''' DialogResult.OK.
    ''' </summary>
    Public Sub New(settings As MonitorAppSettings, settingsStore As MonitorAppSettingsStore)
        InitializeComponent()
        AppBranding.AplicarIcone(Me)
        _settings = settings
        _settingsStore = settingsStore
        ' The returned object is the list entry itself, and NormalizarDestinatarios keeps the same
        ' objects when it rebuilds the list. Setting its thumbprint in Vincular therefore changes
        ' the entry stored in settings.
        _destinatario = settings.ObterDestinatarioSelecionado()
        GridCertificados.AutoGenerateColumns = False
        LblDestinatarioValor.Text = _destinatario.Cnpj & " - " & _destinatario.RazaoSocial
        ' The rows are bound to X509Certificate2 objects, which is what the DirectCast in
        ' BtnVincular_Click relies on.
        GridCertificados.DataSource = New ObterCertificado().ListarCertificadosPorCnpj(_destinatario.Cnpj)
        AtualizarVinculo()
    End Sub

    Private Sub AtualizarVinculo()
        LblVinculadoValor.Text = _destinatario.CertificadoConfigurado
    End Sub

    Private Sub Vincular(thumbprint As String)
        _destinatario.CertificadoThumbprint = thumbprint
        ' Save trims the thumbprint and rewrites the whole settings file.
        _settingsStore.Save(_settings)
        _salvou = True
        AtualizarVinculo()
    End Sub

    Private Sub BtnVincular_Click(sender As Object, e As EventArgs) Handles BtnVincular.Click
        If GridCertificados.CurrentRow Is Nothing Then Return
        Vincular(DirectCast(GridCertificados.CurrentRow.DataBoundItem, X509Certificate2).Thumbprint)
    End Sub

    Private Sub BtnAutomatico_Click(sender As Object, e As EventArgs) Handles BtnAutomatico.Click
        ' Blank means Automatico: ObterCertificado picks the match that expires last.
        Vincular(String.Empty)
    End Sub

    Private Sub BtnFechar_Click(sender As Object, e As EventArgs) Handles BtnFechar.Click
        Close()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Set before the base call, so a dialog closed by Fechar or the title bar still returns OK
        ' once a link was saved.
        If _salvou Then DialogResult = DialogResult.OK
        MyBase.OnFormClosing(e)
    End Sub
End Class
