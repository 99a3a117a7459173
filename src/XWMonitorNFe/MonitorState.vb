''' <summary>
''' Tracks query progress as fifteen-zero-padded NSU strings plus the last query time and the
''' earliest next allowed query; Clone copies all four values into a new instance.
''' </summary>
Public Class MonitorState
    Public Property UltimoNsu As String = "000000000000000"
    Public Property MaxNsu As String = "000000000000000"
    Public Property UltimaConsultaEm As DateTimeOffset = DateTimeOffset.MinValue
    Public Property ProximaConsultaPermitidaEm As DateTimeOffset = DateTimeOffset.MinValue

    Public Function Clone() As MonitorState
        Return New MonitorState With {
            .UltimoNsu = Me.UltimoNsu,
            .MaxNsu = Me.MaxNsu,
            .UltimaConsultaEm = Me.UltimaConsultaEm,
            .ProximaConsultaPermitidaEm = Me.ProximaConsultaPermitidaEm
        }
    End Function
End Class
