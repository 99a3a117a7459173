Imports System.Net
Imports System.Text

''' <summary>
''' Exercises the NF-e query against the local distribution service: files saved by type, state and
''' log written, the sequence of reply codes and wait windows, failures that leave state untouched,
''' and the automatic monitor with its tray icon.
''' </summary>
Public Class ConsultaTestes
    Inherits TesteDoPrograma

    ''' <summary>
    ''' Default config for the given CNPJ, rooted in this test's folder. The wait after a reply with
    ''' documents is set to zero, so consecutive queries in one test are not held back by it.
    ''' </summary>
    Private Function Config(Optional cnpjConsulta As String = Cnpj) As MonitorConfig
        Dim resultado = MonitorConfig.CreateDefault(cnpjConsulta, Pasta)
        resultado.IntervaloComNovidade = TimeSpan.Zero
        Return resultado
    End Function

    ''' <summary>
    ''' Publishes the four samples in this order; the sequence test below expects them to come back
    ''' as NSUs 1 to 4 in the same order.
    ''' </summary>
    Private Sub PublicarAmostras(servico As ServicoDistDFe)
        For Each arquivo In {"1-nfe-autorizada.xml", "2-nfe-cancelada.xml", "3-resumo-nfe.xml", "4-evento-cancelamento.xml"}
            servico.Publicar(Cnpj, Amostra(arquivo))
        Next
    End Sub

    <Fact>
    Public Sub ConsultarNFeGuardaOsDocumentosEAtualizaATela()
        ' The form reads the saved settings rather than Config, so the ten-minute wait with
        ' documents stays in force here, which the second click relies on.
        SalvarSettings()
        CriarCertificado(Cnpj)
        Using servico As New ServicoDistDFe(Raiz)
            PublicarAmostras(servico)
            Dim form = AbrirForm1()
            ' Janelas closes the result message box that the click opens and records its text;
            ' Assert.Single proves exactly one box appeared.
            Using janelas As New Janelas()
                form.BtnConsultarSefaz.PerformClick()
                Dim mensagem = Assert.Single(janelas.Mensagens)
                Assert.StartsWith("Consulta NF-e/NFC-e: 4 documento(s) novo(s) recebido(s).", mensagem)
                Assert.Contains("ultNSU=000000000000004 maxNSU=000000000000004", mensagem)
            End Using

            Dim nfe = Path.Combine(PastaDownloads, "NFe")
            ' The two full notes (authorized and cancelled), the summary and the event each go to
            ' their own subfolder. Only full notes get a PDF, hence two PDFs out of four
            ' documents.
            Assert.Equal(2, Directory.GetFiles(Path.Combine(nfe, "Notas"), "*_procNFe_v4.00.xsd.xml").Length)
            Assert.Single(Directory.GetFiles(Path.Combine(nfe, "Resumos"), "*_resNFe_v1.01.xsd.xml"))
            Assert.Single(Directory.GetFiles(Path.Combine(nfe, "Eventos"), "*_procEventoNFe_v1.00.xsd.xml"))
            Assert.Equal(2, Directory.GetFiles(Path.Combine(nfe, "PDF"), "*.pdf").Length)
            Assert.Equal("000000000000004", form.LblUltimoNsuValor.Text)
            ' Only the date part is compared, so the test does not depend on the time the query
            ' ran.
            Assert.Equal(DateTime.Now.ToString("dd/MM/yyyy"), form.LblUltimaConsultaValor.Text.Substring(0, 10))
            Assert.NotEqual("Sem consulta", form.LblProximaConsultaValor.Text)
            Assert.Contains("UltimoNsu=000000000000004", File.ReadAllLines(Path.Combine(Pasta, Cnpj, "estado.txt")))
            Assert.Contains("cStat=138", File.ReadAllText(Path.Combine(Pasta, Cnpj, "monitor.log")))
            ' Two rows are expected in the grid although four documents were received.
            Assert.Equal(2, form.GridDocumentos.Rows.Count)

            ' The settings' ten minutes with documents have not passed.
            Using janelas As New Janelas()
                form.BtnConsultarSefaz.PerformClick()
                Assert.StartsWith("Janela de espera: Aguarde ate ", Assert.Single(janelas.Mensagens))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SequenciaDeRespostas138137EsperaE656()
        CriarCertificado(Cnpj)
        Using servico As New ServicoDistDFe(Raiz)
            PublicarAmostras(servico)
            Dim store As New MonitorStateStore(Config())

            ' Each query uses a new monitor and a fresh Config, so only the files on disk carry
            ' state between calls. The first reply is code 138 with NSUs 1 to 4, zero-padded to
            ' fifteen digits.
            Dim primeira = New DistribuicaoDFeMonitor(Config()).ConsultarNovosDocumentos()
            Assert.True(primeira.Sucesso)
            Assert.Equal(138, primeira.CodigoStatus)
            Assert.Equal({"000000000000001", "000000000000002", "000000000000003", "000000000000004"}, primeira.Documentos.Select(Function(d) d.Nsu).ToArray())

            ' Files dropped in while the service runs come with the next NSUs.
            servico.Publicar(Cnpj, Amostra("3-resumo-nfe.xml"), "5-resumo-novo.xml")
            ' The third argument gives the published copy a new file name, so a sample already
            ' sent can be sent again as a new document.
            servico.Publicar(Cnpj, Amostra("4-evento-cancelamento.xml"), "6-evento-novo.xml")
            Dim segunda = New DistribuicaoDFeMonitor(Config()).ConsultarNovosDocumentos()
            Assert.Equal({"000000000000005", "000000000000006"}, segunda.Documentos.Select(Function(d) d.Nsu).ToArray())
            ' A second event of the same invoice and schema keeps the first.
            Assert.Equal(2, Directory.GetFiles(Path.Combine(PastaDownloads, "NFe"), "*_procEventoNFe_v1.00.xsd.xml").Length)

            ' With nothing left, the reply is 137. It still counts as success and puts the next
            ' permitted query about an hour ahead, checked with one minute of margin either way.
            Dim terceira = New DistribuicaoDFeMonitor(Config()).ConsultarNovosDocumentos()
            Assert.Equal(137, terceira.CodigoStatus)
            Assert.True(terceira.Sucesso)
            Assert.Empty(terceira.Documentos)
            Assert.InRange(store.Load().ProximaConsultaPermitidaEm, DateTimeOffset.Now.AddMinutes(59), DateTimeOffset.Now.AddMinutes(61))

            ' A call inside that hour is refused locally with EmEspera and a message naming the
            ' time to wait for.
            Dim emEspera = New DistribuicaoDFeMonitor(Config()).ConsultarNovosDocumentos()
            Assert.True(emEspera.EmEspera)
            Assert.StartsWith("Aguarde ate ", emEspera.Mensagem)

            ' Asking again within the hour of a 137, as if the window had been skipped.
            Dim estado = store.Load()
            ' Moving the permitted time one minute into the past lets the call reach the service
            ' inside the hour. The service answers 656, which is a failure and again sets the next
            ' permitted query about an hour away.
            estado.ProximaConsultaPermitidaEm = DateTimeOffset.Now.AddMinutes(-1)
            store.Save(estado)
            Dim bloqueada = New DistribuicaoDFeMonitor(Config()).ConsultarNovosDocumentos()
            Assert.Equal(656, bloqueada.CodigoStatus)
            Assert.False(bloqueada.Sucesso)
            Assert.StartsWith("Consumo indevido detectado", bloqueada.Mensagem)
            Assert.InRange(store.Load().ProximaConsultaPermitidaEm, DateTimeOffset.Now.AddMinutes(59), DateTimeOffset.Now.AddMinutes(61))
            ' Five calls were made in this test, and the log holds five lines.
            Assert.Equal(5, File.ReadAllLines(Path.Combine(Pasta, Cnpj, "monitor.log")).Length)
        End Using
    End Sub

    <Fact>
    Public Sub SemCertificadoNaoConsultaNemGravaEstado()
        ' No certificate is created for this CNPJ. The failure is still logged with Sucesso=False
        ' under that CNPJ's folder, but no estado.txt is written.
        Dim resultado = New DistribuicaoDFeMonitor(Config("55666777000188")).ConsultarNovosDocumentos()
        Assert.False(resultado.Sucesso)
        Assert.Equal("Nenhum certificado valido foi encontrado para o CNPJ configurado.", resultado.Mensagem)
        Assert.False(File.Exists(Path.Combine(Pasta, "55666777000188", "estado.txt")))
        Assert.Contains("Sucesso=False", File.ReadAllText(Path.Combine(Pasta, "55666777000188", "monitor.log")))
    End Sub

    <Fact>
    Public Sub RespostaSemRetDistDFeIntNaoAvancaOEstado()
        CriarCertificado(Cnpj)
        Using listener As New HttpListener()
            listener.Prefixes.Add("http://127.0.0.1:18085/")
            listener.Start()
            ' The listener serves exactly one request, replying with a SOAP envelope whose body is
            ' empty.
            Dim atendimento = listener.GetContextAsync().ContinueWith(
                Sub(tarefa)
                    Dim corpo = Encoding.UTF8.GetBytes("<soap:Envelope xmlns:soap=""http://www.w3.org/2003/05/soap-envelope""><soap:Body/></soap:Envelope>")
                    tarefa.Result.Response.OutputStream.Write(corpo, 0, corpo.Length)
                    tarefa.Result.Response.Close()
                End Sub)

            Dim resultado = New DistribuicaoDFeMonitor(Config()).ConsultarNovosDocumentos()
            Assert.False(resultado.Sucesso)
            Assert.Equal("A resposta do servico nao trouxe o bloco retDistDFeInt esperado.", resultado.Mensagem)
            ' Waiting for the task makes sure the reply was actually served before the state is
            ' checked.
            atendimento.Wait()
            Dim estado = New MonitorStateStore(Config()).Load()
            ' State remains at the initial fifteen zeros and MinValue, so a failed reply neither
            ' advances the NSU nor sets a wait.
            Assert.Equal("000000000000000", estado.UltimoNsu)
            Assert.Equal(DateTimeOffset.MinValue, estado.ProximaConsultaPermitidaEm)
        End Using
    End Sub

    <Fact>
    Public Sub MonitorAutomaticoEBandejaConsultamENotificam()
        ' One-minute automatic monitor, no wait after documents, and minimize-to-tray on, so the
        ' timer and tray icon both exist.
        SalvarSettings(Sub(s)
                           s.MonitoramentoAutomatico = True
                           s.IntervaloMonitoramentoAutomaticoMinutos = 1
                           s.IntervaloComNovidadeMinutos = 0
                           s.MinimizarParaBandeja = True
                       End Sub)
        CriarCertificado(Cnpj)
        Using servico As New ServicoDistDFe(Raiz)
            servico.Publicar(Cnpj, Amostra("3-resumo-nfe.xml"))
            servico.Publicar(Cnpj, Amostra("4-evento-cancelamento.xml"))
            Dim form = AbrirForm1()
            Dim timer = Campo(Of Timer)(form, "_monitorTimer")
            Dim bandeja = Campo(Of NotifyIcon)(form, "_notifyIcon")
            Assert.True(timer.Enabled)
            ' The interval is kept in milliseconds: 1 minute becomes 60000.
            Assert.Equal(60000, timer.Interval)
            Assert.True(bandeja.Visible)

            ' The minute goes by.
            GetType(Timer).GetMethod("OnTick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(timer, {EventArgs.Empty})
            Assert.Equal("Documentos baixados", bandeja.BalloonTipTitle)
            Assert.Equal("2 documento(s) baixado(s) para o CNPJ " & Cnpj & ".", bandeja.BalloonTipText)

            Dim menu = bandeja.ContextMenuStrip.Items
            ' The empty text is the separator. The indexes used below (0 Abrir, 1 Consultar agora,
            ' 3 Sair) depend on this order.
            Assert.Equal({"Abrir", "Consultar agora", "", "Sair"}, menu.Cast(Of ToolStripItem)().Select(Function(item) item.Text).ToArray())
            servico.Publicar(Cnpj, Amostra("3-resumo-nfe.xml"), "5-resumo-novo.xml")
            menu(1).PerformClick()
            Assert.Equal("1 documento(s) baixado(s) para o CNPJ " & Cnpj & ".", bandeja.BalloonTipText)

            ' Closing hides the window to the tray; Abrir brings it back.
            form.Close()
            ' With the tray enabled, closing only hides the form; it is neither visible nor
            ' disposed.
            Assert.False(form.Visible OrElse form.IsDisposed)
            Assert.Equal("A aplicacao continua em execucao na bandeja.", bandeja.BalloonTipText)
            menu(0).PerformClick()
            Assert.True(form.Visible)
            Assert.Equal(FormWindowState.Normal, form.WindowState)

            ' Sair is the only path that disposes the form, and it also stops the timer.
            menu(3).PerformClick()
            Assert.True(form.IsDisposed)
            Assert.False(timer.Enabled)
        End Using
    End Sub
End Class
