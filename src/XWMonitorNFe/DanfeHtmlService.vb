' Finds fiscal XML files under a download folder, summarizes and catalogs them, reorganizes them
' into per-type folders, and renders DANFE HTML and PDF files from processed notes. Listing and
' cataloging read each file with LINQ to XML, matching elements by local name so namespaces do not
' matter, and fall back from document fields to values parsed out of the 44-digit access key.
' Rendering deserializes the procNFe, builds the DANFE model, renders HTML through the
' NFe.Danfe.Html library, wraps it in a page with screen and print styles, and for PDFs prints
' that HTML with a headless browser. The PDF folder for an XML is derived from where the XML sits,
' so reorganizing and PDF generation must agree on the Type\Category and Type\PDF layout.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports NFe.Danfe.Html
Imports NFe.Danfe.Html.Dominio

Public Class DanfeHtmlService
    ''' <summary>
    ''' Used for both the page body and the viewer shell so the padding around the pages has the
    ''' same color on screen; the print rules replace it with white.
    ''' </summary>
    Private Const CorFundoTela As String = "#f4f0da"

    ''' <summary>
    ''' Returns procNFe files newest first by last write time; a missing folder gives an empty list
    ''' rather than an exception.
    ''' </summary>
    Public Function ListarDocumentosDetalhados(ByVal diretorioDownload As String) As List(Of DocumentoFiscalResumo)
        If Not Directory.Exists(diretorioDownload) Then
            Return New List(Of DocumentoFiscalResumo)
        End If

        ' Only names containing "_procNFe_" are taken, in all subfolders, so reorganized notes
        ' under Type\Notas are still found.
        Dim arquivosProc = Directory.GetFiles(diretorioDownload, "*_procNFe_*.xml", SearchOption.AllDirectories)

        ' CriarResumoDocumento has no exception handling, so one unreadable or malformed procNFe
        ' makes the whole listing throw.
        Return arquivosProc.OrderByDescending(Function(path) File.GetLastWriteTime(path)) _
            .Select(Function(path) CriarResumoDocumento(path)) _
            .ToList()
    End Function

    ''' <summary>
    ''' Flattens each summary into a picker item whose description reads like "NFe 123 | Emitente |
    ''' 05/03/2024 10:00:00 | R$ 1.234,50", keeping the newest-first order.
    ''' </summary>
    Public Function ListarXmlsProcessados(ByVal diretorioDownload As String) As List(Of XmlDanfeItem)
        Return ListarDocumentosDetalhados(diretorioDownload).Select(Function(doc) New XmlDanfeItem() With {
            .CaminhoArquivo = doc.CaminhoArquivo,
            .NomeArquivo = doc.NomeArquivo,
            .Descricao = String.Format(CultureInfo.InvariantCulture, "{0} {1} | {2} | {3} | {4}", doc.TipoDocumento, doc.Numero, doc.RazaoSocialEmitente, doc.DataEmissaoTexto, doc.ValorTotalTexto)
        }).ToList()
    End Function

    ''' <summary>
    ''' Unlike the procNFe listing, this takes every XML file and never fails on a bad file, because
    ''' CriarCatalogoXml returns a minimal entry for files it cannot read.
    ''' </summary>
    Public Function ListarXmlsCatalogo(ByVal diretorioDownload As String) As List(Of DocumentoXmlCatalogo)
        If Not Directory.Exists(diretorioDownload) Then
            Return New List(Of DocumentoXmlCatalogo)
        End If

        Dim arquivosXml = Directory.GetFiles(diretorioDownload, "*.xml", SearchOption.AllDirectories)

        Return arquivosXml.
            OrderByDescending(Function(path) File.GetLastWriteTime(path)).
            Select(Function(path) CriarCatalogoXml(path)).
            Where(Function(item) item IsNot Nothing).
            ToList()
    End Function

    ''' <summary>
    ''' Because the list is sorted newest first, the first item is the most recently written
    ''' procNFe. The HTML takes the XML file name with an .html extension, in diretorioSaida.
    ''' </summary>
    Public Function GerarDanfeDoUltimoXml(ByVal diretorioDownload As String, ByVal diretorioSaida As String) As String
        ' The file name of the chosen XML is the only part of the result that depends on the
        ' listing; the description text built there is not used here.
        Dim arquivos = ListarXmlsProcessados(diretorioDownload)
        Dim ultimo = arquivos.FirstOrDefault()

        If ultimo Is Nothing Then
            Throw New FileNotFoundException("Nenhum XML procNFe foi encontrado para gerar o DANFE.")
        End If

        ' No unique suffix is added, so generating again for the same XML overwrites the earlier
        ' HTML in diretorioSaida.
        Return GerarDanfeHtml(ultimo.CaminhoArquivo, diretorioSaida, Path.GetFileNameWithoutExtension(ultimo.CaminhoArquivo) & ".html")
    End Function

    ''' <summary>
    ''' Produces a throwaway HTML under the user's temp folder, used as the input for PDF printing.
    ''' </summary>
    Public Function GerarDanfeHtmlTemporario(ByVal caminhoXml As String) As String
        Dim diretorioTemporario = Path.Combine(Path.GetTempPath(), "XWMonitorNFe", "Danfe")

        Directory.CreateDirectory(diretorioTemporario)
        ' Cleanup runs before writing, so files older than 12 hours are removed while the new one
        ' is kept.
        LimparHtmlTemporarioAntigo(diretorioTemporario)

        ' The GUID in "N" form (32 hex digits, no dashes) keeps concurrent or repeated renders of
        ' the same XML from colliding.
        Dim nomeArquivo = Path.GetFileNameWithoutExtension(caminhoXml) & "_" & Guid.NewGuid().ToString("N") & ".html"
        Return GerarDanfeHtml(caminhoXml, diretorioTemporario, nomeArquivo)
    End Function

    ''' <summary>
    ''' The PDF takes the XML's base name, e.g. ABC_procNFe_1.xml becomes ABC_procNFe_1.pdf in
    ''' diretorioPdf; the temporary HTML is left for the age-based cleanup.
    ''' </summary>
    Public Function GerarPdfDanfe(ByVal caminhoXml As String, ByVal diretorioPdf As String) As String
        Dim caminhoHtml = GerarDanfeHtmlTemporario(caminhoXml)
        Dim caminhoPdf = Path.Combine(diretorioPdf, Path.GetFileNameWithoutExtension(caminhoXml) & ".pdf")

        Directory.CreateDirectory(diretorioPdf)
        GerarPdfDoHtml(caminhoHtml, caminhoPdf)

        Return caminhoPdf
    End Function

    ''' <summary>
    ''' Best-effort PDF generation: returns the PDF path, or an empty string when the XML is not
    ''' model 55 or 65 or when any step fails.
    ''' </summary>
    Public Function TentarGerarPdfDanfe(ByVal caminhoXml As String) As String
        If Not SuportaDanfe(caminhoXml) Then
            Return String.Empty
        End If

        Dim tipoDocumento = DeterminarTipoDocumentoPorArquivo(caminhoXml)
        ' The PDF folder follows the XML's own location, e.g. Download\NFe\Notas\x.xml gives
        ' Download\NFe\PDF.
        Dim diretorioPdf = ObterDiretorioPdfDoXml(caminhoXml, tipoDocumento)
        Directory.CreateDirectory(diretorioPdf)

        Try
            Return GerarPdfDanfe(caminhoXml, diretorioPdf)
        Catch
            ' Failures such as no browser found or a rendering error are swallowed here; callers
            ' only see the empty string.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Moves every XML under diretorioDownload into diretorioDownload\Type\Category, carries its
    ''' PDF along, and creates missing PDFs for model 55 and 65 notes.
    ''' </summary>
    Public Sub OrganizarArquivosExistentes(ByVal diretorioDownload As String)
        If Not Directory.Exists(diretorioDownload) Then
            Return
        End If

        ' Removes every .html file under the folder first, so earlier HTML output left beside the
        ' XMLs does not survive reorganizing.
        LimparHtmlsLegados(diretorioDownload)

        ' GetFiles returns a snapshot taken before any move, so files moved into the new folders
        ' during this loop are not visited again.
        For Each caminhoAtual In Directory.GetFiles(diretorioDownload, "*.xml", SearchOption.AllDirectories)
            Try
                Dim documento = XDocument.Load(caminhoAtual)
                Dim modelo = ValorPorLocalName(documento, "mod")
                ' The file name without extension serves as the "schema" hint for both type and
                ' category detection.
                Dim schema = Path.GetFileNameWithoutExtension(caminhoAtual)
                ' The model code wins over the name; e.g. mod 65 gives NFCe even if the name
                ' contains "nfe".
                Dim tipoDocumento = DeterminarTipoDocumentoLegado(modelo, schema)
                Dim categoriaXml = DeterminarCategoriaXml(schema)
                Dim diretorioDestinoBase = Path.Combine(diretorioDownload, tipoDocumento)
                Dim diretorioXmlAlvo = Path.Combine(diretorioDestinoBase, categoriaXml)
                Dim diretorioPdfAlvo = Path.Combine(diretorioDestinoBase, "PDF")
                Dim nomeArquivo = Path.GetFileName(caminhoAtual)
                Dim caminhoDestino = Path.Combine(diretorioXmlAlvo, nomeArquivo)
                Dim nomePdf = Path.GetFileNameWithoutExtension(nomeArquivo) & ".pdf"

                Directory.CreateDirectory(diretorioXmlAlvo)
                Directory.CreateDirectory(diretorioPdfAlvo)

                ' The XML's PDF is taken from the PDF folder beside its current location before the
                ' XML moves. After the move that folder can no longer be found from the XML.
                Dim diretorioPdfOrigem = Path.Combine(Path.GetDirectoryName(caminhoAtual), "PDF")
                MoverPdfsLegados(diretorioPdfOrigem, diretorioPdfAlvo, nomePdf)

                ' A file already in its target place is left alone; the comparison ignores case,
                ' matching Windows path rules.
                If Not String.Equals(caminhoAtual, caminhoDestino, StringComparison.OrdinalIgnoreCase) Then
                    ' When the target already holds a file with the same name, the incoming copy
                    ' is deleted instead of moved, so the file already in place is the one kept.
                    If File.Exists(caminhoDestino) Then
                        File.Delete(caminhoAtual)
                    Else
                        File.Move(caminhoAtual, caminhoDestino)
                    End If
                End If

                ' Only models 55 and 65 get a DANFE; the PDF folder computed from caminhoDestino
                ' resolves to diretorioPdfAlvo, so the existence check and the generation point to
                ' the same place.
                If modelo = "55" OrElse modelo = "65" Then
                    Dim caminhoPdfEsperado = Path.Combine(diretorioPdfAlvo, nomePdf)
                    If Not File.Exists(caminhoPdfEsperado) Then
                        TentarGerarPdfDanfe(caminhoDestino)
                    End If
                End If
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Reads the first "mod" element anywhere in the document; a missing file or unparsable XML
    ''' counts as unsupported.
    ''' </summary>
    Public Function SuportaDanfe(ByVal caminhoXml As String) As Boolean
        If Not File.Exists(caminhoXml) Then
            Return False
        End If

        Try
            Dim documento = XDocument.Load(caminhoXml)
            Dim modelo = ValorPorLocalName(documento, "mod")
            Return modelo = "55" OrElse modelo = "65"
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the summary from the first ide, emit, ICMSTot, infProt and infNFe elements in the
    ''' document; missing elements yield empty strings, 0 or DateTime.MinValue rather than errors.
    ''' </summary>
    Private Function CriarResumoDocumento(ByVal caminhoXml As String) As DocumentoFiscalResumo
        Dim documento = XDocument.Load(caminhoXml)
        Dim emit = PrimeiroDescendente(documento, "emit")
        Dim ide = PrimeiroDescendente(documento, "ide")
        Dim total = PrimeiroDescendente(documento, "ICMSTot")
        Dim prot = PrimeiroDescendente(documento, "infProt")
        Dim infNfe = PrimeiroDescendente(documento, "infNFe")
        Dim tipoDocumento = ObterTipoDocumento(Valor(ide, "mod"))

        Return New DocumentoFiscalResumo() With {
            .CaminhoArquivo = caminhoXml,
            .NomeArquivo = Path.GetFileName(caminhoXml),
            .ChaveAcesso = RemoverPrefixoNFe(ValorAtributo(infNfe, "Id")),
            .Serie = Valor(ide, "serie"),
            .Numero = Valor(ide, "nNF"),
            .Modelo = Valor(ide, "mod"),
            .CnpjEmitente = ColetarDocumento(emit),
            .RazaoSocialEmitente = Valor(emit, "xNome"),
            .InscricaoEstadualEmitente = Valor(emit, "IE"),
            .DataEmissao = DataSegura(Valor(ide, "dhEmi")),
            .DataEmissaoTexto = FormatarData(Valor(ide, "dhEmi")),
            .TipoOperacao = If(Valor(ide, "tpNF") = "0", "Entrada", "Saida"),
            .ValorTotal = DecimalSeguro(Valor(total, "vNF")),
            .ValorTotalTexto = FormatarMoeda(Valor(total, "vNF")),
            .SituacaoNFe = Valor(prot, "xMotivo"),
            .DataInclusao = File.GetLastWriteTime(caminhoXml),
            .DataInclusaoTexto = File.GetLastWriteTime(caminhoXml).ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture),
            .TipoDocumento = tipoDocumento,
            .CaminhoPdf = ObterCaminhoPdfCatalogo(caminhoXml, tipoDocumento)
        }
    End Function

    ''' <summary>
    ''' Catalog entries have extra fallbacks because the folder can hold events, summaries and other
    ''' XMLs that lack ide or emit.
    ''' </summary>
    Private Function CriarCatalogoXml(ByVal caminhoXml As String) As DocumentoXmlCatalogo
        Try
            Dim documento = XDocument.Load(caminhoXml)
            Dim schemaArquivo = Path.GetFileNameWithoutExtension(caminhoXml)
            Dim ide = PrimeiroDescendente(documento, "ide")
            Dim emit = PrimeiroDescendente(documento, "emit")
            Dim infNfe = PrimeiroDescendente(documento, "infNFe")
            Dim infEvento = PrimeiroDescendente(documento, "infEvento")
            Dim prot = PrimeiroDescendente(documento, "infProt")
            Dim modelo = Valor(ide, "mod")
            ' The catalog keeps a type from the name even when mod is absent, e.g. a CTe file
            ' becomes "CTe".
            Dim tipoDocumento = DeterminarTipoDocumentoLegado(modelo, schemaArquivo)
            Dim categoriaXml = DeterminarCategoriaXml(schemaArquivo)
            Dim chave = RemoverPrefixoNFe(ValorAtributo(infNfe, "Id"))

            ' The key is searched in order: infNFe Id, then chNFe inside infEvento, then the first
            ' chNFe anywhere.
            If String.IsNullOrWhiteSpace(chave) Then
                chave = Valor(infEvento, "chNFe")
            End If

            If String.IsNullOrWhiteSpace(chave) Then
                chave = ValorPorLocalName(documento, "chNFe")
            End If

            ' A key that does not reduce to exactly 44 digits gives an empty info object, so every
            ' fallback below from it stays empty.
            Dim chaveInfo = LerInformacoesDaChave(chave)
            Dim emitente = Valor(emit, "xNome")

            If String.IsNullOrWhiteSpace(emitente) Then
                emitente = ValorPorLocalName(documento, "xNome")
            End If

            Dim documentoEmitente = ColetarDocumento(emit)
            Dim data = Valor(ide, "dhEmi")

            ' The date is searched in order: ide dhEmi, infEvento dhEvento, then the first
            ' dhEvento, dhEmi, dEmi and dhRecbto anywhere in the document.
            If String.IsNullOrWhiteSpace(data) Then
                data = Valor(infEvento, "dhEvento")
            End If

            If String.IsNullOrWhiteSpace(data) Then
                data = ValorPorLocalName(documento, "dhEvento")
            End If

            If String.IsNullOrWhiteSpace(data) Then
                data = ValorPorLocalName(documento, "dhEmi")
            End If

            If String.IsNullOrWhiteSpace(data) Then
                data = ValorPorLocalName(documento, "dEmi")
            End If

            If String.IsNullOrWhiteSpace(data) Then
                data = ValorPorLocalName(documento, "dhRecbto")
            End If

            ' vNF is taken from anywhere in the document, not only from ICMSTot as in the procNFe
            ' summary.
            Dim valorNota = ValorPorLocalName(documento, "vNF")
            Dim serie = Valor(ide, "serie")

            ' Series, number, model and issuer document fall back to the access key fields when
            ' the XML itself does not carry them.
            If String.IsNullOrWhiteSpace(serie) Then
                serie = chaveInfo.Serie
            End If

            Dim numero = Valor(ide, "nNF")

            If String.IsNullOrWhiteSpace(numero) Then
                numero = chaveInfo.NumeroDocumento
            End If

            If String.IsNullOrWhiteSpace(modelo) Then
                modelo = chaveInfo.Modelo
            End If

            If String.IsNullOrWhiteSpace(documentoEmitente) Then
                documentoEmitente = chaveInfo.CnpjEmitente
            End If

            Dim caminhoPdf = ObterCaminhoPdfCatalogo(caminhoXml, tipoDocumento)

            Return New DocumentoXmlCatalogo() With {
                .CaminhoArquivo = caminhoXml,
                .NomeArquivo = Path.GetFileName(caminhoXml),
                .SchemaArquivo = schemaArquivo,
                .TipoDocumento = tipoDocumento,
                .CategoriaXml = categoriaXml,
                .CategoriaExibicao = TraduzirCategoriaXml(categoriaXml),
                .Modelo = modelo,
                .ChaveAcesso = chave,
                .Serie = serie,
                .Numero = numero,
                .Emitente = emitente,
                .DocumentoEmitente = documentoEmitente,
                .Situacao = Valor(prot, "xMotivo"),
                .DataDocumento = DataSeguraOpcional(data),
                .DataDocumentoTexto = If(String.IsNullOrWhiteSpace(data), chaveInfo.CompetenciaTexto, FormatarData(data)),
                .ValorDocumento = DecimalSeguraOpcional(valorNota),
                .ValorDocumentoTexto = If(String.IsNullOrWhiteSpace(valorNota), String.Empty, FormatarMoeda(valorNota)),
                .DataInclusao = File.GetLastWriteTime(caminhoXml),
                .DataInclusaoTexto = File.GetLastWriteTime(caminhoXml).ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture),
                .CaminhoPdf = caminhoPdf,
                .SuportaDanfe = SuportaDanfe(caminhoXml),
                .PossuiPdf = File.Exists(caminhoPdf),
                .UfCodigo = chaveInfo.UfCodigo,
                .CompetenciaChave = chaveInfo.CompetenciaTexto,
                .TipoEmissao = chaveInfo.TipoEmissaoTexto,
                .CodigoNumerico = chaveInfo.CodigoNumerico,
                .DigitoVerificador = chaveInfo.DigitoVerificador
            }
        Catch
            Return New DocumentoXmlCatalogo() With {
                .CaminhoArquivo = caminhoXml,
                .NomeArquivo = Path.GetFileName(caminhoXml),
                .SchemaArquivo = Path.GetFileNameWithoutExtension(caminhoXml),
                .TipoDocumento = DeterminarTipoDocumentoLegado(String.Empty, Path.GetFileNameWithoutExtension(caminhoXml)),
                .CategoriaXml = "OutrosXml",
                .CategoriaExibicao = TraduzirCategoriaXml("OutrosXml"),
                .DataInclusao = File.GetLastWriteTime(caminhoXml),
                .DataInclusaoTexto = File.GetLastWriteTime(caminhoXml).ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
            }
        End Try
    End Function

    ''' <summary>
    ''' Builds the library's DANFE model from the deserialized procNFe, adding the authorization
    ''' status and a "protocol - date" line when a protocol is present.
    ''' </summary>
    Private Function MontarDanfeNfe(ByVal caminhoXml As String) As Dominio.DanfeNFe
        Dim nfeProc = DesserializarNfeProc(caminhoXml)

        If nfeProc Is Nothing OrElse nfeProc.NFe Is Nothing Then
            ' A null NFe body means the file is not a usable procNFe, so rendering stops here
            ' rather than producing an empty DANFE.
            Throw New ApplicationException("Nao foi possivel desserializar o XML procNFe para gerar o DANFE oficial.")
        End If

        Dim status As CrossCutting.Status
        If nfeProc.protNFe Is Nothing OrElse nfeProc.protNFe.infProt Is Nothing Then
            status = CrossCutting.Status.Desconhecido
        Else
            ' cStat is numeric in the typed model and is turned into invariant text to match the
            ' string codes in MapearStatus.
            status = MapearStatus(nfeProc.protNFe.infProt.cStat.ToString(CultureInfo.InvariantCulture))
        End If

        Dim protocoloUso = String.Empty
        If nfeProc.protNFe IsNot Nothing AndAlso nfeProc.protNFe.infProt IsNot Nothing Then
            ' The receipt time is converted to the machine's local time before formatting, e.g.
            ' "1234 - 05/03/2024 10:00:00".
            protocoloUso = String.Format(CultureInfo.InvariantCulture, "{0} - {1:dd/MM/yyyy HH:mm:ss}", nfeProc.protNFe.infProt.nProt, nfeProc.protNFe.infProt.dhRecbto.LocalDateTime)
        End If

        Return New Dominio.DanfeNFe(nfeProc.NFe, status, protocoloUso, String.Empty, Nothing, String.Empty)
    End Function

    Private Function DesserializarNfeProc(ByVal caminhoXml As String) As NFe.Classes.nfeProc
        Dim serializer As New XmlSerializer(GetType(NFe.Classes.nfeProc))

        ' The StreamReader starts with UTF-8 but detects a byte-order mark, so BOM-marked UTF-16
        ' files also read correctly.
        Using reader As New StreamReader(caminhoXml, Encoding.UTF8, True)
            Return DirectCast(serializer.Deserialize(reader), NFe.Classes.nfeProc)
        End Using
    End Function

    ''' <summary>
    ''' Returns the issuer's CNPJ, or its CPF when the CNPJ is missing or blank, reading only direct
    ''' children of the element.
    ''' </summary>
    Private Function ColetarDocumento(ByVal elemento As XElement) As String
        If elemento Is Nothing Then
            Return String.Empty
        End If

        Dim doc = Valor(elemento, "CNPJ")
        If Not String.IsNullOrWhiteSpace(doc) Then
            Return doc
        End If

        Return Valor(elemento, "CPF")
    End Function

    ''' <summary>
    ''' Produces "number - date", or only the formatted date when there is no number; an unparsable
    ''' date stays as its raw text.
    ''' </summary>
    Private Function MontarProtocoloUso(ByVal prot As XElement) As String
        If prot Is Nothing Then
            Return String.Empty
        End If

        Dim numeroProtocolo = Valor(prot, "nProt")
        Dim dataProtocolo = Valor(prot, "dhRecbto")
        Dim dataFormatada = FormatarData(dataProtocolo)

        If String.IsNullOrWhiteSpace(numeroProtocolo) Then
            Return dataFormatada
        End If

        Return String.Format(CultureInfo.InvariantCulture, "{0} - {1}", numeroProtocolo, dataFormatada)
    End Function

    ''' <summary>
    ''' Maps the protocol status code to the DANFE status; codes not listed here become
    ''' Desconhecido.
    ''' </summary>
    Private Function MapearStatus(ByVal cStat As String) As CrossCutting.Status
        Select Case cStat
            Case "100", "150"
                Return CrossCutting.Status.Autorizado
            Case "101", "151", "135", "155"
                Return CrossCutting.Status.Cancelado
            Case "110", "301", "302"
                Return CrossCutting.Status.Denegado
            Case "204"
                Return CrossCutting.Status.Duplicada
            Case Else
                Return CrossCutting.Status.Desconhecido
        End Select
    End Function

    ''' <summary>
    ''' Turns the freight mode code into a label; unknown codes are returned unchanged.
    ''' </summary>
    Private Function DescreverFrete(ByVal modFrete As String) As String
        Select Case modFrete
            Case "0"
                Return "Por conta do emitente"
            Case "1"
                Return "Por conta do destinatario"
            Case "2"
                Return "Por conta de terceiros"
            Case "3"
                Return "Transporte proprio remetente"
            Case "4"
                Return "Transporte proprio destinatario"
            Case "9"
                Return "Sem frete"
            Case Else
                Return modFrete
        End Select
    End Function

    ''' <summary>
    ''' Searches all descendants in document order and returns the first whose local name matches,
    ''' ignoring namespaces; a null source gives Nothing.
    ''' </summary>
    Private Function PrimeiroDescendente(ByVal origem As XContainer, ByVal nomeLocal As String) As XElement
        If origem Is Nothing Then
            Return Nothing
        End If

        Return origem.Descendants().FirstOrDefault(Function(node) node.Name.LocalName = nomeLocal)
    End Function

    ''' <summary>
    ''' Unlike ValorPorLocalName, this looks only at direct children, so ide's "mod" is not confused
    ''' with a deeper element of the same name.
    ''' </summary>
    Private Function Valor(ByVal origem As XContainer, ByVal nomeLocal As String) As String
        If origem Is Nothing Then
            Return String.Empty
        End If

        Dim elemento = origem.Elements().FirstOrDefault(Function(node) node.Name.LocalName = nomeLocal)
        If elemento Is Nothing Then
            Return String.Empty
        End If

        Return elemento.Value
    End Function

    ''' <summary>
    ''' Document-wide search by local name; the first match in document order wins, which matters
    ''' when a name repeats.
    ''' </summary>
    Private Function ValorPorLocalName(ByVal origem As XContainer, ByVal nomeLocal As String) As String
        If origem Is Nothing Then
            Return String.Empty
        End If

        Dim elemento = origem.Descendants().FirstOrDefault(Function(node) node.Name.LocalName = nomeLocal)
        If elemento Is Nothing Then
            Return String.Empty
        End If

        Return elemento.Value
    End Function

    ''' <summary>
    ''' Missing element or attribute both give an empty string, so callers can chain without null
    ''' checks.
    ''' </summary>
    Private Function ValorAtributo(ByVal elemento As XElement, ByVal nome As String) As String
        If elemento Is Nothing OrElse elemento.Attribute(nome) Is Nothing Then
            Return String.Empty
        End If

        Return elemento.Attribute(nome).Value
    End Function

    ''' <summary>
    ''' Parses with invariant culture, so XML values like "1234.50" read as 1234.50; anything
    ''' unparsable becomes 0.
    ''' </summary>
    Private Function DecimalSeguro(ByVal valor As String) As Decimal
        Dim retorno As Decimal

        If Decimal.TryParse(valor, NumberStyles.Any, CultureInfo.InvariantCulture, retorno) Then
            Return retorno
        End If

        Return 0D
    End Function

    ''' <summary>
    ''' Same parsing as DecimalSeguro, but blank or unparsable input gives Nothing, so the catalog
    ''' can show no value instead of zero.
    ''' </summary>
    Private Function DecimalSeguraOpcional(ByVal valor As String) As Decimal?
        If String.IsNullOrWhiteSpace(valor) Then
            Return Nothing
        End If

        Dim retorno As Decimal

        If Decimal.TryParse(valor, NumberStyles.Any, CultureInfo.InvariantCulture, retorno) Then
            Return retorno
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Tries an offset-aware invariant parse first, e.g. "2024-03-05T10:00:00-03:00" is converted
    ''' to local time, then a pt-BR date like "05/03/2024"; DateTime.MinValue marks failure.
    ''' </summary>
    Private Function DataSegura(ByVal valor As String) As DateTime
        Dim dataOffset As DateTimeOffset

        If DateTimeOffset.TryParse(valor, CultureInfo.InvariantCulture, DateTimeStyles.None, dataOffset) Then
            Return dataOffset.LocalDateTime
        End If

        Dim dataLocal As DateTime
        If DateTime.TryParse(valor, New CultureInfo("pt-BR"), DateTimeStyles.None, dataLocal) Then
            Return dataLocal
        End If

        Return DateTime.MinValue
    End Function

    ''' <summary>
    ''' Blank input gives Nothing instead of the MinValue sentinel.
    ''' </summary>
    Private Function DataSeguraOpcional(ByVal valor As String) As DateTime?
        If String.IsNullOrWhiteSpace(valor) Then
            Return Nothing
        End If

        Return DataSegura(valor)
    End Function

    ''' <summary>
    ''' Text that cannot be parsed is returned as it came, so odd dates still show something.
    ''' </summary>
    Private Function FormatarData(ByVal valor As String) As String
        If String.IsNullOrWhiteSpace(valor) Then
            Return String.Empty
        End If

        Dim data = DataSegura(valor)

        If data = DateTime.MinValue Then
            Return valor
        End If

        Return data.ToString("dd/MM/yyyy HH:mm:ss")
    End Function

    ''' <summary>
    ''' Invariant parse, then pt-BR currency with two decimals, e.g. "1234.5" gives "R$ 1.234,50";
    ''' unparsable input is returned unchanged.
    ''' </summary>
    Private Function FormatarMoeda(ByVal valor As String) As String
        Dim numero As Decimal

        If Decimal.TryParse(valor, NumberStyles.Any, CultureInfo.InvariantCulture, numero) Then
            Return numero.ToString("C2", New CultureInfo("pt-BR"))
        End If

        Return valor
    End Function

    ''' <summary>
    ''' Replace removes every occurrence of "NFe", e.g. "NFe3524..." gives "3524..."; the match is
    ''' case-sensitive.
    ''' </summary>
    Private Function RemoverPrefixoNFe(ByVal chave As String) As String
        If String.IsNullOrWhiteSpace(chave) Then
            Return String.Empty
        End If

        Return chave.Replace("NFe", String.Empty)
    End Function

    ''' <summary>
    ''' Every model other than "65", including an empty one, is treated as "NFe".
    ''' </summary>
    Private Function ObterTipoDocumento(ByVal modelo As String) As String
        Select Case modelo
            Case "55"
                Return "NFe"
            Case "65"
                Return "NFCe"
            Case Else
                Return "NFe"
        End Select
    End Function

    ''' <summary>
    ''' Model decides when it is 55 or 65; otherwise the lowercased name is checked for "cte", then
    ''' "mdfe", then "nfe", and the first hit wins, so a name containing both "cte" and "nfe" gives
    ''' "CTe".
    ''' </summary>
    Private Function DeterminarTipoDocumentoLegado(ByVal modelo As String, ByVal schemaOuNome As String) As String
        Select Case modelo
            Case "55"
                Return "NFe"
            Case "65"
                Return "NFCe"
        End Select

        Dim nome = If(schemaOuNome, String.Empty).ToLowerInvariant()

        If nome.Contains("cte") Then
            Return "CTe"
        End If

        If nome.Contains("mdfe") Then
            Return "MDFe"
        End If

        If nome.Contains("nfe") Then
            Return "NFe"
        End If

        Return "Outros"
    End Function

    ''' <summary>
    ''' Order matters: "procnfe" is checked before the event tests, and "resnfe" before "evento", so
    ''' e.g. "x_resNFe" is a summary and "x_procEventoNFe" is an event.
    ''' </summary>
    Private Function DeterminarCategoriaXml(ByVal schemaOuNome As String) As String
        Dim nome = If(schemaOuNome, String.Empty).ToLowerInvariant()

        If nome.Contains("procnfe") Then
            Return "Notas"
        End If

        If nome.Contains("resnfe") Then
            Return "Resumos"
        End If

        If nome.Contains("proceventonfe") OrElse nome.Contains("evento") Then
            Return "Eventos"
        End If

        Return "OutrosXml"
    End Function

    ''' <summary>
    ''' Maps the folder category to a singular label for display; anything unknown reads "Outro
    ''' XML".
    ''' </summary>
    Private Function TraduzirCategoriaXml(ByVal categoriaXml As String) As String
        Select Case categoriaXml
            Case "Notas"
                Return "Nota"
            Case "Resumos"
                Return "Resumo"
            Case "Eventos"
                Return "Evento"
            Case Else
                Return "Outro XML"
        End Select
    End Function

    ''' <summary>
    ''' Non-digits are dropped first, so a key still carrying a prefix or spaces is accepted if
    ''' exactly 44 digits remain.
    ''' </summary>
    Private Function LerInformacoesDaChave(ByVal chave As String) As ChaveAcessoInfo
        Dim chaveTexto = If(chave, String.Empty)
        Dim digitos = New String(chaveTexto.Where(Function(ch) Char.IsDigit(ch)).ToArray())

        If digitos.Length <> 44 Then
            Return New ChaveAcessoInfo()
        End If

        ' The slices add up to the full key: 2 + 4 + 14 + 2 + 3 + 9 + 1 + 8 + 1 = 44 digits.
        Dim info As New ChaveAcessoInfo() With {
            .UfCodigo = digitos.Substring(0, 2),
            .AnoMesEmissao = digitos.Substring(2, 4),
            .CnpjEmitente = digitos.Substring(6, 14),
            .Modelo = digitos.Substring(20, 2),
            .Serie = digitos.Substring(22, 3),
            .NumeroDocumento = digitos.Substring(25, 9),
            .TipoEmissaoCodigo = digitos.Substring(34, 1),
            .CodigoNumerico = digitos.Substring(35, 8),
            .DigitoVerificador = digitos.Substring(43, 1)
        }

        info.CompetenciaTexto = MesAnoDaChave(info.AnoMesEmissao)
        info.TipoEmissaoTexto = DescreverTipoEmissao(info.TipoEmissaoCodigo)

        Return info
    End Function

    ''' <summary>
    ''' Turns the key's year-month digits into "MM/20YY", e.g. "2403" gives "03/2024"; any other
    ''' length gives an empty string.
    ''' </summary>
    Private Function MesAnoDaChave(ByVal anoMes As String) As String
        If String.IsNullOrWhiteSpace(anoMes) OrElse anoMes.Length <> 4 Then
            Return String.Empty
        End If

        Return anoMes.Substring(2, 2) & "/20" & anoMes.Substring(0, 2)
    End Function

    ''' <summary>
    ''' Turns the emission type code into a label; unknown codes are returned unchanged.
    ''' </summary>
    Private Function DescreverTipoEmissao(ByVal codigo As String) As String
        Select Case codigo
            Case "1"
                Return "Normal"
            Case "2"
                Return "Contingencia FS-IA"
            Case "3"
                Return "Contingencia SCAN"
            Case "4"
                Return "Contingencia DPEC"
            Case "5"
                Return "Contingencia FS-DA"
            Case "6"
                Return "Contingencia SVC-AN"
            Case "7"
                Return "Contingencia SVC-RS"
            Case "9"
                Return "Contingencia off-line"
            Case Else
                Return codigo
        End Select
    End Function

    ''' <summary>
    ''' The PDF shares the XML's base name inside the folder chosen by ObterDiretorioPdfDoXml; it is
    ''' only a path and may not exist yet.
    ''' </summary>
    Private Function ObterCaminhoPdfCatalogo(ByVal caminhoXml As String, ByVal tipoDocumento As String) As String
        Dim diretorioPdf = ObterDiretorioPdfDoXml(caminhoXml, tipoDocumento)

        If String.IsNullOrWhiteSpace(diretorioPdf) Then
            Return String.Empty
        End If

        Return Path.Combine(diretorioPdf, Path.GetFileNameWithoutExtension(caminhoXml) & ".pdf")
    End Function

    ''' <summary>
    ''' A load failure falls back to classifying by file name alone.
    ''' </summary>
    Private Function DeterminarTipoDocumentoPorArquivo(ByVal caminhoXml As String) As String
        Try
            Dim documento = XDocument.Load(caminhoXml)
            Dim modelo = ValorPorLocalName(documento, "mod")
            Return DeterminarTipoDocumentoLegado(modelo, Path.GetFileNameWithoutExtension(caminhoXml))
        Catch
            Return DeterminarTipoDocumentoLegado(String.Empty, Path.GetFileNameWithoutExtension(caminhoXml))
        End Try
    End Function

    ''' <summary>
    ''' Finds the document-type folder that owns the XML and returns its PDF subfolder, so PDFs end
    ''' up beside the category folders.
    ''' </summary>
    Private Function ObterDiretorioPdfDoXml(ByVal caminhoXml As String, ByVal tipoDocumento As String) As String
        Dim diretorioXml = Path.GetDirectoryName(caminhoXml)

        If String.IsNullOrWhiteSpace(diretorioXml) Then
            Return String.Empty
        End If

        Dim pastaAtual = Path.GetFileName(diretorioXml)
        Dim categorias As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "Notas",
            "Resumos",
            "Eventos",
            "OutrosXml"
        }

        Dim diretorioDocumento = diretorioXml

        ' XML in a category folder: Download\NFe\Notas\x.xml gives Download\NFe\PDF.
        If categorias.Contains(pastaAtual) Then
            Dim parenteCategoria = Directory.GetParent(diretorioXml)
            If parenteCategoria IsNot Nothing Then
                diretorioDocumento = parenteCategoria.FullName
            End If
        ElseIf String.Equals(pastaAtual, "PDF", StringComparison.OrdinalIgnoreCase) Then
            Dim parentePdf = Directory.GetParent(diretorioXml)
            If parentePdf IsNot Nothing Then
                diretorioDocumento = parentePdf.FullName
            End If
        ElseIf Not String.Equals(pastaAtual, tipoDocumento, StringComparison.OrdinalIgnoreCase) Then
            Dim parenteAnterior = Directory.GetParent(diretorioXml)
            If parenteAnterior IsNot Nothing AndAlso String.Equals(parenteAnterior.Name, tipoDocumento, StringComparison.OrdinalIgnoreCase) Then
                diretorioDocumento = parenteAnterior.FullName
            End If
        End If

        Return Path.Combine(diretorioDocumento, "PDF")
    End Function

    ''' <summary>
    ''' Moves the PDFs that match padrao from the old folder to the new one. On a name clash the
    ''' destination copy is kept and the source copy is deleted. Per-file errors are ignored.
    ''' </summary>
    Private Sub MoverPdfsLegados(ByVal diretorioOrigem As String, ByVal diretorioDestino As String, ByVal padrao As String)
        If String.IsNullOrWhiteSpace(diretorioOrigem) OrElse String.IsNullOrWhiteSpace(diretorioDestino) Then
            Return
        End If

        ' Nothing to move when the source folder is missing or is the destination itself.
        If Not Directory.Exists(diretorioOrigem) OrElse String.Equals(diretorioOrigem, diretorioDestino, StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        Directory.CreateDirectory(diretorioDestino)

        ' padrao is the exact PDF name from the caller, so this search matches at most that one
        ' file.
        For Each pdfOrigem In Directory.GetFiles(diretorioOrigem, padrao, SearchOption.TopDirectoryOnly)
            Try
                Dim pdfDestino = Path.Combine(diretorioDestino, Path.GetFileName(pdfOrigem))
                If File.Exists(pdfDestino) Then
                    File.Delete(pdfOrigem)
                Else
                    File.Move(pdfOrigem, pdfDestino)
                End If
            Catch
            End Try
        Next

        ' The old PDF folder is removed only when it is left empty; a non-empty folder or a delete
        ' error leaves it in place.
        Try
            If Not Directory.EnumerateFileSystemEntries(diretorioOrigem).Any() Then
                Directory.Delete(diretorioOrigem, False)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Prints the HTML to PDF with a headless browser; success is judged only by the PDF file
    ''' existing afterwards.
    ''' </summary>
    Private Sub GerarPdfDoHtml(ByVal caminhoHtml As String, ByVal caminhoPdf As String)
        Dim navegador = LocalizarNavegadorHeadless()

        If String.IsNullOrWhiteSpace(navegador) Then
            Throw New ApplicationException("Nao foi encontrado Microsoft Edge ou Google Chrome para gerar o PDF automaticamente.")
        End If

        ' The HTML path is passed as a file URI, and the virtual time budget gives the page 3000
        ' ms to finish layout before printing; the PDF path is quoted to allow spaces.
        Dim argumentos = String.Format(CultureInfo.InvariantCulture, "--headless --disable-gpu --run-all-compositor-stages-before-draw --virtual-time-budget=3000 --print-to-pdf=""{0}"" --print-to-pdf-no-header ""{1}""", caminhoPdf, New Uri(caminhoHtml).AbsoluteUri)
        Dim inicio As New ProcessStartInfo() With {
            .FileName = navegador,
            .Arguments = argumentos,
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .WindowStyle = ProcessWindowStyle.Hidden
        }

        Using processo = Process.Start(inicio)
            ' Waits at most 30 seconds for the browser to exit, then stops it.
            If Not processo.WaitForExit(30000) Then processo.Kill()
        End Using

        ' A browser that was stopped on timeout or printed nothing ends up here as an exception.
        If Not File.Exists(caminhoPdf) Then
            Throw New ApplicationException("O navegador nao conseguiu gerar o PDF do DANFE.")
        End If
    End Sub

    ''' <summary>
    ''' Returns the first existing path, trying the appSettings key NavegadorPdf when it is set,
    ''' then 32-bit Edge, then 64-bit Edge, then Chrome. It returns Nothing when none is installed.
    ''' </summary>
    Private Function LocalizarNavegadorHeadless() As String
        Dim candidatos = {
            System.Configuration.ConfigurationManager.AppSettings("NavegadorPdf"),
            "C:\Program Files (x86)\Microsoft\Edge\Application\msedge.exe",
            "C:\Program Files\Microsoft\Edge\Application\msedge.exe",
            "C:\Program Files\Google\Chrome\Application\chrome.exe"
        }

        ' File.Exists returns False for Nothing, so an unset NavegadorPdf setting is skipped
        ' without an error.
        Return candidatos.FirstOrDefault(Function(path) File.Exists(path))
    End Function

    ''' <summary>
    ''' Wraps the rendered fragment in a full page. On screen the pages sit on the cream background
    ''' CorFundoTela. In print each page starts on a new A4 sheet and the footer is hidden.
    ''' </summary>
    Private Function AjustarHtmlDanfe(ByVal htmlOriginal As String) As String
        ' The printed page box is 18 cm wide, which fits A4's 210 mm minus two 4 mm margins (202
        ' mm); on screen it is 18.6 cm and centered.
        Dim estilo = String.Join(Environment.NewLine, {
            "<style type=""text/css"">",
            "html, body {",
            "  margin: 0;",
            "  padding: 0;",
            "  background: " & CorFundoTela & ";",
            "  overflow-x: hidden;",
            "}",
            "",
            ".viewer-shell {",
            "  width: 100%;",
            "  box-sizing: border-box;",
            "  padding: 18px 24px 28px;",
            "  background: " & CorFundoTela & ";",
            "}",
            "",
            ".viewer-page {",
            "  width: 100%;",
            "  background: transparent;",
            "}",
            "",
            ".page.nfeArea {",
            "  width: 18.6cm !important;",
            "  min-height: 27.7cm;",
            "  margin: 0 auto 18px !important;",
            "  background: #ffffff;",
            "  box-sizing: border-box;",
            "  display: block;",
            "  overflow: hidden;",
            "}",
            "",
            ".page.nfeArea:last-of-type {",
            "  margin-bottom: 0 !important;",
            "}",
            "",
            "footer {",
            "  display: none !important;",
            "}",
            "",
            "@media screen {",
            "  body {",
            "    overflow-y: auto;",
            "  }",
            "}",
            "",
            "@media print {",
            "  @page {",
            "    size: A4 portrait;",
            "    margin: 4mm;",
            "  }",
            "",
            "  html, body {",
            "    background: #ffffff !important;",
            "  }",
            "",
            "  .viewer-shell {",
            "    padding: 0;",
            "    background: #ffffff !important;",
            "  }",
            "",
            "  .viewer-page {",
            "    width: 100%;",
            "    background: transparent !important;",
            "  }",
            "",
            "  .page.nfeArea {",
            "    width: 18cm !important;",
            "    min-height: 27.7cm;",
            "    margin: 0 auto !important;",
            "    page-break-after: always !important;",
            "    break-after: page !important;",
            "    page-break-inside: avoid !important;",
            "    break-inside: avoid-page !important;",
            "    overflow: hidden !important;",
            "    background: #ffffff !important;",
            "    transform: none !important;",
            "    max-width: 18cm !important;",
            "  }",
            "",
            "  .page.nfeArea:last-of-type {",
            "    page-break-after: auto !important;",
            "    break-after: auto !important;",
            "  }",
            "",
            "  footer {",
            "    display: none !important;",
            "    page-break-after: auto !important;",
            "    break-after: auto !important;",
            "  }",
            "}",
            "</style>"
        })

        ' The wrapper divs carry the viewer-shell and viewer-page classes the style targets; the
        ' utf-8 meta matches the encoding used when the file is written.
        Return "<!DOCTYPE html><html><head><meta charset=""utf-8"" />" & estilo & "</head><body><div class=""viewer-shell""><div class=""viewer-page"">" & htmlOriginal & "</div></div></body></html>"
    End Function

    ''' <summary>
    ''' Renders the DANFE for one procNFe and writes it as UTF-8 without BOM to
    ''' diretorioSaida\nomeSaida, overwriting any file of that name.
    ''' </summary>
    Private Function GerarDanfeHtml(ByVal caminhoXml As String, ByVal diretorioSaida As String, ByVal nomeSaida As String) As String
        If Not File.Exists(caminhoXml) Then
            Throw New FileNotFoundException("O XML informado para geracao do DANFE nao foi encontrado.", caminhoXml)
        End If

        Dim danfe = MontarDanfeNfe(caminhoXml)
        Dim renderizador As New DanfeNfeHtml2(danfe)
        ' Blocks on the library's async render, so callers stay synchronous.
        Dim documento = renderizador.ObterDocHtmlAsync().GetAwaiter().GetResult()
        Dim htmlAjustado = AjustarHtmlDanfe(documento.Html)

        Directory.CreateDirectory(diretorioSaida)

        Dim caminhoSaida = Path.Combine(diretorioSaida, nomeSaida)
        File.WriteAllText(caminhoSaida, htmlAjustado, New UTF8Encoding(False))

        Return caminhoSaida
    End Function

    ''' <summary>
    ''' Deletes HTML files last written more than 12 hours ago, e.g. at 14:00 anything from before
    ''' 02:00; files that cannot be deleted are skipped.
    ''' </summary>
    Private Sub LimparHtmlTemporarioAntigo(ByVal diretorioTemporario As String)
        Dim limite = DateTime.Now.AddHours(-12)

        For Each caminho In Directory.GetFiles(diretorioTemporario, "*.html", SearchOption.TopDirectoryOnly)
            Try
                If File.GetLastWriteTime(caminho) < limite Then
                    File.Delete(caminho)
                End If
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Errors such as a locked or read-only file are ignored, so cleanup never interrupts the
    ''' caller.
    ''' </summary>
    Private Sub ExcluirArquivoSeExistir(ByVal caminho As String)
        Try
            If File.Exists(caminho) Then
                File.Delete(caminho)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Removes every .html file at any depth under the download folder, one file at a time.
    ''' </summary>
    Private Sub LimparHtmlsLegados(ByVal diretorioDownload As String)
        For Each caminhoHtml In Directory.GetFiles(diretorioDownload, "*.html", SearchOption.AllDirectories)
            ExcluirArquivoSeExistir(caminhoHtml)
        Next
    End Sub
End Class
