Imports System.Globalization

Public Class LicencaTestes
    Inherits TesteDoPrograma

    ''' <summary>
    ''' The directory is created first because File.WriteAllText fails when the folder is missing.
    ''' </summary>
    Private Shared Sub GravarNaPastaDaLicenca(nome As String, conteudo As String)
        Directory.CreateDirectory(XWLicenseManager.GetLicenseDirectory())
        File.WriteAllText(Path.Combine(XWLicenseManager.GetLicenseDirectory(), nome), conteudo)
    End Sub

    Private Shared Sub GravarTrial(inicio As DateTimeOffset, vistoPorUltimo As DateTimeOffset)
        ' The doubled braces are literal braces in String.Format. Both instants are written from
        ' UtcDateTime with a fixed "+00:00" offset and invariant culture, so the JSON text does
        ' not depend on the machine's culture or time zone.
        GravarNaPastaDaLicenca("trial-state.json", String.Format(CultureInfo.InvariantCulture,
            "{{""firstRunUtc"": ""{0:yyyy-MM-ddTHH:mm:ss}+00:00"", ""lastSeenUtc"": ""{1:yyyy-MM-ddTHH:mm:ss}+00:00""}}",
            inicio.UtcDateTime, vistoPorUltimo.UtcDateTime))
    End Sub

    <Fact>
    Public Sub PrimeiraExecucaoIniciaOTrialELiberaAsOperacoes()
        SalvarSettings()
        Dim form = AbrirForm1()

        ' No trial file exists, so the first run starts a trial with all 7 days left and writes
        ' trial-state.json, as the last assertion checks.
        Assert.Equal(XWLicenseStatus.Trial, XWMonitorLicenseContext.CurrentStatus.Status)
        Assert.Contains("Licenca: Trial. Dias restantes: 7. Periodo trial ativo.", form.TxtResultado.Text)
        Assert.True(form.BtnConsultarSefaz.Enabled AndAlso form.BtnAbrirXml.Enabled AndAlso form.BtnVisualizarDanfe.Enabled AndAlso
                    form.BtnImprimirDanfe.Enabled AndAlso form.MenuExploradorXmls.Enabled)
        Assert.True(File.Exists(Path.Combine(XWLicenseManager.GetLicenseDirectory(), "trial-state.json")))
    End Sub

    <Fact>
    Public Sub TrialDeOitoDiasExpiraEBloqueiaAsOperacoesLicenciadas()
        SalvarSettings()
        ' The trial started 8 days ago, past the 7-day period, so it is expired with 0 days left.
        ' Last seen one day ago is in the past, so no clock rollback is involved.
        GravarTrial(DateTimeOffset.UtcNow.AddDays(-8), DateTimeOffset.UtcNow.AddDays(-1))
        Dim form = AbrirForm1()

        Assert.Equal(XWLicenseStatus.Expired, XWMonitorLicenseContext.CurrentStatus.Status)
        Assert.Equal(0, XWMonitorLicenseContext.CurrentStatus.DaysRemaining)
        Assert.False(form.BtnConsultarSefaz.Enabled OrElse form.BtnAbrirXml.Enabled OrElse form.BtnVisualizarDanfe.Enabled OrElse
                     form.BtnImprimirDanfe.Enabled OrElse form.MenuExploradorXmls.Enabled)
        ' Search and list refresh need only a recipient.
        Assert.True(form.BtnPesquisar.Enabled AndAlso form.BtnAtualizarListaXml.Enabled)
    End Sub

    <Fact>
    Public Sub RelogioAtrasadoMaisDeCincoMinutosEhFraudeSuspeita()
        ' A last-seen time 6 minutes ahead of now looks like the clock went back 6 minutes, which
        ' exceeds the 5-minute tolerance. The later 4-minute case stays inside it.
        GravarTrial(DateTimeOffset.UtcNow.AddDays(-1), DateTimeOffset.UtcNow.AddMinutes(6))
        Dim resultado = XWLicenseManager.Validate()
        Assert.Equal(XWLicenseStatus.FraudSuspected, resultado.Status)
        Assert.Equal(XWLicenseFailureReason.ClockRollbackDetected, resultado.FailureReason)
        Assert.False(resultado.IsUsable)

        ' Within the tolerance the trial goes on.
        GravarTrial(DateTimeOffset.UtcNow.AddDays(-1), DateTimeOffset.UtcNow.AddMinutes(4))
        Assert.Equal(XWLicenseStatus.Trial, XWLicenseManager.Validate().Status)
    End Sub

    <Fact>
    Public Sub LicencaQuebradaEhInvalidaENaoVoltaAoTrial()
        ' The license file is not valid JSON. Its presence yields Invalid, not a trial, even
        ' though no trial state exists.
        GravarNaPastaDaLicenca("license.json", "{ isto nao e json")
        Dim resultado = XWLicenseManager.Validate()
        Assert.Equal(XWLicenseStatus.Invalid, resultado.Status)
        Assert.Equal(XWLicenseFailureReason.InvalidLicenseFile, resultado.FailureReason)
    End Sub

    <Fact>
    Public Sub LicencaBemFormadaEhRecusadaSemAChavePublicaConfigurada()
        ' This license is well formed and has a signature, yet it is still refused because no
        ' public key is configured to check it.
        GravarNaPastaDaLicenca("license.json",
            "{""licenseId"": ""L-1"", ""productId"": ""xwmonitor-nfe"", ""customerName"": ""Cliente"", ""validFromUtc"": ""2026-01-01T00:00:00Z"", ""expiresAtUtc"": ""2099-01-01T00:00:00Z"", ""signature"": ""AAAA""}")
        Dim resultado = XWLicenseManager.Validate()
        Assert.Equal(XWLicenseStatus.Invalid, resultado.Status)
        Assert.Equal(XWLicenseFailureReason.MissingPublicKey, resultado.FailureReason)

        ' This file has another productId and no signature, and no public key is configured
        ' either. It reports ProductMismatch, so the product check is reported ahead of the
        ' missing key.
        GravarNaPastaDaLicenca("license.json",
            "{""licenseId"": ""L-1"", ""productId"": ""outro-produto"", ""validFromUtc"": ""2026-01-01T00:00:00Z"", ""expiresAtUtc"": ""2099-01-01T00:00:00Z""}")
        Assert.Equal(XWLicenseFailureReason.ProductMismatch, XWLicenseManager.Validate().FailureReason)
    End Sub

    <Fact>
    Public Sub JanelaDeLicencaMostraStatusDiasECaminho()
        SalvarSettings()
        ' The trial started 2 days ago, so 7 − 2 = 5 days remain, as the window's days label
        ' asserts.
        GravarTrial(DateTimeOffset.UtcNow.AddDays(-2), DateTimeOffset.UtcNow)
        Dim form = AbrirForm1()
        Dim status = "", dias = "", caminho = ""
        Using New Janelas(
            Sub(janela)
                Dim licenca = DirectCast(janela, LicencaStatusForm)
                status = licenca.LblStatusValor.Text
                dias = licenca.LblDiasValor.Text
                caminho = licenca.TxtCaminhoLicenca.Text
                licenca.BtnFechar.PerformClick()
            End Sub)
            form.MenuLicenca.PerformClick()
        End Using

        Assert.Equal("Trial", status)
        Assert.Equal("5", dias)
        ' The window shows the license.json path even though this test writes only the trial state
        ' and no license file.
        Assert.Equal(Path.Combine(XWLicenseManager.GetLicenseDirectory(), "license.json"), caminho)
    End Sub
End Class
