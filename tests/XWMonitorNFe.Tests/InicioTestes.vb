''' <summary>
''' Tests for the start-up path and the help menu. With no recipient saved, the first test fills the
''' registration window through the Janelas handler. It then checks the header, the enabled query
''' button and the reloaded settings. The second test collects the help messages and checks that
''' Sair disposes the form even when minimize-to-tray is on.
''' </summary>
Public Class InicioTestes
    Inherits TesteDoPrograma

    <Fact>
    Public Sub PrimeiraExecucaoPedeODestinatarioEMostraNoCabecalho()
        ' Janelas is created before AbrirForm1 because the registration window appears during
        ' start-up when no recipient has been saved.
        Using janelas As New Janelas(
            Sub(janela)
                Dim cadastro = DirectCast(janela, DestinatarioForm)
                cadastro.TxtCnpj.Text = "12.345.678/0001-90"
                cadastro.TxtRazaoSocial.Text = RazaoSocial
                ' The UF is typed in lower case, and the reloaded settings must hold "SP", so the
                ' save path upper-cases it.
                cadastro.TxtUf.Text = "sp"
                cadastro.BtnSalvar.PerformClick()
                cadastro.BtnFechar.PerformClick()
            End Sub)
            Dim form = AbrirForm1()

            Assert.Contains(janelas.Mensagens, Function(m) m.StartsWith("Cadastro inicial: Nenhum CNPJ/destinatario"))
            Assert.Equal(Cnpj, form.LblCnpjCabecalhoValor.Text)
            Assert.Equal(RazaoSocial, form.LblRazaoSocialValor.Text)
            Assert.True(form.BtnConsultarSefaz.Enabled)
        End Using

        ' A fresh store reads the file again, so this checks what was persisted rather than what
        ' the form holds in memory.
        Dim salvo = New MonitorAppSettingsStore().Load().ObterDestinatarioSelecionado()
        Assert.Equal("SP", salvo.Uf)
    End Sub

    <Fact>
    Public Sub AjudaMostraOManualEOSuporteESairEncerra()
        SalvarSettings(Sub(s) s.MinimizarParaBandeja = True)
        Dim form = AbrirForm1()
        ' This Janelas has no handler and is used only to collect the two messages shown.
        Using janelas As New Janelas()
            form.MenuManualUsuario.PerformClick()
            form.MenuSuporte.PerformClick()
            Assert.Equal(2, janelas.Mensagens.Count)
            Assert.StartsWith("Manual do Usuario: VALDANOR Monitor NF-e - Manual rapido", janelas.Mensagens(0))
            Assert.Contains("1. Cadastro de destinatario/CNPJ: acesse Sistema > Destinatario", janelas.Mensagens(0))
            Assert.Contains("10. Bandeja do sistema:", janelas.Mensagens(0))
            Assert.Equal("Suporte: Suporte SeldeVel: suporte@empresa.example", janelas.Mensagens(1))
        End Using

        ' Sair closes even with the tray option on.
        form.MenuSair.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub
End Class
