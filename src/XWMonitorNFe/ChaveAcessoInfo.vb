''' <summary>
''' Carries eleven string properties with no parsing or validation, so any field may be Nothing or
''' hold any text until a caller assigns it.
''' </summary>
Public Class ChaveAcessoInfo
    Public Property UfCodigo As String
    Public Property AnoMesEmissao As String
    Public Property CompetenciaTexto As String
    Public Property CnpjEmitente As String
    Public Property Modelo As String
    Public Property Serie As String
    Public Property NumeroDocumento As String
    Public Property TipoEmissaoCodigo As String
    Public Property TipoEmissaoTexto As String
    Public Property CodigoNumerico As String
    Public Property DigitoVerificador As String
End Class
