Imports Microsoft.Win32

''' <summary>
''' Drives the dialogs opened from the main window (recipients, certificates, parameters) and the
''' certificate test, checking both the screen and what was saved.
''' </summary>
Public Class DialogosTestes
    Inherits TesteDoPrograma

    Private Shared Sub SelecionarLinha(grid As DataGridView, texto As String)
        ' Moves the current cell to the first row whose first column equals the text; First throws
        ' if no row matches.
        grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = texto).Cells(0)
    End Sub

    <Fact>
    Public Sub DestinatarioCadastraSelecionaERemoveERecusaCnpjVazio()
        SalvarSettings()
        Dim form = AbrirForm1()
        Dim linhas = 0
        ' The handler runs inside the dialog's modal loop. The validation message box it triggers
        ' is closed and recorded by Janelas as well.
        Using janelas As New Janelas(
            Sub(janela)
                Dim cadastro = DirectCast(janela, DestinatarioForm)
                ' Spaces and punctuation leave no digits, so saving is refused with a message and
                ' no row is added.
                cadastro.TxtCnpj.Text = "  ./-"
                cadastro.BtnSalvar.PerformClick()
                ' The formatted CNPJ is stored as digits only, which is why the row is found below
                ' as 98765432000110.
                cadastro.TxtCnpj.Text = "98.765.432/0001-10"
                cadastro.TxtRazaoSocial.Text = "SEGUNDA EMPRESA"
                cadastro.TxtUf.Text = "RJ"
                cadastro.BtnSalvar.PerformClick()
                ' Two rows: the test recipient plus the new one.
                linhas = cadastro.GridDestinatarios.Rows.Count
                SelecionarLinha(cadastro.GridDestinatarios, "98765432000110")
                cadastro.BtnSelecionar.PerformClick()
                SelecionarLinha(cadastro.GridDestinatarios, Cnpj)
                ' Removing the original after selecting the new one leaves a single saved
                ' recipient, the selected one.
                cadastro.BtnRemover.PerformClick()
                cadastro.BtnFechar.PerformClick()
            End Sub)
            form.MenuDestinatario.PerformClick()

            Assert.Equal({"Destinatario: Informe o CNPJ do destinatario com os seus digitos."}, janelas.Mensagens)
        End Using

        Assert.Equal(2, linhas)
        Assert.Equal("98765432000110", form.LblCnpjCabecalhoValor.Text)
        Assert.Equal("SEGUNDA EMPRESA", form.LblRazaoSocialValor.Text)
        Dim salvo = New MonitorAppSettingsStore().Load()
        Assert.Equal("98765432000110", Assert.Single(salvo.Destinatarios).Cnpj)
    End Sub

    <Fact>
    Public Sub CertificadosListaOsDoCnpjVinculaEVoltaAoAutomatico()
        SalvarSettings()
        CriarCertificado(Cnpj)
        Dim form = AbrirForm1()
        ' Values are captured inside the handler and checked after the dialog has closed.
        Dim assunto = "", vinculado = "", linhaSalva = "", depois = ""
        Using New Janelas(
            Sub(janela)
                Dim certificados = DirectCast(janela, CertificadosForm)
                assunto = CStr(certificados.GridCertificados.Rows(0).Cells(0).Value)
                certificados.BtnVincular.PerformClick()
                vinculado = certificados.LblVinculadoValor.Text
                ' The saved line holds CNPJ, company name, UF and thumbprint separated by pipes.
                linhaSalva = File.ReadAllLines(Path.Combine(MonitorAppSettingsStore.ObterDiretorioConfiguracao(), "app-settings.txt")).Single(Function(l) l.StartsWith("Destinatario="))
                certificados.BtnAutomatico.PerformClick()
                depois = certificados.LblVinculadoValor.Text
                certificados.BtnFechar.PerformClick()
            End Sub)
            form.MenuCertificados.PerformClick()
        End Using

        Assert.Contains(Cnpj, assunto)
        ' The bound thumbprint is 40 uppercase hexadecimal characters.
        Assert.Matches("^[0-9A-F]{40}$", vinculado)
        Assert.Equal("Destinatario=" & Cnpj & "|" & RazaoSocial & "|SP|" & vinculado, linhaSalva)
        Assert.Equal("Automatico", depois)
        ' Going back to automatic saves an empty thumbprint.
        Assert.Equal("", New MonitorAppSettingsStore().Load().Destinatarios(0).CertificadoThumbprint)
    End Sub

    <Fact>
    Public Sub TestarCertificadoMostraOAssuntoOuAFalta()
        SalvarSettings()
        CriarCertificado(Cnpj)
        Dim form = AbrirForm1()
        Using janelas As New Janelas()
            form.BtnTestarCertificado.PerformClick()
            Assert.StartsWith("Certificado: Certificado OK. Assunto: ", Assert.Single(janelas.Mensagens))
        End Using
        Assert.Contains(Cnpj, form.LblCertificadoStatus.Text)
        ' The created certificate is valid for one year from today.
        Assert.Contains("Validade: " & DateTime.Now.AddYears(1).ToString("dd/MM/yyyy"), form.LblCertificadoStatus.Text)

        ' The second recipient has no certificate, and the form then tests that CNPJ, as the
        ' status asserted below shows.
        SalvarSettings(Sub(s) s.SalvarDestinatario(New MonitorDestinatarioConfig With {.Cnpj = "55666777000188", .RazaoSocial = "SEM CERTIFICADO"}))
        form = AbrirForm1()
        Using janelas As New Janelas()
            form.BtnTestarCertificado.PerformClick()
        End Using
        Assert.Equal("Nenhum certificado com chave privada foi encontrado para o CNPJ informado.", form.LblCertificadoStatus.Text)
    End Sub

    <Fact>
    Public Sub ParametrosSalvosAparecemNaTelaEIniciarComWindowsVaiAoRegistro()
        Const RunKey = "Software\Microsoft\Windows\CurrentVersion\Run"
        ' Creating the Run key up front means OpenSubKey below returns a key rather than Nothing,
        ' even when the value is absent.
        Registry.CurrentUser.CreateSubKey(RunKey).Dispose()
        SalvarSettings()
        Dim form = AbrirForm1()
        Dim registroAntes = ""
        Using New Janelas(
            Sub(janela)
                Dim parametros = DirectCast(janela, ParametrosForm)
                registroAntes = parametros.LblRegistroWindows.Text
                ' The three waits, in minutes, show up in the main window's mode label after
                ' saving.
                parametros.NumIntervaloComNovidade.Value = 3
                parametros.NumIntervaloSemNovidade.Value = 45
                parametros.NumIntervaloErro.Value = 7
                parametros.ChkIniciarComWindows.Checked = True
                parametros.BtnSalvar.PerformClick()
            End Sub)
            form.MenuParametros.PerformClick()
        End Using

        Assert.Equal("Inicializacao nao registrada no Windows.", registroAntes)
        Assert.Contains("Intervalo com documentos: 3 min | sem documentos: 45 min | erro: 7 min.", form.LblModoOperacao.Text)
        Using chave = Registry.CurrentUser.OpenSubKey(RunKey)
            ' Registration writes the quoted executable path under the XWMonitorNFe value name.
            Assert.Equal("""" & Application.ExecutablePath & """", chave.GetValue("XWMonitorNFe"))
        End Using

        Dim registroDepois = ""
        Using New Janelas(
            Sub(janela)
                Dim parametros = DirectCast(janela, ParametrosForm)
                registroDepois = parametros.LblRegistroWindows.Text
                ' Unchecking deletes the registry value and saves IniciarComWindows as False.
                parametros.ChkIniciarComWindows.Checked = False
                parametros.BtnSalvar.PerformClick()
            End Sub)
            form.MenuParametros.PerformClick()
        End Using

        Assert.Equal("Inicializacao registrada no Windows para o usuario atual.", registroDepois)
        Using chave = Registry.CurrentUser.OpenSubKey(RunKey)
            Assert.Null(chave.GetValue("XWMonitorNFe"))
        End Using
        Assert.False(New MonitorAppSettingsStore().Load().IniciarComWindows)
    End Sub
End Class
