''' <summary>
''' Resultado de uma consulta automatica da dfeDistribuicaoDFe.
''' </summary>
Public Class ConsultaMonitorResultado
    Public Property Sucesso As Boolean
    Public Property EmEspera As Boolean
    Public Property CodigoStatus As Integer
    Public Property Motivo As String
    Public Property Mensagem As String
    Public Property QuantidadePendenteEstimada As Integer
    Public Property OpcoesContinuidade As String
    Public Property Documentos As New List(Of DocumentoDistribuido)
    ''' <summary>
    ''' Persisted by the caller only after a service response; on a wait or a missing certificate it
    ''' is the loaded state, unchanged.
    ''' </summary>
    Public Property EstadoAtualizado As New MonitorState
    Public Property XmlResposta As String
End Class
