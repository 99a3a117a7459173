''' <summary>
''' Holds a mutable summary with no logic of its own. DataEmissao, ValorTotal and DataInclusao each
''' sit beside a separate Texto string, and nothing here keeps the pair in step, so a change to one
''' must be matched in the other. Unset dates keep Date's default of 1 January 0001, and an unset
''' total stays 0.
''' </summary>
Public Class DocumentoFiscalResumo
    Public Property CaminhoArquivo As String
    Public Property CaminhoPdf As String

    Public Property NomeArquivo As String
    Public Property ChaveAcesso As String
    Public Property Serie As String
    Public Property Numero As String
    Public Property Modelo As String
    Public Property TipoDocumento As String
    Public Property CnpjEmitente As String
    Public Property RazaoSocialEmitente As String
    Public Property InscricaoEstadualEmitente As String
    Public Property DataEmissao As Date
    Public Property DataEmissaoTexto As String
    Public Property TipoOperacao As String
    Public Property ValorTotal As Decimal
    Public Property ValorTotalTexto As String
    Public Property SituacaoNFe As String
    Public Property DataInclusao As Date
    Public Property DataInclusaoTexto As String
End Class
