''' <summary>
''' ToString returns Descricao, so anything that turns this item into text shows the description,
''' and shows Nothing while Descricao is unset.
''' </summary>
Public Class XmlDanfeItem
    Public Property CaminhoArquivo As String
    Public Property NomeArquivo As String
    Public Property Descricao As String

    Public Overrides Function ToString() As String
        Return Me.Descricao
    End Function
End Class
