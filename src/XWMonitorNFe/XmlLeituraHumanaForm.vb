' Shows a read-only, human-readable view of one catalogued XML document: a text summary of its
' fields with an interpretation of its category, plus the file itself re-indented. The constructor
' builds both texts once from the supplied document, so later changes to that object are not
' reflected on screen. The buttons either open the original file through the system's handler or
' close the form. Missing fields appear as a fixed placeholder, and an unreadable or malformed
' file puts an error message in the XML box instead of failing the form.
Imports System.Text
Imports System.IO
Imports System.Xml

Public Class XmlLeituraHumanaForm

    Private ReadOnly _documento As DocumentoXmlCatalogo

    Public Sub New(documento As DocumentoXmlCatalogo)
        InitializeComponent()
        AppBranding.AplicarIcone(Me)
        ' The document must be assigned before the two builders below, because both of them read
        ' it.
        _documento = documento
        txtResumo.Text = MontarResumoHumano()
        txtXml.Text = FormatarXml()

        AddHandler btnAbrirOriginal.Click, AddressOf BtnAbrirOriginal_Click
        AddHandler btnFechar.Click, AddressOf BtnFechar_Click
    End Sub

    Private Sub BtnAbrirOriginal_Click(sender As Object, e As EventArgs)
        AberturaPeloSistema.Abrir(_documento.CaminhoArquivo)
    End Sub

    Private Sub BtnFechar_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Function MontarResumoHumano() As String
        Dim linhas As New StringBuilder()

        linhas.AppendLine("Resumo do documento selecionado")
        linhas.AppendLine()
        linhas.AppendLine("Tipo do documento: " & ValorOuNaoInformado(_documento.TipoDocumento))
        linhas.AppendLine("Categoria do XML: " & ValorOuNaoInformado(_documento.CategoriaExibicao))
        linhas.AppendLine("Arquivo: " & ValorOuNaoInformado(_documento.NomeArquivo))
        linhas.AppendLine("Chave de acesso: " & ValorOuNaoInformado(_documento.ChaveAcesso))
        linhas.AppendLine("Numero: " & ValorOuNaoInformado(_documento.Numero))
        linhas.AppendLine("Serie: " & ValorOuNaoInformado(_documento.Serie))
        linhas.AppendLine("Modelo: " & ValorOuNaoInformado(_documento.Modelo))
        linhas.AppendLine("Emitente: " & ValorOuNaoInformado(_documento.Emitente))
        linhas.AppendLine("Documento do emitente: " & ValorOuNaoInformado(_documento.DocumentoEmitente))
        linhas.AppendLine("Data do documento: " & ValorOuNaoInformado(_documento.DataDocumentoTexto))
        linhas.AppendLine("Valor da NF: " & ValorOuNaoInformado(_documento.ValorDocumentoTexto))
        linhas.AppendLine("Competencia extraida da chave: " & ValorOuNaoInformado(_documento.CompetenciaChave))
        linhas.AppendLine("UF da chave: " & ValorOuNaoInformado(_documento.UfCodigo))
        linhas.AppendLine("Tipo de emissao: " & ValorOuNaoInformado(_documento.TipoEmissao))
        linhas.AppendLine("Codigo numerico da chave: " & ValorOuNaoInformado(_documento.CodigoNumerico))
        linhas.AppendLine("Digito verificador: " & ValorOuNaoInformado(_documento.DigitoVerificador))
        linhas.AppendLine("Situacao: " & ValorOuNaoInformado(_documento.Situacao))
        ' Boolean flags are rendered as Sim/Nao rather than passed through the placeholder helper.
        linhas.AppendLine("Suporta DANFE: " & If(_documento.SuportaDanfe, "Sim", "Nao"))
        linhas.AppendLine("PDF gerado: " & If(_documento.PossuiPdf, "Sim", "Nao"))
        linhas.AppendLine()
        linhas.AppendLine("Interpretacao")
        linhas.AppendLine(DescreverInterpretacao())
        linhas.AppendLine()
        linhas.AppendLine("Caminho completo")
        ' The path is appended as is, without the placeholder, so an empty path produces a blank
        ' line.
        linhas.AppendLine(_documento.CaminhoArquivo)

        Return linhas.ToString()
    End Function

    Private Function DescreverInterpretacao() As String
        ' The category text is matched exactly and case-sensitively; any other value, including an
        ' empty one, gets the generic description.
        Select Case _documento.CategoriaExibicao
            Case "Nota"
                Return "Este XML representa o documento fiscal principal. Quando o tipo for NF-e ou NFC-e, ele pode ser usado para gerar DANFE e PDF."
            Case "Resumo"
                Return "Este XML e um resumo retornado pela distribuicao DF-e. Ele ajuda na consulta e identificacao, mas normalmente nao contem todos os dados da nota para impressao oficial."
            Case "Evento"
                Return "Este XML representa um evento vinculado ao documento principal, como ciencia, cancelamento ou outra ocorrencia fiscal."
            Case Else
                Return "Este XML foi baixado e classificado como outro tipo de arquivo. Ele fica disponivel para auditoria e abertura manual."
        End Select
    End Function

    Private Function FormatarXml() As String
        Try
            ' Loading parses the whole file, and a missing file or invalid XML throws an exception
            ' that the Catch below turns into a message.
            Dim documentoXml = XDocument.Load(_documento.CaminhoArquivo)
            ' Uses a two-space indent and platform newlines, and Replace also normalizes line
            ' breaks inside text content. The declaration takes its encoding from the
            ' StringWriter, so it reads utf-16 whatever the file itself declares.
            Dim configuracoes As New XmlWriterSettings() With {
                .Indent = True,
                .IndentChars = "  ",
                .NewLineChars = Environment.NewLine,
                .NewLineHandling = NewLineHandling.Replace,
                .OmitXmlDeclaration = False
            }

            Using writerTexto As New StringWriter()
                Using writerXml As XmlWriter = XmlWriter.Create(writerTexto, configuracoes)
                    documentoXml.Save(writerXml)
                End Using

                ' The text is read only after the XmlWriter is disposed, because disposing flushes
                ' its buffered output into the StringWriter.
                Return writerTexto.ToString()
            End Using
        Catch ex As Exception
            Return "Nao foi possivel formatar o XML." & Environment.NewLine & Environment.NewLine & ex.Message
        End Try
    End Function

    Private Function ValorOuNaoInformado(valor As String) As String
        ' Whitespace-only values count as missing, not just Nothing or empty strings.
        If String.IsNullOrWhiteSpace(valor) Then
            Return "Nao informado"
        End If

        Return valor
    End Function
End Class
