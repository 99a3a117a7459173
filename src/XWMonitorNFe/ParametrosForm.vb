''' <summary>
''' Edits the general parameters: base folder, proxy, polling intervals, page size and startup
''' options. The constructor copies the settings into the controls, and numeric values are clamped
''' to each control's range. BtnSalvar copies them back, saves through the store, applies the
''' Windows startup choice and returns OK.
''' </summary>
Public Class ParametrosForm
    Private ReadOnly _settings As MonitorAppSettings
    Private ReadOnly _settingsStore As MonitorAppSettingsStore

    ''' <summary>
    ''' The values reach the settings only on Salvar, so Cancelar leaves them as they were.
    ''' </summary>
    Public Sub New(settings As MonitorAppSettings, settingsStore As MonitorAppSettingsStore)
        InitializeComponent()
        AppBranding.AplicarIcone(Me)
        _settings = settings
        _settingsStore = settingsStore

        TxtDiretorioBase.Text = settings.DiretorioBase
        TxtProxyServidor.Text = settings.ProxyServidor
        TxtProxyPorta.Text = settings.ProxyPorta
        TxtProxyUsuario.Text = settings.ProxyUsuario
        ' Load has already decrypted the password, so it is shown here as plain text.
        TxtProxySenha.Text = settings.ProxySenha
        DefinirValor(NumIntervaloComNovidade, settings.IntervaloComNovidadeMinutos)
        DefinirValor(NumIntervaloSemNovidade, settings.IntervaloSemNovidadeMinutos)
        DefinirValor(NumIntervaloErro, settings.IntervaloErroMinutos)
        DefinirValor(NumIntervaloMonitoramento, settings.IntervaloMonitoramentoAutomaticoMinutos)
        DefinirValor(NumRegistrosPorPagina, settings.RegistrosPorPagina)
        ChkMinimizarParaBandeja.Checked = settings.MinimizarParaBandeja
        ChkIniciarComWindows.Checked = settings.IniciarComWindows
        ChkNotificacaoAudivel.Checked = settings.NotificacaoAudivel
        ChkMonitoramentoAutomatico.Checked = settings.MonitoramentoAutomatico
        ' Shows what the registry holds, which may differ from the saved option.
        LblRegistroWindows.Text = If(WindowsStartupManager.EstaConfigurado(),
                                     "Inicializacao registrada no Windows para o usuario atual.",
                                     "Inicializacao nao registrada no Windows.")
    End Sub

    Private Shared Sub DefinirValor(campo As NumericUpDown, valor As Integer)
        ' Assigning a Value outside Minimum..Maximum throws. For example, with a range of 1 to 60,
        ' a stored 0 shows as 1 and 90 shows as 60. Salvar then writes the clamped number back to
        ' the settings.
        campo.Value = Math.Max(campo.Minimum, Math.Min(campo.Maximum, valor))
    End Sub

    Private Sub BtnSalvar_Click(sender As Object, e As EventArgs) Handles BtnSalvar.Click
        _settings.DiretorioBase = TxtDiretorioBase.Text.Trim()
        _settings.ProxyServidor = TxtProxyServidor.Text.Trim()
        _settings.ProxyPorta = TxtProxyPorta.Text.Trim()
        _settings.ProxyUsuario = TxtProxyUsuario.Text.Trim()
        ' The password is not trimmed, so its spaces are kept; Save encrypts it before writing.
        _settings.ProxySenha = TxtProxySenha.Text
        _settings.IntervaloComNovidadeMinutos = CInt(NumIntervaloComNovidade.Value)
        _settings.IntervaloSemNovidadeMinutos = CInt(NumIntervaloSemNovidade.Value)
        _settings.IntervaloErroMinutos = CInt(NumIntervaloErro.Value)
        _settings.IntervaloMonitoramentoAutomaticoMinutos = CInt(NumIntervaloMonitoramento.Value)
        _settings.RegistrosPorPagina = CInt(NumRegistrosPorPagina.Value)
        _settings.MinimizarParaBandeja = ChkMinimizarParaBandeja.Checked
        _settings.IniciarComWindows = ChkIniciarComWindows.Checked
        _settings.NotificacaoAudivel = ChkNotificacaoAudivel.Checked
        _settings.MonitoramentoAutomatico = ChkMonitoramentoAutomatico.Checked

        ' Saving comes first, so the file already holds the new choice even if registering the
        ' startup entry fails.
        _settingsStore.Save(_settings)
        WindowsStartupManager.Aplicar(_settings.IniciarComWindows)
        ' On a modal form this closes the dialog and returns OK to the caller.
        DialogResult = DialogResult.OK
    End Sub
End Class
