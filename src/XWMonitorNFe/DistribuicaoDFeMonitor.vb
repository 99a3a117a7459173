' Queries the national DF-e distribution web service for documents addressed to the configured
' CNPJ, saves each returned document as an XML file, and decides when the next query may run.
' ConsultarNovosDocumentos drives one cycle: it loads the state, stops early if the allowed time
' has not come or no certificate is found, and otherwise builds a SOAP 1.2 envelope from the last
' NSU, posts it with the client certificate and parses the reply. ProcessarResposta advances
' ultNSU and maxNSU, decompresses every docZip into a folder per document type, and picks the next
' allowed time from cStat. The state is saved only after a parsed reply, and each result the
' method returns is appended as one line to monitor.log.
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml.Linq

''' <summary>
''' Executa a consulta DistDFe e armazena o XML retornado normalizado por tipo de documento.
''' </summary>
Public Class DistribuicaoDFeMonitor
    ''' <summary>
    ''' SOAP 1.2 carries the action as a parameter of the Content-Type header, which is where
    ''' ExecutarConsulta puts this value.
    ''' </summary>
    Private Const SoapAction As String = "http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe/nfeDistDFeInteresse"
    Private Const NamespaceSoap12 As String = "http://www.w3.org/2003/05/soap-envelope"
    Private Const NamespaceNfeWs As String = "http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe"
    Private Const NamespaceNfeDados As String = "http://www.portalfiscal.inf.br/nfe"
    Private Const ProducaoUrl As String = "https://www1.nfe.fazenda.gov.br/NFeDistribuicaoDFe/NFeDistribuicaoDFe.asmx"
    Private Const HomologacaoUrl As String = "https://hom1.nfe.fazenda.gov.br/NFeDistribuicaoDFe/NFeDistribuicaoDFe.asmx"

    Private ReadOnly _config As MonitorConfig
    Private ReadOnly _stateStore As MonitorStateStore

    ''' <summary>
    ''' Inicializa o monitor automatico com configuracao e persistencia de estado.
    ''' </summary>
    Public Sub New(config As MonitorConfig)
        _config = config
        _stateStore = New MonitorStateStore(config)
    End Sub

    ''' <summary>
    ''' Executa uma nova consulta DistDFe respeitando intervalos e controles anti-consumo-indevido.
    ''' </summary>
    Public Function ConsultarNovosDocumentos() As ConsultaMonitorResultado
        ' Reloaded on every call, so the wait window saved by the previous run governs this one.
        Dim estado = _stateStore.Load()
        Dim agora = DateTimeOffset.Now

        ' Example: a run at 10:00 that got cStat 137 with a one-hour IntervaloSemNovidade allows
        ' 11:00; a call at 10:30 returns here with Sucesso True and EmEspera True, makes no
        ' network call and saves nothing.
        If estado.ProximaConsultaPermitidaEm > agora Then
            Dim emEspera As New ConsultaMonitorResultado With {
                .Sucesso = True,
                .EmEspera = True,
                .Mensagem = String.Format(CultureInfo.InvariantCulture, "Aguarde ate {0:dd/MM/yyyy HH:mm:ss} antes de consultar novamente para evitar consumo indevido.", estado.ProximaConsultaPermitidaEm.LocalDateTime),
                .EstadoAtualizado = estado
            }

            RegistrarLog(emEspera)
            Return emEspera
        End If

        ' With no certificate the state is neither changed nor saved, so no wait window is set and
        ' the next call tries again at once.
        Dim certificado = New ObterCertificado().FunctObterCertificado(_config.CertificadoBusca, _config.CertificadoThumbprint)
        If certificado Is Nothing Then
            Dim semCertificado As New ConsultaMonitorResultado With {
                .Sucesso = False,
                .EmEspera = False,
                .Mensagem = "Nenhum certificado valido foi encontrado para o CNPJ configurado.",
                .EstadoAtualizado = estado
            }

            RegistrarLog(semCertificado)
            Return semCertificado
        End If

        ' ultNSU comes from the saved state, so each query resumes after the last NSU the service
        ' reported.
        Dim soapXml = MontarSoap(estado.UltimoNsu)
        Dim responseXml = ExecutarConsulta(soapXml, certificado)
        Dim resultado = ProcessarResposta(responseXml, estado)

        ' Reached only after a parsed reply; an exception from ExecutarConsulta or XDocument.Parse
        ' leaves the method before Save and RegistrarLog, keeping the state and the log as they
        ' were.
        _stateStore.Save(resultado.EstadoAtualizado)
        RegistrarLog(resultado)

        Return resultado
    End Function

    Private Function MontarSoap(ultNsu As String) As String
        Dim tpAmb = If(_config.Homologacao, "2", "1")
        ' Two-digit state code, so 5 becomes "05".
        Dim cUfAutor = _config.UfAutor.ToString("00", CultureInfo.InvariantCulture)

        ' CNPJ and ultNSU are inserted without XML escaping, so they must contain no markup
        ' characters.
        Return $"<?xml version=""1.0"" encoding=""utf-8""?><soap12:Envelope xmlns:soap12=""{NamespaceSoap12}"" xmlns:nfed=""{NamespaceNfeWs}""><soap12:Body><nfed:nfeDistDFeInteresse><nfed:nfeDadosMsg><distDFeInt xmlns=""{NamespaceNfeDados}"" versao=""1.01""><tpAmb>{tpAmb}</tpAmb><cUFAutor>{cUfAutor}</cUFAutor><CNPJ>{_config.Cnpj}</CNPJ><distNSU><ultNSU>{ultNsu}</ultNSU></distNSU></distDFeInt></nfed:nfeDadosMsg></nfed:nfeDistDFeInteresse></soap12:Body></soap12:Envelope>"
    End Function

    Private Function ExecutarConsulta(soapXml As String, certificado As X509Certificate2) As String
        ' ServicePointManager is process-wide, so this limits every later request from the process
        ' to TLS 1.2.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        ' The appSettings key NFeDistribuicaoDFeUrl, when set, replaces the official address.
        Dim url = System.Configuration.ConfigurationManager.AppSettings("NFeDistribuicaoDFeUrl")
        If String.IsNullOrWhiteSpace(url) Then url = If(_config.Homologacao, HomologacaoUrl, ProducaoUrl)
        Dim request = CType(WebRequest.Create(url), HttpWebRequest)
        ' Without a configured server the request keeps the default proxy of HttpWebRequest.
        If Not String.IsNullOrWhiteSpace(_config.ProxyServidor) Then request.Proxy = CriarProxy()
        request.Method = "POST"
        request.ContentType = $"application/soap+xml; charset=utf-8; action=""{SoapAction}"""
        ' The certificate authenticates the client during the TLS handshake.
        request.ClientCertificates.Add(certificado)
        ' CInt throws OverflowException if Timeout exceeds Integer.MaxValue milliseconds.
        request.Timeout = CInt(_config.Timeout.TotalMilliseconds)
        request.ReadWriteTimeout = CInt(_config.Timeout.TotalMilliseconds)

        Dim payload = Encoding.UTF8.GetBytes(soapXml)
        ' Length in bytes, not characters, since UTF-8 can use several bytes per character.
        request.ContentLength = payload.Length

        Using stream = request.GetRequestStream()
            stream.Write(payload, 0, payload.Length)
        End Using

        Try
            Using response = request.GetResponse()
                Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                    Return reader.ReadToEnd()
                End Using
            End Using
        Catch ex As WebException
            ' Failures without a response, such as name resolution, connection or timeout errors,
            ' are rethrown unchanged.
            If ex.Response Is Nothing Then
                Throw
            End If

            ' An HTTP error status still carries a body, which is read and wrapped with the
            ' original exception as inner.
            Using response = ex.Response
                Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                    Dim conteudo = reader.ReadToEnd()
                    Throw New ApplicationException("Falha na consulta ao servico da NF-e/NFC-e: " & conteudo, ex)
                End Using
            End Using
        End Try
    End Function

    ''' <summary>
    ''' A port that is not a number leaves the one the server text names, or the default.
    ''' </summary>
    Private Function CriarProxy() As WebProxy
        Dim porta As Integer
        Dim proxy = If(Integer.TryParse(_config.ProxyPorta, porta), New WebProxy(_config.ProxyServidor, porta), New WebProxy(_config.ProxyServidor))
        ' Credentials are attached only when a user name is set; ProxySenha is passed as it
        ' stands.
        If Not String.IsNullOrWhiteSpace(_config.ProxyUsuario) Then
            proxy.Credentials = New NetworkCredential(_config.ProxyUsuario, _config.ProxySenha)
        End If

        Return proxy
    End Function

    Private Function ProcessarResposta(responseXml As String, previousState As MonitorState) As ConsultaMonitorResultado
        Dim doc = XDocument.Parse(responseXml)
        ' Matching by local name finds the block whatever namespace or prefix the envelope uses.
        Dim retDistDFeInt = doc.Descendants().FirstOrDefault(Function(node) node.Name.LocalName = "retDistDFeInt")

        ' Returns the previous state with CodigoStatus 0, so the later Save rewrites the same
        ' values and sets no new wait window.
        If retDistDFeInt Is Nothing Then
            Return New ConsultaMonitorResultado With {
                .Sucesso = False,
                .Mensagem = "A resposta do servico nao trouxe o bloco retDistDFeInt esperado.",
                .EstadoAtualizado = previousState
            }
        End If

        ' A missing or non-numeric cStat becomes 0, which takes the error interval below.
        Dim cStat = ObterInteiro(retDistDFeInt, "cStat")
        Dim motivo = ObterTexto(retDistDFeInt, "xMotivo")
        ' An absent ultNSU keeps the previous value; both are padded to 15 digits, so "123"
        ' becomes "000000000000123".
        Dim ultNsu = NormalizarNsu(ObterTexto(retDistDFeInt, "ultNSU", previousState.UltimoNsu))
        Dim maxNsu = NormalizarNsu(ObterTexto(retDistDFeInt, "maxNSU", previousState.MaxNsu))
        Dim estadoAtualizado = previousState.Clone()
        estadoAtualizado.UltimoNsu = ultNsu
        estadoAtualizado.MaxNsu = maxNsu
        ' Set for every parsed reply, error codes included.
        estadoAtualizado.UltimaConsultaEm = DateTimeOffset.Now

        Dim documentos As New List(Of DocumentoDistribuido)

        ' Documents are saved before cStat is checked; an invalid docZip throws out of this loop,
        ' losing the whole reply and its state update.
        For Each node In retDistDFeInt.Descendants().Where(Function(item) item.Name.LocalName = "docZip")
            Dim salvo = SalvarDocumento(node)
            If salvo IsNot Nothing Then
                documentos.Add(salvo)
            End If
        Next

        ' At 10:00, 137 waits IntervaloSemNovidade, 138 with at least one saved document waits
        ' IntervaloComNovidade, and 656 waits one fixed hour; 138 with no saved document and any
        ' other code, including 0, waits IntervaloErro.
        If cStat = 137 Then
            estadoAtualizado.ProximaConsultaPermitidaEm = DateTimeOffset.Now.Add(_config.IntervaloSemNovidade)
        ElseIf cStat = 138 AndAlso documentos.Count > 0 Then
            estadoAtualizado.ProximaConsultaPermitidaEm = DateTimeOffset.Now.Add(_config.IntervaloComNovidade)
        ElseIf cStat = 656 Then
            estadoAtualizado.ProximaConsultaPermitidaEm = DateTimeOffset.Now.AddHours(1)
        Else
            estadoAtualizado.ProximaConsultaPermitidaEm = DateTimeOffset.Now.Add(_config.IntervaloErro)
        End If

        ' Only 137 and 138 count as success; ultNSU 100 and maxNSU 350 give a pending estimate of
        ' 250.
        Return New ConsultaMonitorResultado With {
            .Sucesso = cStat = 137 OrElse cStat = 138,
            .EmEspera = False,
            .CodigoStatus = cStat,
            .Motivo = motivo,
            .QuantidadePendenteEstimada = CalcularQuantidadePendenteEstimada(ultNsu, maxNsu),
            .OpcoesContinuidade = MontarOpcoesContinuidade(cStat, ultNsu, maxNsu, estadoAtualizado),
            .Mensagem = MontarMensagem(cStat, motivo, documentos, estadoAtualizado),
            .Documentos = documentos,
            .EstadoAtualizado = estadoAtualizado,
            .XmlResposta = responseXml
        }
    End Function

    Private Sub RegistrarLog(resultado As ConsultaMonitorResultado)
        Dim logPath = Path.Combine(_config.DiretorioBase, "monitor.log")
        Directory.CreateDirectory(_config.DiretorioBase)
        ' A result without state is logged with the values of a new MonitorState.
        Dim estado = If(resultado.EstadoAtualizado, New MonitorState())
        ' Every result built in this class sets Mensagem, which Replace needs; replacing line
        ' breaks keeps each result on one log line.
        Dim linha = String.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd HH:mm:ss} | CNPJ={1} | Sucesso={2} | EmEspera={3} | cStat={4} | ultNSU={5} | maxNSU={6} | Proxima={7} | Msg={8}", DateTime.Now, _config.Cnpj, resultado.Sucesso, resultado.EmEspera, resultado.CodigoStatus, estado.UltimoNsu, estado.MaxNsu, estado.ProximaConsultaPermitidaEm.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), resultado.Mensagem.Replace(Environment.NewLine, " "))

        ' Appends without a byte-order mark, so repeated runs do not insert BOMs mid-file.
        File.AppendAllText(logPath, linha & Environment.NewLine, New UTF8Encoding(False))
    End Sub

    Private Function SalvarDocumento(docZip As XElement) As DocumentoDistribuido
        Dim nsuAttribute = docZip.Attribute("NSU")
        Dim schemaAttribute = docZip.Attribute("schema")
        ' A missing NSU attribute normalizes to fifteen zeros.
        Dim nsu = NormalizarNsu(If(nsuAttribute Is Nothing, String.Empty, nsuAttribute.Value))
        Dim schema = If(schemaAttribute Is Nothing, "docZip", schemaAttribute.Value)
        Dim base64 = docZip.Value

        ' Empty content yields Nothing, which the caller skips.
        If String.IsNullOrWhiteSpace(base64) Then
            Return Nothing
        End If

        Dim xml = DescompactarDocZip(base64)
        ' Empty when the XML has no key or does not parse, in which case the file is named by NSU.
        Dim chave = ExtrairChave(xml)
        ' Named by access key, else by NSU; NSU "12345" with no schema gives
        ' "000000000012345_docZip.xml". An event also takes its NSU, since one invoice can have
        ' several events of the same schema. The same name overwrites the earlier file.
        Dim nomeBase = If(Not String.IsNullOrWhiteSpace(chave), chave, nsu)
        If nomeBase = chave AndAlso schema.IndexOf("evento", StringComparison.OrdinalIgnoreCase) >= 0 Then nomeBase &= "_" & nsu
        Dim fileName = $"{nomeBase}_{schema}.xml"
        Dim tipoDocumento = DeterminarTipoDocumento(schema, xml)
        Dim tipoPath = ObterDiretorioTipo(tipoDocumento)
        Dim filePath = Path.Combine(tipoPath, fileName)

        Directory.CreateDirectory(tipoPath)
        ' The PDF subfolder is only created here; nothing in this class writes to it.
        Directory.CreateDirectory(Path.Combine(tipoPath, "PDF"))
        ' WriteAllText replaces an existing file with the same name.
        File.WriteAllText(filePath, xml, New UTF8Encoding(False))

        Return New DocumentoDistribuido With {
            .Arquivo = filePath,
            .Nsu = nsu,
            .Schema = schema,
            .ChaveAcesso = chave,
            .TipoDocumento = tipoDocumento
        }
    End Function

    Private Function ObterDiretorioTipo(tipoDocumento As String) As String
        Return Path.Combine(_config.DiretorioDownload, tipoDocumento)
    End Function

    Private Shared Function DeterminarTipoDocumento(schema As String, xml As String) As String
        ' Checked in order, so a schema containing both "cte" and "nfe" is filed as CTe; a schema
        ' with none of the three goes to "Outros".
        Dim schemaLower = If(schema, String.Empty).ToLowerInvariant()

        If schemaLower.Contains("cte") Then
            Return "CTe"
        End If

        If schemaLower.Contains("mdfe") Then
            Return "MDFe"
        End If

        If schemaLower.Contains("nfe") Then
            ' Model 65 means NFCe; a missing or unreadable mod falls back to NFe.
            Return If(ExtrairModelo(xml) = "65", "NFCe", "NFe")
        End If

        Return "Outros"
    End Function

    Private Shared Function DescompactarDocZip(base64 As String) As String
        ' Base64 text decodes to gzip bytes, which decompress to UTF-8 XML; bad base64 throws
        ' FormatException and bad gzip throws InvalidDataException, both reaching the caller.
        Dim bytes = Convert.FromBase64String(base64)

        Using ms As New MemoryStream(bytes)
            Using gzip As New GZipStream(ms, CompressionMode.Decompress)
                Using output As New MemoryStream()
                    gzip.CopyTo(output)
                    Return Encoding.UTF8.GetString(output.ToArray())
                End Using
            End Using
        End Using
    End Function

    Private Shared Function ExtrairChave(xml As String) As String
        Try
            Dim doc = XDocument.Parse(xml)
            Dim infNFe = doc.Descendants().FirstOrDefault(Function(node) node.Name.LocalName = "infNFe")

            If infNFe IsNot Nothing AndAlso infNFe.Attribute("Id") IsNot Nothing Then
                ' Replace removes every "NFe" in the Id, so "NFe123" becomes "123".
                Return infNFe.Attribute("Id").Value.Replace("NFe", String.Empty)
            End If

            ' Without an infNFe Id, the first chNFe element anywhere in the document supplies the
            ' key.
            Dim chNFe = doc.Descendants().FirstOrDefault(Function(node) node.Name.LocalName = "chNFe")
            If chNFe IsNot Nothing Then
                Return chNFe.Value
            End If
        Catch
        End Try

        Return String.Empty
    End Function

    Private Shared Function ExtrairModelo(xml As String) As String
        Try
            Dim doc = XDocument.Parse(xml)
            ' Takes the first element named mod at any depth.
            Dim modelo = doc.Descendants().FirstOrDefault(Function(node) node.Name.LocalName = "mod")
            If modelo IsNot Nothing Then
                Return modelo.Value
            End If
        Catch
        End Try

        Return String.Empty
    End Function

    Private Shared Function ObterTexto(element As XElement, localName As String, Optional fallback As String = "") As String
        ' Searches all depths and returns the first match; an element that is present but empty
        ' yields an empty string, not the fallback.
        Dim node = element.Descendants().FirstOrDefault(Function(item) item.Name.LocalName = localName)
        Return If(node Is Nothing, fallback, node.Value)
    End Function

    Private Shared Function ObterInteiro(element As XElement, localName As String) As Integer
        Dim valor As Integer
        If Integer.TryParse(ObterTexto(element, localName), valor) Then
            Return valor
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Whitespace gives fifteen zeros, "42" gives "000000000000042"; non-numeric text is
    ''' left-padded with zeros, and text longer than 15 characters stays as it is.
    ''' </summary>
    Private Shared Function NormalizarNsu(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Return "000000000000000"
        End If

        Dim numero As Long
        If Long.TryParse(value, numero) Then
            Return numero.ToString("000000000000000", CultureInfo.InvariantCulture)
        End If

        Return value.PadLeft(15, "0"c)
    End Function

    Private Shared Function MontarMensagem(cStat As Integer, motivo As String, documentos As List(Of DocumentoDistribuido), estado As MonitorState) As String
        ' Uses the state's NSUs, which ProcessarResposta has already set from the reply.
        Dim quantidadePendente = CalcularQuantidadePendenteEstimada(estado.UltimoNsu, estado.MaxNsu)

        If cStat = 138 Then
            ' The count is of documents actually saved, not of docZip elements received.
            Dim linhas As New List(Of String) From {
                String.Format(CultureInfo.InvariantCulture, "{0} documento(s) novo(s) recebido(s).", documentos.Count),
                String.Format(CultureInfo.InvariantCulture, "ultNSU={0} maxNSU={1}", estado.UltimoNsu, estado.MaxNsu),
                String.Format(CultureInfo.InvariantCulture, "Estimativa de NSUs pendentes: {0}. Proxima consulta recomendada apos {1:dd/MM/yyyy HH:mm:ss}.", quantidadePendente, estado.ProximaConsultaPermitidaEm.LocalDateTime)
            }

            Return String.Join(Environment.NewLine, linhas)
        End If

        If cStat = 137 Then
            Return String.Format(CultureInfo.InvariantCulture, "Sem novos documentos. Motivo: {0}. Proxima consulta recomendada apos {1:dd/MM/yyyy HH:mm:ss}.", motivo, estado.ProximaConsultaPermitidaEm.LocalDateTime)
        End If

        If cStat = 656 Then
            Return String.Format(CultureInfo.InvariantCulture, "Consumo indevido detectado pelo Ambiente Nacional. Aguarde ate {0:dd/MM/yyyy HH:mm:ss} antes de consultar novamente. Estimativa de NSUs pendentes: {1}.", estado.ProximaConsultaPermitidaEm.LocalDateTime, quantidadePendente)
        End If

        ' Covers every other code, including 0 from a missing cStat.
        Return String.Format(CultureInfo.InvariantCulture, "Consulta retornou cStat={0}. Motivo: {1}. Nova tentativa recomendada apos {2:dd/MM/yyyy HH:mm:ss}.", cStat, motivo, estado.ProximaConsultaPermitidaEm.LocalDateTime)
    End Function

    ''' <summary>
    ''' Example: "000000000000100" and "000000000000350" give 250; non-numeric text or maxNSU not
    ''' above ultNSU gives 0.
    ''' </summary>
    Friend Shared Function CalcularQuantidadePendenteEstimada(ultNsu As String, maxNsu As String) As Integer
        Dim nsuAtual As Long
        Dim nsuMaximo As Long

        If Long.TryParse(ultNsu, nsuAtual) AndAlso Long.TryParse(maxNsu, nsuMaximo) AndAlso nsuMaximo > nsuAtual Then
            ' Math.Min caps the difference before CInt so gaps beyond Integer.MaxValue cannot
            ' overflow.
            Return CInt(Math.Min(Integer.MaxValue, nsuMaximo - nsuAtual))
        End If

        Return 0
    End Function

    Private Shared Function MontarOpcoesContinuidade(cStat As Integer, ultNsu As String, maxNsu As String, estado As MonitorState) As String
        Dim quantidadePendente = CalcularQuantidadePendenteEstimada(ultNsu, maxNsu)

        ' Checked first, so 656 gets the waiting advice even when NSUs are pending.
        If cStat = 656 Then
            Return "Opcoes: aguardar a janela indicada; manter o monitor automatico ativo; evitar consultas manuais antes do horario liberado."
        End If

        If quantidadePendente > 0 Then
            Return "Opcoes: continuar automaticamente pela proxima janela permitida; executar nova consulta manual somente apos o horario liberado; revisar outra aplicacao usando o mesmo CNPJ caso ocorram bloqueios."
        End If

        Return "Opcoes: aguardar nova disponibilizacao de documentos; manter o monitor automatico ativo; evitar consultas repetidas antes da proxima janela."
    End Function
End Class
