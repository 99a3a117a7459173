''' <summary>
''' Tests for the main form's document grid: filters, page size, organizing the downloads folder,
''' and opening a file. AbrirComTresNotas saves a page size, copies two NF-e samples and one NFC-e
''' sample, and opens the form. Numeros reads the Numero of each grid row, sorted, so assertions
''' ignore row order. Pesquisar always clicks Nova pesquisa before filling filters and searching, so
''' each search starts from cleared filters.
''' </summary>
Public Class ListaTestes
    Inherits TesteDoPrograma

    Private Function AbrirComTresNotas(Optional registrosPorPagina As Integer = 100) As Form1
        ' The page size is saved before the form opens, so the first load already uses it.
        SalvarSettings(Sub(s) s.RegistrosPorPagina = registrosPorPagina)
        CopiarParaDownloads("1-nfe-autorizada.xml", "procNFe_v4.00.xsd")
        CopiarParaDownloads("2-nfe-cancelada.xml", "procNFe_v4.00.xsd")
        CopiarParaDownloads("nfce-modelo65.xml", "procNFe_v4.00.xsd")
        Return AbrirForm1()
    End Function

    Private Shared Function Numeros(form As Form1) As String()
        ' The numbers are sorted as strings, so "88" comes after "1235" in every expected array.
        Return form.GridDocumentos.Rows.Cast(Of DataGridViewRow)().Select(Function(r) DirectCast(r.DataBoundItem, DocumentoFiscalResumo).Numero).OrderBy(Function(n) n).ToArray()
    End Function

    Private Shared Function Pesquisar(form As Form1, preencher As Action) As String()
        form.BtnNovaPesquisa.PerformClick()
        preencher()
        form.BtnPesquisar.PerformClick()
        Return Numeros(form)
    End Function

    <Fact>
    Public Sub PesquisarFiltraPorChaveSerieNumeroSituacaoEPeriodo()
        Dim form = AbrirComTresNotas()
        Assert.Equal({"1234", "1235", "88"}, Numeros(form))

        Assert.Equal({"1234"}, Pesquisar(form, Sub() form.TxtChaveAcesso.Text = "1102938476"))
        Assert.Equal({"88"}, Pesquisar(form, Sub() form.TxtSerie.Text = "2"))
        Assert.Equal({"1234", "1235"}, Pesquisar(form, Sub()
                                                           form.TxtNumeroInicial.Text = "1234"
                                                           form.TxtNumeroFinal.Text = "1235"
                                                       End Sub))
        ' Numbers of different lengths compare as numbers.
        Assert.Equal({"88"}, Pesquisar(form, Sub()
                                                 ' Compared as text, "88" sorts after "100" and would
                                                 ' be excluded. Only a numeric comparison, 50 ≤ 88 ≤
                                                 ' 100, keeps it and drops 1234 and 1235.
                                                 form.TxtNumeroInicial.Text = "50"
                                                 form.TxtNumeroFinal.Text = "100"
                                             End Sub))
        Assert.Equal({"1235"}, Pesquisar(form, Sub() form.CmbSituacaoNFe.SelectedItem = "Cancelado"))
        Assert.Equal({"1234", "88"}, Pesquisar(form, Sub() form.CmbSituacaoNFe.SelectedItem = "Autorizado"))
        Assert.Equal({"1235", "88"}, Pesquisar(form, Sub()
                                                         form.TxtPeriodoInicial.Text = "2024-12-11"
                                                         form.TxtPeriodoFinal.Text = "2024-12-13"
                                                     End Sub))
        ' Series 9 matches none of the samples. That leaves the grid empty and sets the "nothing
        ' found" message checked next.
        Assert.Empty(Pesquisar(form, Sub() form.TxtSerie.Text = "9"))
        Assert.Equal("Nenhum XML encontrado com o filtro informado.", form.TxtResultado.Text)

        ' Nova pesquisa clears every filter.
        form.BtnNovaPesquisa.PerformClick()
        ' After the reset, the situation combo is back on its first item and every text filter is
        ' empty, so all three notes are listed again.
        Assert.Equal(0, form.CmbSituacaoNFe.SelectedIndex)
        Assert.True({form.TxtChaveAcesso, form.TxtSerie, form.TxtNumeroInicial, form.TxtNumeroFinal, form.TxtPeriodoInicial, form.TxtPeriodoFinal}.All(Function(t) t.Text = ""))
        Assert.Equal({"1234", "1235", "88"}, Numeros(form))
    End Sub

    <Fact>
    Public Sub RegistrosPorPaginaLimitaEGradeEComboAndamJuntos()
        ' With a page size of 2, only two of the three notes load, and the grid and the combo hold
        ' the same two items.
        Dim form = AbrirComTresNotas(registrosPorPagina:=2)
        Assert.Equal(2, form.GridDocumentos.Rows.Count)
        Assert.Equal(2, form.CmbXmls.Items.Count)
        Assert.EndsWith("Foram carregados 2 XML(s) para visualizacao.", form.TxtResultado.Text)

        ' Selecting a row in the grid moves the combo to the same index, and changing the combo
        ' moves the grid row back. The final assertion checks that both point to the same file.
        form.GridDocumentos.CurrentCell = form.GridDocumentos.Rows(1).Cells(0)
        Assert.Equal(1, form.CmbXmls.SelectedIndex)
        form.CmbXmls.SelectedIndex = 0
        Assert.Equal(0, form.GridDocumentos.CurrentRow.Index)
        Assert.Equal(DirectCast(form.CmbXmls.SelectedItem, XmlDanfeItem).CaminhoArquivo, DirectCast(form.GridDocumentos.CurrentRow.DataBoundItem, DocumentoFiscalResumo).CaminhoArquivo)
    End Sub

    <Fact>
    Public Sub AtualizarListaXmlOrganizaOsDownloadsENovosXmlsAparecem()
        Dim form = AbrirComTresNotas()
        Dim notas = Path.Combine(PastaDownloads, "NFe", "Notas")
        ' Opening the form has already moved the samples into type folders: two NF-e into
        ' NFe/Notas and the NFC-e into NFCe/Notas.
        Assert.Equal(2, Directory.GetFiles(notas).Length)
        Assert.Single(Directory.GetFiles(Path.Combine(PastaDownloads, "NFCe", "Notas")))

        ' The summary is copied after the form opened, so it stays in the root of the downloads
        ' folder until the refresh moves it into NFe/Resumos. The grid still shows three rows
        ' afterwards.
        Dim resumo = CopiarParaDownloads("3-resumo-nfe.xml", "resNFe_v1.01.xsd")
        form.BtnAtualizarListaXml.PerformClick()
        Assert.False(File.Exists(resumo))
        Assert.True(File.Exists(Path.Combine(PastaDownloads, "NFe", "Resumos", Path.GetFileName(resumo))))
        Assert.Equal(3, form.GridDocumentos.Rows.Count)
    End Sub

    <Fact>
    Public Sub AbrirXmlEntregaOArquivoSelecionadoAoSistema()
        Dim form = AbrirComTresNotas()
        ' Row 1 is selected instead of the default first row, so the test proves the open action
        ' uses the selected row's file.
        form.GridDocumentos.CurrentCell = form.GridDocumentos.Rows(1).Cells(0)
        form.BtnAbrirXml.PerformClick()
        EsperarAbertura(DirectCast(form.GridDocumentos.CurrentRow.DataBoundItem, DocumentoFiscalResumo).CaminhoArquivo)
    End Sub
End Class
