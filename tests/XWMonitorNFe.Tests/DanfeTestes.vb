Imports System.Reflection
Imports System.Text.RegularExpressions

''' <summary>
''' Covers DANFE generation: HTML content and page breaking, watermarks, Brazilian formatting, which
''' files are supported, listing processed XMLs, and PDFs made from the form and from the service.
''' </summary>
Public Class DanfeTestes
    Inherits TesteDoPrograma

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own service.
    ''' </summary>
    Private ReadOnly _servico As New DanfeHtmlService()

    ''' <summary>
    ''' Loads a sample, lets the test edit the XML, saves the copy under Pasta with the same name,
    ''' and returns the HTML that the service writes to a temporary file. The sample itself is never
    ''' changed.
    ''' </summary>
    Private Function Html(amostraNome As String, Optional ajustar As Action(Of XDocument) = Nothing) As String
        Dim caminho = Path.Combine(Pasta, amostraNome)
        Dim documento = XDocument.Load(Amostra(amostraNome))
        If ajustar IsNot Nothing Then ajustar(documento)
        documento.Save(caminho)
        Return File.ReadAllText(_servico.GerarDanfeHtmlTemporario(caminho))
    End Function

    ''' <summary>
    ''' Matches on the local name, so the NF-e namespace does not have to be spelled out.
    ''' </summary>
    Private Shared Function Elementos(documento As XDocument, nome As String) As List(Of XElement)
        Return documento.Descendants().Where(Function(e) e.Name.LocalName = nome).ToList()
    End Function

    ''' <summary>
    ''' Checks the PDF header, then extracts the text with the pdftotext tool, writing to standard
    ''' output ("-"). The tool must be on PATH.
    ''' </summary>
    Private Shared Function TextoDoPdf(pdf As String) As String
        Assert.Equal("%PDF", File.ReadAllText(pdf).Substring(0, 4))
        Using processo = Process.Start(New ProcessStartInfo("pdftotext", """" & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return processo.StandardOutput.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub VisualizarDanfeAbreOVisualizadorComODanfeDaNota()
        SalvarSettings()
        ' The copy carries the schema suffix the query gives files, so the form lists it and the
        ' click has a selection.
        CopiarParaDownloads("1-nfe-autorizada.xml", "procNFe_v4.00.xsd")
        Dim form = AbrirForm1()
        form.BtnVisualizarDanfe.PerformClick()

        Dim visualizador = Application.OpenForms.OfType(Of DanfeViewerForm)().Single()
        Assert.True(visualizador.btnAbrirPdf.Enabled)
        ' Reads the viewer's private _caminhoHtml through reflection to get at the generated HTML.
        Dim conteudo = File.ReadAllText(CStr(GetType(DanfeViewerForm).GetField("_caminhoHtml", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(visualizador)))
        Assert.Contains("FORNECEDOR EXEMPLO INDUSTRIA E COMERCIO LTDA", conteudo)
        Assert.Contains("EMPRESA DESTINATARIA TESTE LTDA", conteudo)
        ' The access key is printed in groups of four digits.
        Assert.Contains("3524 1211 2223 3300 0181 5500 1000 0012 3411 0293 8476", conteudo)
        Assert.Matches("<img src=""data:image/png;base64, iVBORw0KGgo[A-Za-z0-9+/=]{200,}""", conteudo)
        Assert.Contains("<td>Abracadeira nylon 200 mm</td>", conteudo)
        Assert.Contains("<small>Valor total da nota</small>1.186,26", conteudo)
        ' The full sample does not fit one sheet, so it prints two.
        Assert.Contains("Folha 1/2", conteudo)
        Assert.Contains("Folha 2/2", conteudo)
        Assert.Equal("DANFE temporario gerado para visualizacao.", form.TxtResultado.Text)
    End Sub

    <Fact>
    Public Sub SemXmlNaListaVisualizarEImprimirPedemUmaSelecao()
        SalvarSettings()
        Dim form = AbrirForm1()
        Using janelas As New Janelas()
            form.BtnVisualizarDanfe.PerformClick()
            form.BtnImprimirDanfe.PerformClick()
            ' Both buttons report the same missing selection, each with its own prefix, in click
            ' order.
            Assert.Equal({"Erro ao gerar DANFE: Selecione um XML na lista antes de visualizar ou imprimir o DANFE.",
                          "Erro ao imprimir DANFE: Selecione um XML na lista antes de visualizar ou imprimir o DANFE."}, janelas.Mensagens)
        End Using
    End Sub

    <Fact>
    Public Sub PrimeiraPaginaLevaDozeItensEAsSeguintesORestante()
        ' With twelve items everything fits one sheet. With thirteen a second sheet appears
        ' carrying the overflow, and no [next-page] marker is left in the output.
        Dim doze = Html("1-nfe-autorizada.xml", Sub(d) Elementos(d, "det").Skip(12).ToList().ForEach(Sub(e) e.Remove()))
        Assert.Contains("Folha 1/1", doze)
        Assert.Equal(1, Regex.Matches(doze, "class=""page nfeArea""").Count)

        Dim treze = Html("1-nfe-autorizada.xml", Sub(d) Elementos(d, "det").Skip(13).ToList().ForEach(Sub(e) e.Remove()))
        Assert.Equal(2, Regex.Matches(treze, "class=""page nfeArea""").Count)
        Dim segunda = treze.Substring(treze.IndexOf("Folha 2/2"))
        Assert.Contains("<td>Broca aco rapido 8 mm</td>", segunda)
        Assert.DoesNotContain("<td>Fita isolante 19 mm x 20 m</td>", segunda)
        Assert.DoesNotContain("[next-page]", treze)

        ' Long descriptions leave seven items on the first page.
        Dim longas = Html("1-nfe-autorizada.xml", Sub(d) Elementos(d, "xProd").ForEach(Sub(e) e.Value = e.Value & New String("x"c, 70)))
        Dim primeira = longas.Substring(0, longas.IndexOf("Folha 2/2"))
        Assert.Equal(7, Regex.Matches(primeira, "<td>10\d\d</td>").Count)
    End Sub

    <Fact>
    Public Sub MarcaDaguaSegueSituacaoEAmbiente()
        Assert.Contains("class=""imgCanceled""", Html("2-nfe-cancelada.xml"))
        ' An authorized note in production gets neither watermark.
        Dim autorizada = Html("1-nfe-autorizada.xml")
        Assert.DoesNotContain("class=""imgCanceled""", autorizada)
        Assert.DoesNotContain("class=""imgNull""", autorizada)
        ' Homologation prints the test watermark whatever the status.
        Assert.Contains("class=""imgNull""", Html("2-nfe-cancelada.xml", Sub(d) Elementos(d, "tpAmb").ForEach(Sub(e) e.Value = "2")))
        ' No protocol: unknown status, no watermark.
        Assert.DoesNotContain("class=""img", Html("1-nfe-autorizada.xml", Sub(d) Elementos(d, "protNFe").Single().Remove()))
    End Sub

    <Fact>
    Public Sub DanfeImprimeNoFormatoBrasileiro()
        ' CNPJs print with dots, slash and dash, phones with the area code in brackets, and
        ' amounts with dot thousands and comma decimals. Quantities in item rows carry four
        ' decimals.
        Dim conteudo = Html("1-nfe-autorizada.xml")
        Assert.Contains("11.222.333/0001-81", conteudo)
        Assert.Contains("12.345.678/0001-90", conteudo)
        Assert.Contains("Fone: (19) 3232-5566", conteudo)
        Assert.Contains("<small>Fone / fax</small>(11) 3333-4444", conteudo)
        Assert.Contains("<small>Base de calculo do ICMS</small>1.129,75", conteudo)
        Assert.Contains("N Fat.º: 001 </strong> &nbsp <strong>Vencimento: 10/01/2025 </strong> &nbsp <strong>Valor: 593,13", conteudo)
        Assert.Contains("<small>Natureza da operacao</small>VENDA DE MERCADORIA ADQUIRIDA DE TERCEIROS", conteudo)
        ' Only the hour is left open in the pattern, so the check passes whatever hour the stored
        ' timestamp is shown in.
        Assert.Matches("<small>Protocolo de autorizacao de uso</small>135240000012345 - 10/12/2024 \d\d:31:12", conteudo)
        ' Each column of an item row holds its own value.
        Assert.Matches("<td>1001</td>\s*<td>Parafuso sextavado aco inox M8 x 40 mm</td>\s*<td>73181500</td>\s*<td>000</td>\s*<td>6102</td>\s*<td>UN</td>\s*<td>2,0000</td>\s*<td>3,75</td>\s*<td>7,50</td>", conteudo)
        Assert.Contains("<small>Peso bruto</small>48", conteudo)

        ' The NFC-e (model 65) sample fits one sheet.
        Dim nfce = Html("nfce-modelo65.xml")
        Assert.Contains("Folha 1/1", nfce)
        Assert.Contains("<td>5102</td>", nfce)
    End Sub

    <Fact>
    Public Sub SuportaDanfeSoParaNotasDeModelo55E65()
        ' Summaries, events, truncated XML and a missing file all return False rather than
        ' throwing.
        Assert.True(_servico.SuportaDanfe(Amostra("1-nfe-autorizada.xml")))
        Assert.True(_servico.SuportaDanfe(Amostra("nfce-modelo65.xml")))
        Assert.False(_servico.SuportaDanfe(Amostra("3-resumo-nfe.xml")))
        Assert.False(_servico.SuportaDanfe(Amostra("4-evento-cancelamento.xml")))
        Dim quebrado = Path.Combine(Pasta, "quebrado.xml")
        File.WriteAllText(quebrado, "<nfeProc><NFe><mod>55")
        Assert.False(_servico.SuportaDanfe(quebrado))
        Assert.False(_servico.SuportaDanfe(Path.Combine(Pasta, "nao-existe.xml")))
    End Sub

    <Fact>
    Public Sub ServicoListaOsProcessadosEGeraODanfeDoMaisRecente()
        ' An empty folder has no processed XML, so the service throws.
        Assert.Throws(Of FileNotFoundException)(Function() _servico.GerarDanfeDoUltimoXml(Pasta, Pasta))

        Dim antigo = CopiarParaDownloads("1-nfe-autorizada.xml", "procNFe_v4.00.xsd")
        ' Backdating 1234 by a day makes 1235 the newest. The list comes newest first and leaves
        ' out the summary.
        File.SetLastWriteTime(antigo, DateTime.Now.AddDays(-1))
        CopiarParaDownloads("2-nfe-cancelada.xml", "procNFe_v4.00.xsd")
        CopiarParaDownloads("3-resumo-nfe.xml", "resNFe_v1.01.xsd")

        Dim itens = _servico.ListarXmlsProcessados(PastaDownloads)
        Assert.Equal({"NFe 1235 | FORNECEDOR EXEMPLO INDUSTRIA E COMERCIO LTDA", "NFe 1234 | FORNECEDOR EXEMPLO INDUSTRIA E COMERCIO LTDA"},
                     itens.Select(Function(i) String.Join(" | ", i.Descricao.Split({" | "}, StringSplitOptions.None).Take(2))).ToArray())
        ' The most recent file by write time is the one rendered.
        Dim html = File.ReadAllText(_servico.GerarDanfeDoUltimoXml(PastaDownloads, Pasta))
        Assert.Contains("N&ordm; 1235", html)
    End Sub

    <Fact>
    Public Sub ImprimirDanfeGeraOPdfNaPastaDoTipoEOEntregaAoSistema()
        SalvarSettings()
        CopiarParaDownloads("nfce-modelo65.xml", "procNFe_v4.00.xsd")
        Dim form = AbrirForm1()
        ' The PDF goes under the type's folder (NFCe, not NFe), named after the XML with .pdf in
        ' place of .xml.
        Dim pdf = Path.Combine(PastaDownloads, "NFCe", "PDF", "nfce-modelo65_procNFe_v4.00.xsd.pdf")
        form.BtnImprimirDanfe.PerformClick()

        Assert.Equal("PDF do DANFE gerado e aberto para impressao.", form.TxtResultado.Text)
        ' The fake xdg-open only records the path it is given. The wait polls 100 times every 50
        ' ms, about five seconds.
        EsperarAbertura(pdf)
        Dim texto = TextoDoPdf(pdf)
        Assert.Contains("FORNECEDOR EXEMPLO INDUSTRIA E COMERCIO LTDA", texto)
        Assert.Contains("3524 1211 2223 3300 0181 6500 2000 0000 8814 0596 8783", texto)
    End Sub

    <Fact>
    Public Sub PdfDoDanfePeloNavegadorEVazioSemDanfe()
        ' The PDF is named after the XML and placed in the given folder; a cancelled note still
        ' gets one.
        Dim pdf = _servico.GerarPdfDanfe(Amostra("2-nfe-cancelada.xml"), Path.Combine(Pasta, "PDF"))
        Assert.Equal(Path.Combine(Pasta, "PDF", "2-nfe-cancelada.pdf"), pdf)
        Dim texto = TextoDoPdf(pdf)
        Assert.Contains("FORNECEDOR EXEMPLO", texto)
        Assert.Contains("3524 1211 2223 3300 0181 5500 1000 0012 3512 0394 8571", texto)
        ' For a file with no DANFE, the Tentar variant returns an empty string instead of
        ' throwing.
        Assert.Equal("", _servico.TentarGerarPdfDanfe(Amostra("3-resumo-nfe.xml")))
    End Sub
End Class
