''' <summary>
''' Edits the recipient list held in MonitorAppSettings. Rows bound from that list fill the text
''' boxes, and the buttons add or update, select or remove an entry. Each action then goes through
''' Salvar, which saves, flags the form for DialogResult.OK and rebinds the grid. The grid is
''' rebuilt after every change so it shows the normalized, reselected state that Save leaves behind.
''' </summary>
Public Class DestinatarioForm
    Private ReadOnly _settings As MonitorAppSettings
    Private ReadOnly _settingsStore As MonitorAppSettingsStore
    Private _salvou As Boolean

    ''' <summary>
    ''' Every action saves through the store at once, so the settings held by the caller never
    ''' differ from app-settings.txt; closing after any save answers DialogResult.OK.
    ''' </summary>
    Public Sub New(settings As MonitorAppSettings, settingsStore As MonitorAppSettingsStore)
        InitializeComponent()
        AppBranding.AplicarIcone(Me)
        _settings = settings
        _settingsStore = settingsStore
        GridDestinatarios.AutoGenerateColumns = False
        CarregarLista()
    End Sub

    Private Sub CarregarLista()
        ' This call may move the selection to the first recipient when the stored CNPJ is no
        ' longer in the list.
        Dim selecionado = _settings.ObterDestinatarioSelecionado()
        ' A copy is bound because NormalizarDestinatarios replaces settings.Destinatarios with a
        ' new list on every call, so a grid holding the old list would go stale.
        GridDestinatarios.DataSource = _settings.Destinatarios.ToList()
        LblSelecionadoValor.Text = If(selecionado Is Nothing, "-", selecionado.Cnpj & " - " & selecionado.RazaoSocial)
    End Sub

    Private Function DestinatarioDaLinha() As MonitorDestinatarioConfig
        If GridDestinatarios.CurrentRow Is Nothing Then Return Nothing
        ' Anything that is not a recipient yields Nothing, which each caller treats as no row
        ' chosen.
        Return TryCast(GridDestinatarios.CurrentRow.DataBoundItem, MonitorDestinatarioConfig)
    End Function

    Private Sub Salvar()
        _settingsStore.Save(_settings)
        _salvou = True
        CarregarLista()
    End Sub

    ''' <summary>
    ''' This also fires when CarregarLista rebinds the grid, refilling the boxes from the new
    ''' current row.
    ''' </summary>
    Private Sub GridDestinatarios_SelectionChanged(sender As Object, e As EventArgs) Handles GridDestinatarios.SelectionChanged
        Dim destinatario = DestinatarioDaLinha()
        If destinatario Is Nothing Then Return
        TxtCnpj.Text = destinatario.Cnpj
        TxtRazaoSocial.Text = destinatario.RazaoSocial
        TxtUf.Text = destinatario.Uf
    End Sub

    Private Sub BtnSalvar_Click(sender As Object, e As EventArgs) Handles BtnSalvar.Click
        ' Input without digits, such as "abc", normalizes to an empty string and is rejected.
        Dim cnpj = MonitorAppSettings.NormalizarCnpj(TxtCnpj.Text)
        If String.IsNullOrWhiteSpace(cnpj) Then
            MessageBox.Show("Informe o CNPJ do destinatario com os seus digitos.", "Destinatario", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' An update keeps the certificate already linked to the CNPJ.
        Dim existente = _settings.Destinatarios.FirstOrDefault(Function(item) item.Cnpj = cnpj)
        ' SalvarDestinatario also selects the saved CNPJ. RazaoSocial is trimmed later by the
        ' normalization in Save.
        _settings.SalvarDestinatario(New MonitorDestinatarioConfig With {
            .Cnpj = cnpj,
            .RazaoSocial = TxtRazaoSocial.Text,
            .Uf = TxtUf.Text.Trim().ToUpperInvariant(),
            .CertificadoThumbprint = If(existente Is Nothing, String.Empty, existente.CertificadoThumbprint)
        })
        Salvar()
    End Sub

    Private Sub BtnSelecionar_Click(sender As Object, e As EventArgs) Handles BtnSelecionar.Click
        Dim destinatario = DestinatarioDaLinha()
        If destinatario Is Nothing Then Return
        _settings.SelecionarCnpj(destinatario.Cnpj)
        Salvar()
    End Sub

    Private Sub BtnRemover_Click(sender As Object, e As EventArgs) Handles BtnRemover.Click
        Dim destinatario = DestinatarioDaLinha()
        If destinatario Is Nothing Then Return
        ' When the selected recipient is removed, the selection moves to the first remaining one,
        ' or is cleared if none remain.
        _settings.RemoverDestinatario(destinatario.Cnpj)
        Salvar()
    End Sub

    Private Sub BtnFechar_Click(sender As Object, e As EventArgs) Handles BtnFechar.Click
        Close()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If _salvou Then DialogResult = DialogResult.OK
        MyBase.OnFormClosing(e)
    End Sub
End Class
