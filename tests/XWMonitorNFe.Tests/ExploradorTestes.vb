''' <summary>
''' Tests for the XML explorer window and the notices board, both opened from the main form's menus.
''' Each test saves settings and copies sample XMLs into the downloads folder through the base class
''' helpers, then opens the main form. It clicks a menu inside a Janelas block whose handler reads
''' each window that appears and then closes it. The handler stores what it reads in locals, and
''' those locals are asserted only after the block ends. The explorer test moves through three
''' windows: the explorer, the human-readable view and the DANFE viewer. The handler tells them
''' apart by window type.
''' </summary>
Public Class ExploradorTestes
    Inherits TesteDoPrograma

    ''' <summary>
    ''' The four samples are two notes (one authorized, one cancelled), a summary and a cancellation
    ''' event, so the explorer grid ends up with the categories Evento, Nota, Nota and Resumo
    ''' asserted later.
    ''' </summary>
    Private Sub CopiarOsQuatroTipos()
        CopiarParaDownloads("1-nfe-autorizada.xml", "procNFe_v4.00.xsd")
        CopiarParaDownloads("2-nfe-cancelada.xml", "procNFe_v4.00.xsd")
        CopiarParaDownloads("3-resumo-nfe.xml", "resNFe_v1.01.xsd")
        CopiarParaDownloads("4-evento-cancelamento.xml", "procEventoNFe_v1.00.xsd")
    End Sub

    ''' <summary>
    ''' Makes current the first row, in grid order, whose second column equals categoria, by
    ''' pointing CurrentCell at its first cell. With two Nota rows the first one is taken. First
    ''' throws when no row has that category, so a missing category fails the test here.
    ''' </summary>
    Private Shared Sub Selecionar(explorador As ExploradorXmlsForm, categoria As String)
        explorador.GridXmls.CurrentCell = explorador.GridXmls.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(1).Value) = categoria).Cells(0)
    End Sub

    <Fact>
    Public Sub ExploradorListaOsXmlsComLeituraHumanaEDanfe()
        SalvarSettings()
        CopiarOsQuatroTipos()
        Dim form = AbrirForm1()
        Dim categorias As String() = Nothing
        ' danfeDoResumo starts as True, so Assert.False only passes if the handler really read the
        ' button as disabled.
        Dim danfeDoResumo = True, resumo = "", xml = "", original = "", pdfDoDanfe = ""
        Using New Janelas(
            Sub(janela)
                ' Any window that is neither the explorer nor the readable view falls to the Else
                ' branch and is cast to DanfeViewerForm, so an unexpected window type throws
                ' InvalidCastException.
                If TypeOf janela Is ExploradorXmlsForm Then
                    Dim explorador = DirectCast(janela, ExploradorXmlsForm)
                    ' The categories are sorted so the assertion does not depend on the order of
                    ' the grid rows.
                    categorias = explorador.GridXmls.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(1).Value)).OrderBy(Function(c) c).ToArray()
                    Selecionar(explorador, "Resumo")
                    danfeDoResumo = explorador.BtnVisualizarDanfe.Enabled
                    ' The summary's path is captured before its readable view is opened, because
                    ' EsperarAbertura later checks that this exact file was handed over by "open
                    ' original".
                    original = DirectCast(explorador.GridXmls.CurrentRow.DataBoundItem, DocumentoXmlCatalogo).CaminhoArquivo
                    explorador.BtnLeituraHumana.PerformClick()
                    Selecionar(explorador, "Nota")
                    ' The DANFE button is clicked only after a Nota row is selected, because the
                    ' summary row leaves it disabled.
                    explorador.BtnVisualizarDanfe.PerformClick()
                    explorador.BtnFechar.PerformClick()
                ElseIf TypeOf janela Is XmlLeituraHumanaForm Then
                    Dim leitura = DirectCast(janela, XmlLeituraHumanaForm)
                    resumo = leitura.txtResumo.Text
                    xml = leitura.txtXml.Text
                    leitura.btnAbrirOriginal.PerformClick()
                    leitura.btnFechar.PerformClick()
                Else
                    Dim visualizador = DirectCast(janela, DanfeViewerForm)
                    pdfDoDanfe = If(visualizador.btnAbrirPdf.Enabled, "com PDF", "sem PDF")
                    visualizador.btnFechar.PerformClick()
                End If
            End Sub)
            ' This menu click opens the explorer, which starts the whole handler chain, so it must
            ' stay inside the Using block.
            form.MenuExploradorXmls.PerformClick()
        End Using

        Assert.Equal({"Evento", "Nota", "Nota", "Resumo"}, categorias)
        Assert.False(danfeDoResumo)
        Assert.Contains("Categoria do XML: Resumo", resumo)
        Assert.Contains("Emitente: DISTRIBUIDORA MODELO SA", resumo)
        Assert.Contains("Competencia extraida da chave: 12/2024", resumo)
        ' The expected text has a newline and a two-space indent before chNFe, so the view must
        ' show indented XML rather than the file's raw text.
        Assert.Contains(Environment.NewLine & "  <chNFe>35241244555666000105550010000056781304958679</chNFe>", xml)
        EsperarAbertura(original)
        Assert.Equal("com PDF", pdfDoDanfe)
    End Sub

    <Fact>
    Public Sub SemXmlBaixadoAListaFicaVazia()
        ' The explorer is built directly, with no main form, no saved settings and no samples
        ' copied, so the downloads folder has nothing to list.
        Using explorador As New ExploradorXmlsForm(New DanfeHtmlService(), PastaDownloads)
            explorador.Show()
            Assert.Equal(0, explorador.GridXmls.Rows.Count)
            Assert.False(explorador.BtnLeituraHumana.Enabled OrElse explorador.BtnVisualizarDanfe.Enabled)
            Assert.StartsWith("0 XML(s) em ", explorador.LblTotal.Text)
        End Using
    End Sub

    <Fact>
    Public Sub QuadroDeAvisosResumeOEstadoOsDocumentosEOLog()
        SalvarSettings(Sub(s) s.IntervaloMonitoramentoAutomaticoMinutos = 7)
        CopiarParaDownloads("1-nfe-autorizada.xml", "procNFe_v4.00.xsd")
        CopiarParaDownloads("2-nfe-cancelada.xml", "procNFe_v4.00.xsd")
        Dim base = Path.Combine(Pasta, Cnpj)
        Directory.CreateDirectory(base)
        ' The saved state has ultNSU 4 and maxNSU 10, which gives the pending estimate of 10 − 4 =
        ' 6 asserted below.
        Call New MonitorStateStore(MonitorConfig.CreateDefault(Cnpj, Pasta)).Save(New MonitorState With {
            .UltimoNsu = "000000000000004",
            .MaxNsu = "000000000000010",
            .UltimaConsultaEm = New DateTimeOffset(2026, 12, 14, 10, 0, 0, TimeSpan.Zero)
        })
        ' Twenty lines are written, "linha 1" to "linha 20". The board shows only the last
        ' fifteen, 6 through 20, as the final two assertions check.
        File.WriteAllLines(Path.Combine(base, "monitor.log"), Enumerable.Range(1, 20).Select(Function(i) "linha " & i))
        Dim form = AbrirForm1()
        Dim resumo = "", log = ""
        Using New Janelas(
            Sub(janela)
                Dim quadro = DirectCast(janela, QuadroAvisosForm)
                resumo = quadro.TxtResumo.Text
                log = quadro.TxtLog.Text
                quadro.BtnFechar.PerformClick()
            End Sub)
            form.MenuQuadroAvisos.PerformClick()
        End Using

        Assert.Contains("Destinatario: " & Cnpj & " - " & RazaoSocial & " (SP) | Certificado: Automatico", resumo)
        ' The expected time is converted to local time before formatting, so the assertion holds
        ' in any time zone.
        Assert.Contains("Ultima consulta: " & New DateTimeOffset(2026, 12, 14, 10, 0, 0, TimeSpan.Zero).LocalDateTime.ToString("dd/MM/yyyy HH:mm:ss"), resumo)
        Assert.Contains("Proxima consulta permitida: Sem consulta", resumo)
        Assert.Contains("ultNSU: 000000000000004 | maxNSU: 000000000000010 | NSUs pendentes (estimativa): 6", resumo)
        ' In the regex, \s accepts any whitespace character between the currency symbol and the
        ' amount, including a non-breaking space.
        Assert.Matches("Documentos baixados: 2 \| Valor total: R\$\s1\.262,13", resumo)
        Assert.Contains("  Autorizado o uso da NF-e: 1", resumo)
        Assert.Contains("  Cancelamento de NF-e homologado: 1", resumo)
        Assert.Contains("Pasta de downloads: " & PastaDownloads, resumo)
        Assert.Contains("Monitor automatico: inativo | Intervalo: 7 min", resumo)
        ' Adding the newline to "linha 6" makes the check exact, so a text that starts with a
        ' longer line such as "linha 60" cannot pass.
        Assert.StartsWith("linha 6" & Environment.NewLine, log)
        Assert.EndsWith("linha 20", log)
    End Sub
End Class
