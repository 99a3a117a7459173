''' <summary>
''' Holds one catalog entry as plain mutable properties. DataDocumento and ValorDocumento are
''' nullable, so a missing date or value reads as Nothing rather than a default, while DataInclusao
''' is not nullable and starts at 1 January 0001. SuportaDanfe and PossuiPdf start False and are not
''' worked out from CaminhoPdf. The Texto strings are also not derived from their typed values, so
''' callers must set both.
''' </summary>
Public Class DocumentoXmlCatalogo
    Public Property CaminhoArquivo As String
    Public Property CaminhoPdf As String

    Public Property NomeArquivo As String
    Public Property SchemaArquivo As String
    Public Property TipoDocumento As String
    Public Property CategoriaXml As String
    Public Property CategoriaExibicao As String
    Public Property Modelo As String
    Public Property ChaveAcesso As String
    Public Property Serie As String
    Public Property Numero As String
    Public Property Emitente As String
    Public Property DocumentoEmitente As String
    Public Property Situacao As String
    Public Property DataDocumento As Date?
    Public Property DataDocumentoTexto As String
    Public Property ValorDocumento As Decimal?
    Public Property ValorDocumentoTexto As String
    Public Property DataInclusao As Date
    Public Property DataInclusaoTexto As String
    Public Property SuportaDanfe As Boolean
    Public Property PossuiPdf As Boolean
    Public Property UfCodigo As String
    Public Property CompetenciaChave As String
    Public Property TipoEmissao As String
    Public Property CodigoNumerico As String
    Public Property DigitoVerificador As String
End Class
