' Shows a DANFE HTML file in an embedded browser and offers a button that opens the matching PDF
' through AberturaPeloSistema. The constructor stores both paths and wires the handlers. OnShown
' checks that the HTML exists and navigates to it. The first fully completed load sizes the window
' to the page and centers the browser at a fixed width. It can also queue the PDF opening. Later
' panel resizes only re-center the browser.
Imports System.IO

Public Class DanfeViewerForm
    Private ReadOnly _caminhoHtml As String
    Private ReadOnly _caminhoPdf As String
    Private ReadOnly _abrirPdfAoCarregar As Boolean
    Private _documentoCarregado As Boolean
    Private Const LarguraVisualDanfe As Integer = 800

    Public Sub New(caminhoHtml As String, Optional caminhoPdf As String = "", Optional abrirPdfAoCarregar As Boolean = False)
        InitializeComponent()
        AppBranding.AplicarIcone(Me)
        _caminhoHtml = caminhoHtml
        _caminhoPdf = caminhoPdf
        _abrirPdfAoCarregar = abrirPdfAoCarregar
        ' A blank path disables the button, but AbrirPdf still checks the file, since it may not
        ' exist yet.
        btnAbrirPdf.Enabled = Not String.IsNullOrWhiteSpace(_caminhoPdf)

        AddHandler btnAbrirPdf.Click, AddressOf BtnAbrirPdf_Click
        AddHandler btnFechar.Click, AddressOf BtnFechar_Click
        AddHandler browserDanfe.DocumentCompleted, AddressOf Browser_DocumentCompleted
        AddHandler pnlConteudo.Resize, AddressOf ConteudoPanel_Resize
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        If Not File.Exists(_caminhoHtml) Then
            Throw New FileNotFoundException("O HTML do DANFE nao foi encontrado para visualizacao/impressao.", _caminhoHtml)
        End If

        browserDanfe.Navigate(New Uri(_caminhoHtml))
    End Sub

    Private Sub Browser_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
        ' DocumentCompleted can fire more than once per navigation, so the flag keeps sizing and
        ' auto-open to one run.
        If browserDanfe.ReadyState <> WebBrowserReadyState.Complete OrElse _documentoCarregado Then
            Return
        End If

        _documentoCarregado = True
        lblStatus.Text = "DANFE carregado."
        AjustarJanelaAoConteudo()
        ReposicionarBrowser()

        If _abrirPdfAoCarregar Then
            ' Queued with BeginInvoke so the PDF opens after this handler returns.
            BeginInvoke(New Action(AddressOf AbrirPdf))
        End If
    End Sub

    Private Sub BtnAbrirPdf_Click(sender As Object, e As EventArgs)
        AbrirPdf()
    End Sub

    Private Sub BtnFechar_Click(sender As Object, e As EventArgs)
        Close()
    End Sub

    Private Sub AbrirPdf()
        If String.IsNullOrWhiteSpace(_caminhoPdf) OrElse Not File.Exists(_caminhoPdf) Then
            lblStatus.Text = "O PDF do DANFE ainda nao esta disponivel."
            Return
        End If

        AberturaPeloSistema.Abrir(_caminhoPdf)
    End Sub

    Private Sub AjustarJanelaAoConteudo()
        If browserDanfe.Document Is Nothing OrElse browserDanfe.Document.Body Is Nothing Then
            Return
        End If

        Dim areaTrabalho = Screen.FromControl(Me).WorkingArea
        ' With a working width of 1920 this gives 960. With a width of 900, Min gives 860 but the
        ' floor raises it to 880.
        Dim largura = Math.Max(880, Math.Min(areaTrabalho.Width - 40, 960))
        ' Page height plus header plus a 60-pixel margin, capped at the working height minus 40,
        ' with a floor of 680.
        Dim altura = Math.Max(680, Math.Min(areaTrabalho.Height - 40, browserDanfe.Document.Body.ScrollRectangle.Height + pnlTopo.Height + 60))
        Size = New Size(largura, altura)
    End Sub

    Private Sub ConteudoPanel_Resize(sender As Object, e As EventArgs)
        ReposicionarBrowser()
    End Sub

    Private Sub ReposicionarBrowser()
        browserDanfe.Width = LarguraVisualDanfe
        ' If the panel is narrower than 800, Left stays 0 and the browser is clipped rather than
        ' shifted left.
        browserDanfe.Left = Math.Max(0, (pnlConteudo.ClientSize.Width - browserDanfe.Width) \ 2)
        browserDanfe.Top = 0
        browserDanfe.Height = Math.Max(200, pnlConteudo.ClientSize.Height)
    End Sub
End Class
