''' <summary>
''' Tests for saving and reading app-settings.txt. The first test saves values through
''' SalvarSettings, checks the raw file, then reloads it with a new MonitorAppSettingsStore. The
''' second test checks that values which fail to parse keep their defaults and that a bad recipient
''' line is dropped. The third test checks that legacy top-level Cnpj, RazaoSocial and Uf keys
''' become the selected recipient.
''' </summary>
Public Class SettingsTestes
    Inherits TesteDoPrograma

    Private ReadOnly _arquivo As String = Path.Combine(MonitorAppSettingsStore.ObterDiretorioConfiguracao(), "app-settings.txt")

    <Fact>
    Public Sub GravaELeDeVoltaOsValoresEOsDestinatarios()
        SalvarSettings(Sub(s)
                           ' The company name contains "|", the file's field separator. It is
                           ' saved as a space, and the masked CNPJ is saved as digits only.
                           s.SalvarDestinatario(New MonitorDestinatarioConfig With {.Cnpj = "98.765.432/0001-10", .RazaoSocial = "A|B COMERCIO", .Uf = "RJ", .CertificadoThumbprint = "AB12"})
                           s.SelecionarCnpj(Cnpj)
                           s.ProxySenha = "se=nha"
                           s.IntervaloErroMinutos = 3
                           s.IniciarComWindows = True
                       End Sub)

        Assert.Contains("Destinatario=98765432000110|A B COMERCIO|RJ|AB12", File.ReadAllLines(_arquivo))
        ' The proxy password is not written in plain text.
        Assert.DoesNotContain("se=nha", File.ReadAllText(_arquivo))
        Dim lido = New MonitorAppSettingsStore().Load()
        Assert.Equal(Cnpj, lido.CnpjSelecionado)
        ' The recipients are read back in order: the newly added one first, then the selected
        ' Cnpj.
        Assert.Equal({"98765432000110", Cnpj}, lido.Destinatarios.Select(Function(d) d.Cnpj).ToArray())
        Assert.Equal("AB12", lido.Destinatarios(0).CertificadoThumbprint)
        Assert.Equal("se=nha", lido.ProxySenha)
        Assert.Equal(3, lido.IntervaloErroMinutos)
        Assert.True(lido.IniciarComWindows)
        Assert.Equal(Pasta, lido.DiretorioBase)
    End Sub

    <Fact>
    Public Sub ValorQueNaoConverteMantemOPadrao()
        ' "abc" and "talvez" fail to parse, so IntervaloErroMinutos stays at 15 and
        ' MinimizarParaBandeja keeps True. The recipient line has only two fields and is skipped.
        File.WriteAllLines(_arquivo, {"IntervaloErroMinutos=abc", "RegistrosPorPagina=50", "MinimizarParaBandeja=talvez", "Destinatario=123|so dois", "ProxySenha=senha antiga"})
        Dim lido = New MonitorAppSettingsStore().Load()
        Assert.Equal(15, lido.IntervaloErroMinutos)
        Assert.Equal(50, lido.RegistrosPorPagina)
        Assert.True(lido.MinimizarParaBandeja)
        Assert.Empty(lido.Destinatarios)
        ' A password saved in plain text before is still read.
        Assert.Equal("senha antiga", lido.ProxySenha)
    End Sub

    <Fact>
    Public Sub CnpjLegadoDoTopoViraDestinatarioSelecionado()
        File.WriteAllLines(_arquivo, {"Cnpj=11.222.333/0001-81", "RazaoSocial=EMPRESA LEGADA", "Uf=MG"})
        Dim lido = New MonitorAppSettingsStore().Load()
        Dim destinatario = Assert.Single(lido.Destinatarios)
        Assert.Equal("11222333000181", destinatario.Cnpj)
        Assert.Equal("EMPRESA LEGADA", destinatario.RazaoSocial)
        ' The legacy keys carry no certificate, so the recipient reports "Automatico".
        Assert.Equal("Automatico", destinatario.CertificadoConfigurado)
        Assert.Equal("11222333000181", lido.ObterDestinatarioSelecionado().Cnpj)
    End Sub
End Class
