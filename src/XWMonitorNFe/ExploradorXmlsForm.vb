''' <summary>
''' Browses the XML documents that DanfeHtmlService catalogs in the download folder. Both actions
''' depend on the current grid row: a readable view of the XML, and a DANFE rendered to HTML and
''' shown in a viewer. The viewer also gets the document's PDF when one exists. Enabling or
''' disabling the buttons is redone on each reload and selection change, and the click handlers
''' repeat the same checks.
''' </summary>
Public Class ExploradorXmlsForm
    Private ReadOnly _danfeService As DanfeHtmlService
    Private ReadOnly _diretorioDownload As String

    Public Sub New(danfeService As DanfeHtmlService, diretorioDownload As String)
        InitializeComponent()
        AppBranding.AplicarIcone(Me)
        _danfeService = danfeService
        _diretorioDownload = diretorioDownload
        GridXmls.AutoGenerateColumns = False
        CarregarLista()
    End Sub

    Private Sub CarregarLista()
        Dim itens = _danfeService.ListarXmlsCatalogo(_diretorioDownload)
        GridXmls.DataSource = itens
        ' For example, three documents show "3 XML(s) em " followed by the folder path.
        LblTotal.Text = String.Format("{0} XML(s) em {1}", itens.Count, _diretorioDownload)
        ' After rebinding, the current row may be a different document or none at all, so the
        ' buttons are recomputed.
        AtualizarBotoes()
    End Sub

    Private Function DocumentoSelecionado() As DocumentoXmlCatalogo
        If GridXmls.CurrentRow Is Nothing Then Return Nothing
        Return TryCast(GridXmls.CurrentRow.DataBoundItem, DocumentoXmlCatalogo)
    End Function

    Private Sub AtualizarBotoes()
        Dim documento = DocumentoSelecionado()
        BtnLeituraHumana.Enabled = documento IsNot Nothing
        ' The DANFE action needs a row whose document reports SuportaDanfe; the readable view
        ' needs only a row.
        BtnVisualizarDanfe.Enabled = documento IsNot Nothing AndAlso documento.SuportaDanfe
    End Sub

    Private Sub GridXmls_SelectionChanged(sender As Object, e As EventArgs) Handles GridXmls.SelectionChanged
        AtualizarBotoes()
    End Sub

    Private Sub BtnLeituraHumana_Click(sender As Object, e As EventArgs) Handles BtnLeituraHumana.Click
        Dim documento = DocumentoSelecionado()
        If documento Is Nothing Then Return
        Using form As New XmlLeituraHumanaForm(documento)
            form.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BtnVisualizarDanfe_Click(sender As Object, e As EventArgs) Handles BtnVisualizarDanfe.Click
        Dim documento = DocumentoSelecionado()
        ' The same conditions as AtualizarBotoes, checked again when the click happens.
        If documento Is Nothing OrElse Not documento.SuportaDanfe Then Return
        Try
            Dim html = _danfeService.GerarDanfeHtmlTemporario(documento.CaminhoArquivo)
            ' The viewer gets an empty string instead of a path when the document has no PDF.
            Using form As New DanfeViewerForm(html, If(documento.PossuiPdf, documento.CaminhoPdf, String.Empty))
                form.ShowDialog(Me)
            End Using
        Catch ex As Exception
            ' Any failure while generating is reported as a warning, and the explorer stays open.
            MessageBox.Show(ex.Message, "Erro ao gerar DANFE", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub BtnAtualizar_Click(sender As Object, e As EventArgs) Handles BtnAtualizar.Click
        CarregarLista()
    End Sub

    Private Sub BtnFechar_Click(sender As Object, e As EventArgs) Handles BtnFechar.Click
        Close()
    End Sub
End Class
