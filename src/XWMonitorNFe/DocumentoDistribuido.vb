''' <summary>
''' Documento recebido pela distribuicao DFe e gravado em disco.
''' </summary>
Public Class DocumentoDistribuido
    Public Property Nsu As String
    Public Property Schema As String
    ''' <summary>
    ''' Empty when the XML has neither an infNFe Id nor a chNFe.
    ''' </summary>
    Public Property ChaveAcesso As String
    Public Property Arquivo As String
    Public Property TipoDocumento As String
End Class
