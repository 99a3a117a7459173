Public Class InicioTestes
    Inherits TesteDoPrograma

    <Fact>
    Public Sub PrimeiraExecucaoPedeODestinatarioEMostraNoCabecalho()
        Using janelas As New Janelas(
            Sub(janela)
                Dim cadastro = DirectCast(janela, DestinatarioForm)
                cadastro.TxtCnpj.Text = "12.345.678/0001-90"
                cadastro.TxtRazaoSocial.Text = RazaoSocial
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

        Dim salvo = New MonitorAppSettingsStore().Load().ObterDestinatarioSelecionado()
        Assert.Equal("SP", salvo.Uf)
    End Sub
End Class
