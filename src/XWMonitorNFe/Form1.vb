' Main window of the NF-e monitor. It loads the settings for the selected CNPJ/destinatario, lists
' the XML documents already in that CNPJ's download folder in a filterable grid, and runs
' distribution queries from a button, from the tray menu or from a timer. The constructor's order
' matters: license status is fetched, then _settings is loaded, and only then are the screen,
' documents, tray icon and timer set up, since all of these read _settings. Every query goes
' through ExecutarConsultaMonitor, which saves the CNPJ, builds a MonitorConfig through
' CriarConfig, runs DistribuicaoDFeMonitor, refreshes the indicators, generates PDFs and reloads
' the list. The grid and CmbXmls are kept in step by matching CaminhoArquivo. Minimizing or
' closing can hide the window to the tray, unless _encerrandoAplicacao is set first.
Imports System.ComponentModel

Public Class Form1
    ''' <summary>
    ''' One service instance handles listing, organizing files and building DANFE HTML/PDF. It is
    ''' also handed to the XML explorer dialog.
    ''' </summary>
    Private ReadOnly _danfeService As New DanfeHtmlService()
    Private ReadOnly _settingsStore As New MonitorAppSettingsStore()
    ''' <summary>
    ''' Holds each open non-modal DANFE viewer. AbrirVisualizadorDanfe adds the viewer, and the
    ''' viewer's FormClosed handler removes it.
    ''' </summary>
    Private ReadOnly _visualizadoresDanfe As New List(Of DanfeViewerForm)
    ''' <summary>
    ''' Replaced by a fresh Load after every dialog that saves through _settingsStore, so the form
    ''' never keeps edits made elsewhere in a stale copy.
    ''' </summary>
    Private _settings As MonitorAppSettings
    ''' <summary>
    ''' Full, unfiltered list for the selected CNPJ. AplicarFiltro narrows it for display,
    ''' ObterDocumentoSelecionado falls back to it, and QuadroAvisosForm receives it whole.
    ''' </summary>
    Private _documentos As New List(Of DocumentoFiscalResumo)()
    ''' <summary>
    ''' Loaded from MonitorStateStore and then replaced by EstadoAtualizado after each query; it
    ''' drives the last-query, next-query and NSU labels.
    ''' </summary>
    Private _estadoAtual As New MonitorState()
    ''' <summary>
    ''' Refreshed before every license-gated operation, so a change in license status takes effect
    ''' without restarting.
    ''' </summary>
    Private _licencaStatus As XWLicenseValidationResult
    ''' <summary>
    ''' Declared WithEvents, so the Handles clause on NotifyIcon_DoubleClick follows the field when
    ''' ConfigurarBandeja assigns a new icon.
    ''' </summary>
    Private WithEvents _notifyIcon As NotifyIcon
    ''' <summary>
    ''' Its Tick event makes it the Windows Forms timer, so each tick runs on the UI thread
    ''' alongside the rest of the form.
    ''' </summary>
    Private WithEvents _monitorTimer As Timer
    ''' <summary>
    ''' Re-entry guard for ConsultarAutomaticamente. A tick or a tray click can arrive while a query
    ''' is running, because message boxes keep pumping messages. The manual button does not check
    ''' this flag.
    ''' </summary>
    Private _consultaAutomaticaEmExecucao As Boolean
    ''' <summary>
    ''' Set only on the explicit exit paths, so OnFormClosing lets the close proceed instead of
    ''' hiding the window to the tray.
    ''' </summary>
    Private _encerrandoAplicacao As Boolean
    ''' <summary>
    ''' Makes the first-run check in OnShown happen once, even if the form is shown again after
    ''' being hidden to the tray.
    ''' </summary>
    Private _cadastroInicialVerificado As Boolean

    ''' <summary>
    ''' Stores the status returned by Initialize. AplicarStatusLicenca falls back to CurrentStatus
    ''' only when this field is still Nothing.
    ''' </summary>
    Private Sub InicializarLicenciamento()
        _licencaStatus = XWMonitorLicenseContext.Initialize()
    End Sub

    ''' <summary>
    ''' Settings must be loaded before ConfigurarTela and the later calls, because each of them
    ''' reads _settings. The first-run registration prompt waits for OnShown so that it appears over
    ''' a visible window.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AppBranding.AplicarIcone(Me)
        AplicarEstiloMenuPrincipal()
        InicializarLicenciamento()
        _settings = _settingsStore.Load()
        LblVersao.Text = "Versao " & Application.ProductVersion
        ConfigurarTela()
        CarregarConfiguracoesNaTela()
        CarregarDadosDoCnpjSelecionado()
        AplicarStatusLicenca()
        ConfigurarBandeja()
        ConfigurarMonitorAutomatico()
    End Sub
    ''' <summary>
    ''' Paints the main menu bar with flat fills. Top-level items get a one-pixel border, and an
    ''' item turns blue while hovered or while its drop-down is open.
    ''' </summary>
    Private NotInheritable Class MenuPrincipalRenderer
        Inherits ToolStripProfessionalRenderer

        ''' <summary>
        ''' MenuBackColor and ItemBackColor are Friend so AplicarEstiloMenuPrincipal can give the
        ''' strip and its items matching BackColor values.
        ''' </summary>
        Friend Shared ReadOnly MenuBackColor As Color = Color.FromArgb(228, 231, 236)
        Friend Shared ReadOnly ItemBackColor As Color = Color.FromArgb(238, 241, 246)
        Private Shared ReadOnly ItemBorderColor As Color = Color.FromArgb(188, 197, 209)
        Private Shared ReadOnly SelectedBackColor As Color = Color.FromArgb(204, 224, 247)
        Private Shared ReadOnly SelectedBorderColor As Color = Color.FromArgb(88, 133, 184)

        Protected Overrides Sub OnRenderToolStripBackground(ByVal e As ToolStripRenderEventArgs)
            Using brush As New SolidBrush(MenuBackColor)
                e.Graphics.FillRectangle(brush, New Rectangle(Point.Empty, e.ToolStrip.Size))
            End Using
        End Sub

        Protected Overrides Sub OnRenderMenuItemBackground(ByVal e As ToolStripItemRenderEventArgs)
            Dim faixa = New Rectangle(Point.Empty, e.Item.Size)
            ' An item also counts as selected while its drop-down is visible, so the parent stays
            ' highlighted while the pointer is inside its submenu.
            Dim selecionado = e.Item.Selected OrElse DirectCast(e.Item, ToolStripMenuItem).DropDown.Visible
            Dim preenchimento = If(selecionado, SelectedBackColor, ItemBackColor)
            Dim borda = If(selecionado, SelectedBorderColor, ItemBorderColor)

            Using brush As New SolidBrush(preenchimento)
                e.Graphics.FillRectangle(brush, faixa)
            End Using

            Using pen As New Pen(borda)
                ' The border is drawn one pixel smaller than the item because DrawRectangle covers
                ' width+1 by height+1 pixels. An 80x24 item gets an outline spanning x 0..79 and y
                ' 0..23.
                e.Graphics.DrawRectangle(pen, 0, 0, faixa.Width - 1, faixa.Height - 1)
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Switches the main menu to the custom renderer and colors it. The colors are applied to the
    ''' top-level items only; drop-down entries keep their defaults.
    ''' </summary>
    Private Sub AplicarEstiloMenuPrincipal()
        MenuPrincipal.RenderMode = ToolStripRenderMode.Professional
        MenuPrincipal.Renderer = New MenuPrincipalRenderer()
        MenuPrincipal.BackColor = MenuPrincipalRenderer.MenuBackColor
        MenuPrincipal.ForeColor = Color.FromArgb(32, 48, 68)

        For Each item As ToolStripItem In MenuPrincipal.Items
            item.BackColor = MenuPrincipalRenderer.ItemBackColor
            item.ForeColor = Color.FromArgb(32, 48, 68)
        Next
    End Sub

    Private Sub ConfigurarTela()
        ' The box only shows the selected destinatario's CNPJ. ObterCnpjDaTela reads its digits to
        ' locate the state and download folders.
        TxtCnpjFiltro.ReadOnly = True
        ' Index 0 ("Todas") means no filter, because AplicarFiltro tests SelectedIndex > 0. The
        ' other texts must match the Case labels in AplicarFiltro exactly.
        CmbSituacaoNFe.Items.AddRange(New Object() {"Todas", "Autorizado", "Cancelado", "Sem status"})
        CmbSituacaoNFe.SelectedIndex = 0

        ' With AutoGenerateColumns off, only the twelve columns below appear. Each one binds
        ' through DataPropertyName to a DocumentoFiscalResumo property.
        GridDocumentos.AutoGenerateColumns = False
        GridDocumentos.Columns.Clear()
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "Chave de Acesso",
            .DataPropertyName = "ChaveAcesso",
            .Width = 170
        })
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "Tipo",
            .DataPropertyName = "TipoDocumento",
            .Width = 60
        })
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "Serie",
            .DataPropertyName = "Serie",
            .Width = 45
        })
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "Numero",
            .DataPropertyName = "Numero",
            .Width = 60
        })
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "CNPJ Emitente",
            .DataPropertyName = "CnpjEmitente",
            .Width = 110
        })
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "Razao Social",
            .DataPropertyName = "RazaoSocialEmitente",
            .Width = 210
        })
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "IE",
            .DataPropertyName = "InscricaoEstadualEmitente",
            .Width = 80
        })
        ' Dates and the total are bound to preformatted *Texto properties. The grid shows them as
        ' text, and the raw DataEmissao is still available to the period filter.
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "Data Emissao",
            .DataPropertyName = "DataEmissaoTexto",
            .Width = 120
        })
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "Tipo Operacao",
            .DataPropertyName = "TipoOperacao",
            .Width = 90
        })
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "Valor Total",
            .DataPropertyName = "ValorTotalTexto",
            .Width = 90
        })
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "Situacao da NF-e",
            .DataPropertyName = "SituacaoNFe",
            .Width = 140
        })
        GridDocumentos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .HeaderText = "Data de Inclusao",
            .DataPropertyName = "DataInclusaoTexto",
            .Width = 120
        })

        ' These handlers are attached by hand instead of through Handles. ConfigurarTela runs only
        ' once, from the constructor; calling it again would attach them twice and fire each one
        ' twice.
        AddHandler GridDocumentos.SelectionChanged, AddressOf GridDocumentos_SelectionChanged
        AddHandler CmbXmls.SelectedIndexChanged, AddressOf CmbXmls_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Runs the first-run check once, after the window is visible, so the message box and the
    ''' registration dialog have an owner on screen.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)

        If _cadastroInicialVerificado Then
            Return
        End If

        _cadastroInicialVerificado = True

        If Not PossuiCnpjSelecionado() Then
            AtualizarStatus("Primeira execucao limpa: cadastre um CNPJ/destinatario para iniciar o monitoramento.")
            AbrirCadastroDestinatarioObrigatorio()
        End If
    End Sub

    ''' <summary>
    ''' If the user confirms the dialog, everything is reloaded. If the user cancels, only the
    ''' license text and button states are refreshed, and the operations that need a CNPJ stay
    ''' disabled.
    ''' </summary>
    Private Sub AbrirCadastroDestinatarioObrigatorio()
        MessageBox.Show(
            "Nenhum CNPJ/destinatario foi encontrado. Cadastre e selecione um destinatario para habilitar as consultas.",
            "Cadastro inicial",
            MessageBoxButtons.OK,
            MessageBoxIcon.Information)

        Using form As New DestinatarioForm(_settings, _settingsStore)
            If form.ShowDialog(Me) = DialogResult.OK Then
                RecarregarAposAlterarDestinatario()
                Return
            End If

            AplicarStatusLicenca()
        End Using
    End Sub

    ''' <summary>
    ''' Follows the constructor's order. Settings are reloaded first because the dialog saved
    ''' through the store. The timer is reconfigured because it is enabled only when a CNPJ is
    ''' selected.
    ''' </summary>
    Private Sub RecarregarAposAlterarDestinatario()
        _settings = _settingsStore.Load()
        CarregarConfiguracoesNaTela()
        CarregarDadosDoCnpjSelecionado()
        AplicarStatusLicenca()
        ConfigurarMonitorAutomatico()
    End Sub

    ''' <summary>
    ''' Fills the header and the mode description from the selected destinatario. With none
    ''' selected, it resets the labels, indicators and lists so nothing from an earlier CNPJ stays
    ''' on screen.
    ''' </summary>
    Private Sub CarregarConfiguracoesNaTela()
        Dim cnpjAtual = _settings.ObterDestinatarioSelecionado()
        If cnpjAtual Is Nothing Then
            TxtCnpjFiltro.Clear()
            LblRazaoSocialValor.Text = "-"
            LblCnpjCabecalhoValor.Text = "-"
            LblModoOperacao.Text = "Nenhum CNPJ cadastrado. Cadastre um destinatario para habilitar o monitoramento."
            AtualizarIndicadores(New MonitorState())
            LimparListaDocumentos()
            Return
        End If

        TxtCnpjFiltro.Text = cnpjAtual.Cnpj
        LblRazaoSocialValor.Text = cnpjAtual.RazaoSocial
        LblCnpjCabecalhoValor.Text = cnpjAtual.Cnpj
        ' The three intervals are shown in minutes as stored in _settings. CriarConfig later turns
        ' the same numbers into TimeSpans.
        LblModoOperacao.Text = String.Format(
            "Modo oficial: consulta incremental por ultNSU. CNPJ selecionado: {0}. Intervalo com documentos: {1} min | sem documentos: {2} min | erro: {3} min.",
            cnpjAtual.Cnpj,
            _settings.IntervaloComNovidadeMinutos,
            _settings.IntervaloSemNovidadeMinutos,
            _settings.IntervaloErroMinutos)
    End Sub

    ''' <summary>
    ''' Cleanup comes first, then organizing the files, then loading state, then loading documents.
    ''' The documents step runs OrganizarDownloadsExistentes again before listing.
    ''' </summary>
    Private Sub CarregarDadosDoCnpjSelecionado()
        If Not PossuiCnpjSelecionado() Then
            LimparListaDocumentos()
            AtualizarIndicadores(New MonitorState())
            Return
        End If

        LimparDiretoriosObsoletos()
        OrganizarDownloadsExistentes()
        CarregarEstado()
        CarregarDocumentos()
    End Sub

    ''' <summary>
    ''' True only when settings exist and a destinatario is selected. Button states, the timer and
    ''' most handlers depend on this check.
    ''' </summary>
    Private Function PossuiCnpjSelecionado() As Boolean
        Return _settings IsNot Nothing AndAlso _settings.ObterDestinatarioSelecionado() IsNot Nothing
    End Function

    ''' <summary>
    ''' The timer path passes False so that a background tick never opens a message box.
    ''' </summary>
    Private Function ValidarDestinatarioParaOperacao(Optional ByVal exibirMensagem As Boolean = True) As Boolean
        If PossuiCnpjSelecionado() Then
            Return True
        End If

        If exibirMensagem Then
            MessageBox.Show(
                "Cadastre e selecione um CNPJ/destinatario antes de executar esta operacao.",
                "Destinatario obrigatorio",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Swaps in new empty lists instead of clearing the old ones, then rebinds the grid and the
    ''' combo to them.
    ''' </summary>
    Private Sub LimparListaDocumentos()
        _documentos = New List(Of DocumentoFiscalResumo)()
        GridDocumentos.DataSource = New BindingList(Of DocumentoFiscalResumo)(_documentos)
        CmbXmls.DataSource = New List(Of XmlDanfeItem)()
    End Sub

    ''' <summary>
    ''' The store is tied to the config built from the CNPJ digits in the textbox. CriarConfig
    ''' throws when that is blank, so callers check for a selected CNPJ first.
    ''' </summary>
    Private Sub CarregarEstado()
        Dim store As New MonitorStateStore(CriarConfig(ObterCnpjDaTela()))
        _estadoAtual = store.Load()
        AtualizarIndicadores(_estadoAtual)
    End Sub

    Private Sub CarregarDocumentos()
        OrganizarDownloadsExistentes()
        ' Lists everything in the CNPJ's download folder. Filtering happens in memory afterwards.
        _documentos = _danfeService.ListarDocumentosDetalhados(CriarConfig(ObterCnpjDaTela()).DiretorioDownload)
        AplicarFiltro()
    End Sub

    ''' <summary>
    ''' Builds a lazy chain of Where clauses, one for each filled-in field, so all active filters
    ''' must match. Results are capped at RegistrosPorPagina, and the grid and combo are rebound to
    ''' the same list.
    ''' </summary>
    Private Sub AplicarFiltro()
        Dim filtrados = _documentos.AsEnumerable()

        Dim chaveAcesso = TxtChaveAcesso.Text.Trim()
        If Not String.IsNullOrWhiteSpace(chaveAcesso) Then
            ' Substring match, ignoring case. Typing part of an access key matches every document
            ' whose key contains it.
            filtrados = filtrados.Where(Function(doc) doc.ChaveAcesso.IndexOf(chaveAcesso, StringComparison.OrdinalIgnoreCase) >= 0)
        End If

        Dim serie = TxtSerie.Text.Trim()
        If Not String.IsNullOrWhiteSpace(serie) Then
            ' Exact text comparison, so "1" does not match a series stored as "001".
            filtrados = filtrados.Where(Function(doc) doc.Serie = serie)
        End If

        Dim numeroInicial = TxtNumeroInicial.Text.Trim()
        If Not String.IsNullOrWhiteSpace(numeroInicial) Then
            ' Bounds compare as numbers, so "88" is below "100" and "0123" >= "100" holds.
            filtrados = filtrados.Where(Function(doc) Val(doc.Numero) >= Val(numeroInicial))
        End If

        Dim numeroFinal = TxtNumeroFinal.Text.Trim()
        If Not String.IsNullOrWhiteSpace(numeroFinal) Then
            ' Val reads leading digits and returns 0 for non-numeric text. A bound of "12a" acts
            ' as 12, and a document numbered "abc" counts as 0.
            filtrados = filtrados.Where(Function(doc) Val(doc.Numero) <= Val(numeroFinal))
        End If

        ' "Cancelado" looks for "Cancel" in any case, so any status containing that text matches.
        ' "Sem status" matches only blank situations.
        If CmbSituacaoNFe.SelectedIndex > 0 Then
            Dim situacaoSelecionada = CmbSituacaoNFe.SelectedItem.ToString()
            filtrados = filtrados.Where(Function(doc)
                                            Select Case situacaoSelecionada
                                                Case "Autorizado"
                                                    Return doc.SituacaoNFe.IndexOf("Autorizado", StringComparison.OrdinalIgnoreCase) >= 0
                                                Case "Cancelado"
                                                    Return doc.SituacaoNFe.IndexOf("Cancel", StringComparison.OrdinalIgnoreCase) >= 0
                                                Case "Sem status"
                                                    Return String.IsNullOrWhiteSpace(doc.SituacaoNFe)
                                                Case Else
                                                    Return True
                                            End Select
                                        End Function)
        End If

        Dim periodoInicial As Date
        ' Periods are parsed with the current culture, and text that cannot be parsed is ignored
        ' without warning. Only the date part is compared, so a final date of day D includes
        ' documents issued late on D.
        If Date.TryParse(TxtPeriodoInicial.Text.Trim(), periodoInicial) Then
            filtrados = filtrados.Where(Function(doc) doc.DataEmissao.Date >= periodoInicial.Date)
        End If

        Dim periodoFinal As Date
        If Date.TryParse(TxtPeriodoFinal.Text.Trim(), periodoFinal) Then
            filtrados = filtrados.Where(Function(doc) doc.DataEmissao.Date <= periodoFinal.Date)
        End If

        ' The cap is at least 1: with RegistrosPorPagina set to 0 or below, one record still
        ' shows. Only the first N matches in listing order are kept, and there is no paging.
        Dim resultado = filtrados.Take(Math.Max(1, _settings.RegistrosPorPagina)).ToList()
        GridDocumentos.DataSource = New BindingList(Of DocumentoFiscalResumo)(resultado)
        ' Combo items are built from the same result list. The selection handlers pair them with
        ' grid rows by file path, not by position.
        CmbXmls.DataSource = resultado.
            Select(Function(doc)
                       Dim item As New XmlDanfeItem()
                       item.CaminhoArquivo = doc.CaminhoArquivo
                       item.NomeArquivo = doc.NomeArquivo
                       item.Descricao = String.Format("{0} {1} | {2} | {3}", doc.TipoDocumento, doc.Numero, doc.RazaoSocialEmitente, doc.ValorTotalTexto)
                       Return item
                   End Function).
            ToList()

        ' Both the display text and the value come from XmlDanfeItem, with the file path as the
        ' value.
        CmbXmls.DisplayMember = "Descricao"
        CmbXmls.ValueMember = "CaminhoArquivo"

        If resultado.Count > 0 Then
            ' Selecting the first row lets the grid's selection handler move the combo to the
            ' matching XML.
            GridDocumentos.Rows(0).Selected = True
            AtualizarStatus("Foram carregados " & resultado.Count & " XML(s) para visualizacao.")
        Else
            AtualizarStatus("Nenhum XML encontrado com o filtro informado.")
        End If
    End Sub

    Private Sub BtnPesquisar_Click(sender As Object, e As EventArgs) Handles BtnPesquisar.Click
        If Not ValidarDestinatarioParaOperacao() Then Return
        AplicarFiltro()
    End Sub

    ''' <summary>
    ''' Clears every filter and resets the situation to "Todas". The list is reapplied only when a
    ''' CNPJ is selected; otherwise it stays empty.
    ''' </summary>
    Private Sub BtnNovaPesquisa_Click(sender As Object, e As EventArgs) Handles BtnNovaPesquisa.Click
        TxtPeriodoInicial.Clear()
        TxtPeriodoFinal.Clear()
        TxtSerie.Clear()
        TxtNumeroInicial.Clear()
        TxtNumeroFinal.Clear()
        TxtChaveAcesso.Clear()
        CmbSituacaoNFe.SelectedIndex = 0
        If PossuiCnpjSelecionado() Then
            AplicarFiltro()
        End If
    End Sub

    ''' <summary>
    ''' Checks the destinatario before the license, then runs a query on the UI thread. EmEspera
    ''' results get their own caption; otherwise the icon reflects Sucesso. Any exception ends up in
    ''' both the status box and a message box.
    ''' </summary>
    Private Sub BtnConsultarSefaz_Click(sender As Object, e As EventArgs) Handles BtnConsultarSefaz.Click
        If Not ValidarDestinatarioParaOperacao() Then Return
        If Not ValidarLicencaParaOperacao() Then Return

        Dim cnpjAtual = _settings.ObterDestinatarioSelecionado().Cnpj
        If String.IsNullOrWhiteSpace(cnpjAtual) Then
            MessageBox.Show("Cadastre e selecione um CNPJ antes de consultar.", "CNPJ obrigatorio", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            Dim resultado As ConsultaMonitorResultado = ExecutarConsultaMonitor(cnpjAtual)
            NotificarResultadoConsulta(resultado, cnpjAtual)

            If resultado.EmEspera Then
                MessageBox.Show(resultado.Mensagem, "Janela de espera", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(resultado.Mensagem, "Consulta NF-e/NFC-e", MessageBoxButtons.OK, If(resultado.Sucesso, MessageBoxIcon.Information, MessageBoxIcon.Warning))
            End If
        Catch ex As Exception
            AtualizarStatus(ex.Message)
            MessageBox.Show(ex.Message, "Erro na consulta", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Not gated by the license. Looks up a certificate by the destinatario's CNPJ and saved
    ''' thumbprint, and Nothing means none was found. The result is written both to the label and to
    ''' a message box.
    ''' </summary>
    Private Sub BtnTestarCertificado_Click(sender As Object, e As EventArgs) Handles BtnTestarCertificado.Click
        If Not ValidarDestinatarioParaOperacao() Then Return
        Try
            Dim destinatarioAtual = _settings.ObterDestinatarioSelecionado()
            Dim cert = New ObterCertificado().FunctObterCertificado(destinatarioAtual.Cnpj, destinatarioAtual.CertificadoThumbprint)
            If cert Is Nothing Then
                LblCertificadoStatus.Text = "Nenhum certificado com chave privada foi encontrado para o CNPJ informado."
                MessageBox.Show(LblCertificadoStatus.Text, "Certificado", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            LblCertificadoStatus.Text = String.Format("Certificado OK. Assunto: {0} | Validade: {1}", cert.Subject, cert.NotAfter.ToString("dd/MM/yyyy HH:mm:ss"))
            MessageBox.Show(LblCertificadoStatus.Text, "Certificado", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            LblCertificadoStatus.Text = ex.Message
            MessageBox.Show(ex.Message, "Erro ao testar certificado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnAtualizarListaXml_Click(sender As Object, e As EventArgs) Handles BtnAtualizarListaXml.Click
        If Not ValidarDestinatarioParaOperacao() Then Return
        CarregarDocumentos()
    End Sub

    ''' <summary>
    ''' Opens whichever document is selected in the grid, or else in the combo.
    ''' ObterDocumentoSelecionado throws when there is none, and the Catch turns that into a
    ''' warning.
    ''' </summary>
    Private Sub BtnAbrirXml_Click(sender As Object, e As EventArgs) Handles BtnAbrirXml.Click
        If Not ValidarDestinatarioParaOperacao() Then Return
        Try
            Dim documento = ObterDocumentoSelecionado()
            AberturaPeloSistema.Abrir(documento.CaminhoArquivo)
        Catch ex As Exception
            AtualizarStatus(ex.Message)
            MessageBox.Show(ex.Message, "Abrir XML", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Checks that the XML supports a DANFE, builds a temporary HTML, tries to build a PDF, and
    ''' opens a non-modal viewer with abrirPdf set to False.
    ''' </summary>
    Private Sub BtnVisualizarDanfe_Click(sender As Object, e As EventArgs) Handles BtnVisualizarDanfe.Click
        If Not ValidarDestinatarioParaOperacao() Then Return
        If Not ValidarLicencaParaOperacao() Then Return
        Try
            Dim documento = ObterDocumentoSelecionado()
            ValidarSuporteDanfe(documento)
            Dim danfe = _danfeService.GerarDanfeHtmlTemporario(documento.CaminhoArquivo)
            Dim pdf = _danfeService.TentarGerarPdfDanfe(documento.CaminhoArquivo)
            AtualizarStatus("DANFE temporario gerado para visualizacao.")
            AbrirVisualizadorDanfe(danfe, pdf, False)
        Catch ex As Exception
            AtualizarStatus(ex.Message)
            MessageBox.Show(ex.Message, "Erro ao gerar DANFE", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub BtnImprimirDanfe_Click(sender As Object, e As EventArgs) Handles BtnImprimirDanfe.Click
        If Not ValidarDestinatarioParaOperacao() Then Return
        If Not ValidarLicencaParaOperacao() Then Return
        Try
            Dim documento = ObterDocumentoSelecionado()
            ValidarSuporteDanfe(documento)
            ' The PDF is written to the PDF folder of the document's type, where the list keeps it.
            Dim pdf = _danfeService.GerarPdfDanfe(documento.CaminhoArquivo, System.IO.Path.GetDirectoryName(documento.CaminhoPdf))
            AberturaPeloSistema.Abrir(pdf)
            AtualizarStatus("PDF do DANFE gerado e aberto para impressao.")
        Catch ex As Exception
            AtualizarStatus(ex.Message)
            MessageBox.Show(ex.Message, "Erro ao imprimir DANFE", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the full unfiltered list and the current state, so the summary ignores the grid's
    ''' filters.
    ''' </summary>
    Private Sub MenuQuadroAvisos_Click(sender As Object, e As EventArgs) Handles MenuQuadroAvisos.Click
        If Not ValidarDestinatarioParaOperacao() Then Return
        Using form As New QuadroAvisosForm(_settings, _documentos, _estadoAtual, CriarConfig(_settings.ObterDestinatarioSelecionado().Cnpj))
            form.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' After saving, only the settings and header labels are reloaded. The document list and state
    ''' are kept as they were.
    ''' </summary>
    Private Sub MenuCertificados_Click(sender As Object, e As EventArgs) Handles MenuCertificados.Click
        If Not ValidarDestinatarioParaOperacao() Then Return
        Using form As New CertificadosForm(_settings, _settingsStore)
            If form.ShowDialog(Me) = DialogResult.OK Then
                _settings = _settingsStore.Load()
                CarregarConfiguracoesNaTela()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Parameters can change the base folder, intervals, tray and automatic monitoring, so this
    ''' reload also rebuilds the tray icon and the timer.
    ''' </summary>
    Private Sub MenuParametros_Click(sender As Object, e As EventArgs) Handles MenuParametros.Click
        Using form As New ParametrosForm(_settings, _settingsStore)
            If form.ShowDialog(Me) = DialogResult.OK Then
                _settings = _settingsStore.Load()
                CarregarConfiguracoesNaTela()
                CarregarDadosDoCnpjSelecionado()
                ConfigurarBandeja()
                ConfigurarMonitorAutomatico()
            End If
        End Using
    End Sub

    Private Sub MenuDestinatario_Click(sender As Object, e As EventArgs) Handles MenuDestinatario.Click
        Using form As New DestinatarioForm(_settings, _settingsStore)
            If form.ShowDialog(Me) = DialogResult.OK Then
                RecarregarAposAlterarDestinatario()
            End If
        End Using
    End Sub

    Private Sub MenuManualUsuario_Click(sender As Object, e As EventArgs) Handles MenuManualUsuario.Click
        MessageBox.Show(MontarTextoManualUsuario(), "Manual do Usuario", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub MenuSuporte_Click(sender As Object, e As EventArgs) Handles MenuSuporte.Click
        MessageBox.Show("Suporte SeldeVel: suporte@empresa.example", "Suporte", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' After the dialog closes, CurrentStatus is read again and applied to the status text and
    ''' buttons.
    ''' </summary>
    Private Sub MenuLicenca_Click(sender As Object, e As EventArgs) Handles MenuLicenca.Click
        Using form As New LicencaStatusForm()
            form.ShowDialog(Me)
        End Using
        _licencaStatus = XWMonitorLicenseContext.CurrentStatus
        AplicarStatusLicenca()
    End Sub

    ''' <summary>
    ''' The flag is set before Close; without it, OnFormClosing would hide the window to the tray
    ''' instead of closing it.
    ''' </summary>
    Private Sub MenuSair_Click(sender As Object, e As EventArgs) Handles MenuSair.Click
        _encerrandoAplicacao = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the explorer on the selected CNPJ's download folder, sharing this form's DANFE
    ''' service.
    ''' </summary>
    Private Sub MenuExploradorXmls_Click(sender As Object, e As EventArgs) Handles MenuExploradorXmls.Click
        If Not ValidarDestinatarioParaOperacao() Then Return
        Dim config = CriarConfig(_settings.ObterDestinatarioSelecionado().Cnpj)
        Using form As New ExploradorXmlsForm(_danfeService, config.DiretorioDownload)
            form.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Moves the combo to the item whose path matches the current row, ignoring case. Setting
    ''' SelectedIndex to the index the combo already has raises no SelectedIndexChanged, which ends
    ''' the back-and-forth with the combo handler.
    ''' </summary>
    Private Sub GridDocumentos_SelectionChanged(sender As Object, e As EventArgs)
        If GridDocumentos.CurrentRow Is Nothing Then Return

        Dim documentoSelecionado = TryCast(GridDocumentos.CurrentRow.DataBoundItem, DocumentoFiscalResumo)
        If documentoSelecionado Is Nothing Then Return

        ' The combo may not be bound yet, for example while the grid is first being filled.
        If CmbXmls.DataSource Is Nothing Then Return

        For index As Integer = 0 To CmbXmls.Items.Count - 1
            Dim item = TryCast(CmbXmls.Items(index), XmlDanfeItem)
            If item IsNot Nothing AndAlso String.Equals(item.CaminhoArquivo, documentoSelecionado.CaminhoArquivo, StringComparison.OrdinalIgnoreCase) Then
                CmbXmls.SelectedIndex = index
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Selects the matching row and also sets CurrentCell, because ObterDocumentoSelecionado reads
    ''' CurrentRow, not the selected rows.
    ''' </summary>
    Private Sub CmbXmls_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim item = TryCast(CmbXmls.SelectedItem, XmlDanfeItem)
        If item Is Nothing OrElse GridDocumentos.Rows.Count = 0 Then Return

        For Each row As DataGridViewRow In GridDocumentos.Rows
            Dim documento = TryCast(row.DataBoundItem, DocumentoFiscalResumo)
            If documento IsNot Nothing AndAlso String.Equals(documento.CaminhoArquivo, item.CaminhoArquivo, StringComparison.OrdinalIgnoreCase) Then
                row.Selected = True
                GridDocumentos.CurrentCell = row.Cells(0)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks first at the grid's current row, then looks up the combo's item in _documentos by
    ''' path. If neither yields a document, it throws so that the caller's Catch shows the message.
    ''' </summary>
    Private Function ObterDocumentoSelecionado() As DocumentoFiscalResumo
        If GridDocumentos.CurrentRow IsNot Nothing Then
            Dim documento = TryCast(GridDocumentos.CurrentRow.DataBoundItem, DocumentoFiscalResumo)
            If documento IsNot Nothing Then
                Return documento
            End If
        End If

        Dim item = TryCast(CmbXmls.SelectedItem, XmlDanfeItem)
        If item IsNot Nothing Then
            Dim documento = _documentos.FirstOrDefault(Function(doc) String.Equals(doc.CaminhoArquivo, item.CaminhoArquivo, StringComparison.OrdinalIgnoreCase))
            If documento IsNot Nothing Then
                Return documento
            End If
        End If

        Throw New ApplicationException("Selecione um XML na lista antes de visualizar ou imprimir o DANFE.")
    End Function

    ''' <summary>
    ''' Rejects XMLs the service does not support for a DANFE before any HTML or PDF is produced.
    ''' </summary>
    Private Sub ValidarSuporteDanfe(documento As DocumentoFiscalResumo)
        If documento Is Nothing OrElse Not _danfeService.SuportaDanfe(documento.CaminhoArquivo) Then
            Throw New ApplicationException("A impressao oficial so esta disponivel para XMLs de NF-e/NFC-e neste momento.")
        End If
    End Sub

    ''' <summary>
    ''' Viewers open non-modal, with this form as owner, so several can be open at once. Each one is
    ''' tracked until it closes.
    ''' </summary>
    Private Sub AbrirVisualizadorDanfe(caminhoHtml As String, caminhoPdf As String, abrirPdf As Boolean)
        Dim form As New DanfeViewerForm(caminhoHtml, caminhoPdf, abrirPdf)
        AddHandler form.FormClosed, Sub(sender As Object, args As FormClosedEventArgs)
                                        _visualizadoresDanfe.Remove(DirectCast(sender, DanfeViewerForm))
                                    End Sub
        _visualizadoresDanfe.Add(form)
        form.Show(Me)
        form.BringToFront()
    End Sub

    ''' <summary>
    ''' Tries a PDF for each newly downloaded file. A Nothing list is accepted because not every
    ''' query result downloads documents.
    ''' </summary>
    Private Sub GerarPdfsAutomaticos(documentos As IEnumerable(Of DocumentoDistribuido))
        If documentos Is Nothing Then
            Return
        End If

        For Each documento In documentos
            _danfeService.TentarGerarPdfDanfe(documento.Arquivo)
        Next
    End Sub

    ''' <summary>
    ''' SalvarCnpjAtual throws before any query if the CNPJ is not registered. The state is stored
    ''' and shown right after the query, and the list is reloaded last so new XMLs and PDFs appear.
    ''' </summary>
    Private Function ExecutarConsultaMonitor(cnpjAtual As String) As ConsultaMonitorResultado
        SalvarCnpjAtual(cnpjAtual)
        Dim monitor As New DistribuicaoDFeMonitor(CriarConfig(cnpjAtual))
        Dim resultado As ConsultaMonitorResultado = monitor.ConsultarNovosDocumentos()
        _estadoAtual = resultado.EstadoAtualizado
        AtualizarIndicadores(_estadoAtual)
        GerarPdfsAutomaticos(resultado.Documentos)
        AtualizarStatus(resultado.Mensagem)
        CarregarDocumentos()
        Return resultado
    End Function

    Private Sub ConfigurarBandeja()
        ' Called again after Parametros. Disposing the previous icon and its menu keeps a second
        ' tray icon from appearing. Reassigning the WithEvents field moves the DoubleClick handler
        ' to the new icon.
        If _notifyIcon IsNot Nothing Then
            _notifyIcon.ContextMenuStrip.Dispose()
            _notifyIcon.Dispose()
        End If

        ' Tray actions: restore, query now with errors shown, and a real exit that skips the
        ' hide-to-tray path.
        Dim menu As New ContextMenuStrip()
        menu.Items.Add("Abrir", Nothing, Sub() RestaurarDaBandeja())
        menu.Items.Add("Consultar agora", Nothing, Sub() ConsultarAutomaticamente(True))
        menu.Items.Add(New ToolStripSeparator())
        menu.Items.Add("Sair", Nothing, Sub() EncerrarAplicacao())

        ' The icon is visible only when tray minimizing or automatic monitoring is on. Otherwise
        ' it exists but stays hidden.
        _notifyIcon = New NotifyIcon() With {
            .Icon = Me.Icon,
            .Text = "VALDANOR Monitor NF-e",
            .ContextMenuStrip = menu,
            .Visible = _settings.MinimizarParaBandeja OrElse _settings.MonitoramentoAutomatico
        }
    End Sub

    ''' <summary>
    ''' The timer is created once so the WithEvents Tick handler stays attached. Stop runs before
    ''' the new Interval so the full period starts over. For example, 15 minutes becomes 900000 ms,
    ''' and 0 or a negative value becomes 60000.
    ''' </summary>
    Private Sub ConfigurarMonitorAutomatico()
        If _monitorTimer Is Nothing Then
            _monitorTimer = New Timer()
        End If

        _monitorTimer.Stop()
        _monitorTimer.Interval = Math.Max(1, _settings.IntervaloMonitoramentoAutomaticoMinutos) * 60000
        ' Runs only when automatic monitoring is on and a CNPJ is selected. Without a CNPJ the
        ' timer stays off even if the setting is on.
        _monitorTimer.Enabled = _settings.MonitoramentoAutomatico AndAlso PossuiCnpjSelecionado()
    End Sub

    ''' <summary>
    ''' Can show two balloons: one for downloaded files, then one for the pending NSU estimate.
    ''' Status 656 produces its own balloon only when no pending estimate was reported.
    ''' </summary>
    Private Sub NotificarResultadoConsulta(resultado As ConsultaMonitorResultado, cnpjAtual As String)
        If resultado Is Nothing Then
            Return
        End If

        If resultado.Documentos IsNot Nothing AndAlso resultado.Documentos.Count > 0 Then
            MonitorNotificationService.Notificar(
                _notifyIcon,
                "Documentos baixados",
                String.Format("{0} documento(s) baixado(s) para o CNPJ {1}.", resultado.Documentos.Count, cnpjAtual),
                _settings.NotificacaoAudivel)
        End If

        If resultado.QuantidadePendenteEstimada > 0 Then
            MonitorNotificationService.Notificar(
                _notifyIcon,
                "Documentos pendentes",
                String.Format("Existem cerca de {0} NSU(s) ainda pendente(s). {1}", resultado.QuantidadePendenteEstimada, resultado.OpcoesContinuidade),
                _settings.NotificacaoAudivel)
        ElseIf resultado.CodigoStatus = 656 Then
            MonitorNotificationService.Notificar(
                _notifyIcon,
                "Limite de consulta NF-e",
                resultado.OpcoesContinuidade,
                _settings.NotificacaoAudivel)
        End If
    End Sub

    ''' <summary>
    ''' Called by the timer (exibirErro False) and by the tray "Consultar agora" item (True). It
    ''' returns silently when a query is already running, the license is unusable, or no CNPJ is
    ''' selected.
    ''' </summary>
    Private Sub ConsultarAutomaticamente(exibirErro As Boolean)
        If _consultaAutomaticaEmExecucao Then Return

        _licencaStatus = XWMonitorLicenseContext.Refresh()
        AplicarStatusLicenca()

        If _licencaStatus Is Nothing OrElse Not _licencaStatus.IsUsable Then Return
        If Not ValidarDestinatarioParaOperacao(False) Then Return

        Dim cnpjAtual = _settings.ObterDestinatarioSelecionado().Cnpj
        If String.IsNullOrWhiteSpace(cnpjAtual) Then Return

        Try
            ' The flag is set inside the Try and cleared in Finally, so a failed query never
            ' leaves automatic queries blocked.
            _consultaAutomaticaEmExecucao = True
            Dim resultado = ExecutarConsultaMonitor(cnpjAtual)
            NotificarResultadoConsulta(resultado, cnpjAtual)
        Catch ex As Exception
            AtualizarStatus(ex.Message)
            If exibirErro Then
                MessageBox.Show(ex.Message, "Consulta automatica", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally
            _consultaAutomaticaEmExecucao = False
        End Try
    End Sub

    Private Sub MonitorTimer_Tick(sender As Object, e As EventArgs) Handles _monitorTimer.Tick
        ConsultarAutomaticamente(False)
    End Sub

    Private Sub NotifyIcon_DoubleClick(sender As Object, e As EventArgs) Handles _notifyIcon.DoubleClick
        RestaurarDaBandeja()
    End Sub

    ''' <summary>
    ''' _settings is checked because OnResize can run during InitializeComponent, before the
    ''' constructor loads settings. Minimizing with tray mode on hides the window from the taskbar.
    ''' </summary>
    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        If Me.WindowState = FormWindowState.Minimized AndAlso _settings IsNot Nothing AndAlso _settings.MinimizarParaBandeja Then
            Me.Hide()
            If _notifyIcon IsNot Nothing Then
                MonitorNotificationService.Notificar(_notifyIcon, "VALDANOR Monitor NF-e", "Aplicacao minimizada para a bandeja do sistema.", False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Show must come first because the window was hidden. Then the normal size is restored and the
    ''' window takes focus.
    ''' </summary>
    Private Sub RestaurarDaBandeja()
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
    End Sub

    Private Sub EncerrarAplicacao()
        _encerrandoAplicacao = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only user-initiated closes are turned into hiding. Other close reasons, and closes after an
    ''' explicit exit, go through to the base handler.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.UserClosing AndAlso Not _encerrandoAplicacao AndAlso _
           _settings IsNot Nothing AndAlso _settings.MinimizarParaBandeja Then
            e.Cancel = True
            Me.Hide()
            MonitorNotificationService.Notificar(_notifyIcon, "VALDANOR Monitor NF-e", "A aplicacao continua em execucao na bandeja.", False)
            Return
        End If

        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' Stops and disposes the timer so no tick runs on a closed form. The icon is hidden before
    ''' disposal so it leaves the tray area.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If _monitorTimer IsNot Nothing Then
            _monitorTimer.Stop()
            _monitorTimer.Dispose()
        End If
        If _notifyIcon IsNot Nothing Then
            _notifyIcon.Visible = False
            _notifyIcon.Dispose()
        End If
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Asks the service to organize the files already in the selected CNPJ's download folder. Does
    ''' nothing when no CNPJ is selected.
    ''' </summary>
    Private Sub OrganizarDownloadsExistentes()
        If Not PossuiCnpjSelecionado() Then Return
        Dim config = CriarConfig(_settings.ObterDestinatarioSelecionado().Cnpj)
        _danfeService.OrganizarArquivosExistentes(config.DiretorioDownload)
    End Sub

    ''' <summary>
    ''' Deletes *.html files directly inside the base folder's Danfe subfolder. The folder itself is
    ''' removed only when nothing else is left, and subfolders are never touched.
    ''' </summary>
    Private Sub LimparDiretoriosObsoletos()
        If Not PossuiCnpjSelecionado() Then Return

        Dim config = CriarConfig(_settings.ObterDestinatarioSelecionado().Cnpj)
        Dim pastaDanfe = IO.Path.Combine(config.DiretorioBase, "Danfe")

        Try
            If IO.Directory.Exists(pastaDanfe) Then
                Dim arquivos = IO.Directory.GetFiles(pastaDanfe, "*.html", IO.SearchOption.TopDirectoryOnly)
                For Each arquivo In arquivos
                    IO.File.Delete(arquivo)
                Next

                If Not IO.Directory.EnumerateFileSystemEntries(pastaDanfe).Any() Then
                    IO.Directory.Delete(pastaDanfe, False)
                End If
            End If
        Catch
            ' Ignora limpeza de itens legados para nao impedir a inicializacao da tela.
        End Try
    End Sub

    ''' <summary>
    ''' Minimum dates show as "Sem consulta" through FormatarDataMonitor, and the NSU is shown as
    ''' stored.
    ''' </summary>
    Private Sub AtualizarIndicadores(estado As MonitorState)
        LblUltimaConsultaValor.Text = FormatarDataMonitor(estado.UltimaConsultaEm)
        LblProximaConsultaValor.Text = FormatarDataMonitor(estado.ProximaConsultaPermitidaEm)
        LblUltimoNsuValor.Text = estado.UltimoNsu
    End Sub

    ''' <summary>
    ''' Replaces the whole status box. Only AplicarStatusLicenca merges new text with what is
    ''' already there.
    ''' </summary>
    Private Sub AtualizarStatus(mensagem As String)
        TxtResultado.Text = mensagem
    End Sub

    ''' <summary>
    ''' Falls back to CurrentStatus when no status has been fetched yet. It then rewrites the status
    ''' text and sets which buttons are enabled.
    ''' </summary>
    Private Sub AplicarStatusLicenca()
        If _licencaStatus Is Nothing Then
            _licencaStatus = XWMonitorLicenseContext.CurrentStatus
        End If

        Dim licencaTexto = String.Format(
            "Licenca: {0}. Dias restantes: {1}. {2}",
            _licencaStatus.StatusText,
            _licencaStatus.DaysRemaining,
            _licencaStatus.Message)

        ' A call prepends the license line to whatever the box already holds, unless that same
        ' line already heads it.
        If String.IsNullOrWhiteSpace(TxtResultado.Text) Then
            AtualizarStatus(licencaTexto)
        ElseIf Not TxtResultado.Text.StartsWith(licencaTexto, StringComparison.Ordinal) Then
            AtualizarStatus(licencaTexto & Environment.NewLine & TxtResultado.Text)
        End If

        ' Query, open XML, DANFE and explorer need both a usable license and a CNPJ. Search, list
        ' refresh, certificate test, notices and certificates need only a CNPJ. Parameters and
        ' Destinatario stay available so a first CNPJ can be registered.
        Dim permitirOperacoes = _licencaStatus.IsUsable AndAlso PossuiCnpjSelecionado()
        BtnConsultarSefaz.Enabled = permitirOperacoes
        BtnTestarCertificado.Enabled = PossuiCnpjSelecionado()
        BtnPesquisar.Enabled = PossuiCnpjSelecionado()
        BtnNovaPesquisa.Enabled = PossuiCnpjSelecionado()
        BtnAtualizarListaXml.Enabled = PossuiCnpjSelecionado()
        BtnAbrirXml.Enabled = permitirOperacoes
        BtnVisualizarDanfe.Enabled = permitirOperacoes
        BtnImprimirDanfe.Enabled = permitirOperacoes
        MenuExploradorXmls.Enabled = permitirOperacoes
        MenuQuadroAvisos.Enabled = PossuiCnpjSelecionado()
        MenuCertificados.Enabled = PossuiCnpjSelecionado()
    End Sub

    ''' <summary>
    ''' Refreshes the license on every call instead of trusting the cached field. The block message
    ''' includes the license's own reason.
    ''' </summary>
    Private Function ValidarLicencaParaOperacao() As Boolean
        _licencaStatus = XWMonitorLicenseContext.Refresh()
        AplicarStatusLicenca()

        If _licencaStatus.IsUsable Then
            Return True
        End If

        MessageBox.Show(
            "A operacao foi bloqueada pelo status da licenca." & Environment.NewLine & _licencaStatus.Message,
            "Licenca",
            MessageBoxButtons.OK,
            MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' DateTimeOffset.MinValue stands for never queried. Any other value is shown in local time,
    ''' for example "05/03/2024 14:07:09".
    ''' </summary>
    Friend Shared Function FormatarDataMonitor(valor As DateTimeOffset) As String
        If valor = DateTimeOffset.MinValue Then
            Return "Sem consulta"
        End If

        Return valor.LocalDateTime.ToString("dd/MM/yyyy HH:mm:ss")
    End Function

    ''' <summary>
    ''' Keeps only the digits, so "12.345.678/0001-00" becomes "12345678000100".
    ''' </summary>
    Private Function ObterCnpjDaTela() As String
        Return New String(TxtCnpjFiltro.Text.Where(Function(ch) Char.IsDigit(ch)).ToArray())
    End Function

    ''' <summary>
    ''' Requires an exact match against a registered Cnpj. The CNPJ is then selected and saved to
    ''' disk before the query runs, so the choice persists across restarts.
    ''' </summary>
    Private Sub SalvarCnpjAtual(cnpj As String)
        If _settings.Destinatarios.FirstOrDefault(Function(item) item.Cnpj = cnpj) Is Nothing Then
            Throw New ApplicationException("O CNPJ informado nao esta cadastrado como destinatario.")
        End If

        _settings.SelecionarCnpj(cnpj)
        _settingsStore.Save(_settings)
        LblCnpjCabecalhoValor.Text = cnpj
    End Sub

    ''' <summary>
    ''' Builds a fresh config on every call, so saved settings take effect on the next query. It
    ''' throws when the normalized CNPJ is blank, copies the matching destinatario's thumbprint,
    ''' converts the minute settings to TimeSpans and copies the proxy fields.
    ''' </summary>
    Private Function CriarConfig(cnpjAtual As String) As MonitorConfig
        If String.IsNullOrWhiteSpace(MonitorAppSettings.NormalizarCnpj(cnpjAtual)) Then
            Throw New ApplicationException("Cadastre e selecione um CNPJ antes de preparar pastas ou consultar documentos.")
        End If

        Dim baseDirectory = MonitorAppSettingsStore.ObterDiretorioBaseEfetivo(_settings)
        Dim config = MonitorConfig.CreateDefault(cnpjAtual, baseDirectory)
        Dim destinatarioAtual = _settings.Destinatarios.FirstOrDefault(Function(item) item.Cnpj = config.Cnpj)
        If destinatarioAtual IsNot Nothing Then
            config.CertificadoThumbprint = destinatarioAtual.CertificadoThumbprint
        End If
        config.IntervaloComNovidade = TimeSpan.FromMinutes(_settings.IntervaloComNovidadeMinutos)
        config.IntervaloSemNovidade = TimeSpan.FromMinutes(_settings.IntervaloSemNovidadeMinutos)
        config.IntervaloErro = TimeSpan.FromMinutes(_settings.IntervaloErroMinutos)
        config.ProxyServidor = _settings.ProxyServidor
        config.ProxyPorta = _settings.ProxyPorta
        config.ProxyUsuario = _settings.ProxyUsuario
        config.ProxySenha = _settings.ProxySenha
        Return config
    End Function

    ''' <summary>
    ''' The manual lines are joined with Environment.NewLine into a single text for the message box.
    ''' </summary>
    Private Function MontarTextoManualUsuario() As String
        Dim linhas = New String() {
            "VALDANOR Monitor NF-e - Manual rapido",
            "",
            "1. Cadastro de destinatario/CNPJ: acesse Sistema > Destinatario, informe CNPJ, razao social e UF, salve e selecione o CNPJ.",
            "2. Certificado digital: acesse Sistema > Certificados e vincule um certificado instalado ao CNPJ selecionado. Sem vinculo, o sistema tenta escolher automaticamente um certificado correspondente.",
            "3. Parametros: acesse Sistema > Parametros para configurar pasta base, proxy, intervalos, monitor automatico, notificacao audivel, bandeja e inicializacao com Windows.",
            "4. Consulta e monitoramento: use Consultar NF-e para consulta manual. Com monitor automatico ativo, a aplicacao consulta respeitando a janela oficial de espera.",
            "5. DANFE: selecione um XML de NF-e/NFC-e e use Visualizar DANFE ou Imprimir DANFE.",
            "6. XML: use Abrir XML para abrir o arquivo selecionado ou Gerenciar XML/DANFE > Explorador de XMLs para navegar pelos arquivos baixados.",
            "7. Quadro de avisos: use Sistema > Quadro de Avisos para ver resumo operacional do CNPJ selecionado.",
            "8. Licenca: use Sistema > Licenca para consultar trial, dias restantes e status da licenca anual.",
            "9. Iniciar com Windows: habilite em Sistema > Parametros para registrar a inicializacao no usuario atual do Windows.",
            "10. Bandeja do sistema: ao minimizar ou fechar com a opcao ativa, a aplicacao permanece na bandeja. Use duplo clique ou o menu da bandeja para abrir, consultar agora ou sair.",
            "",
            "Suporte: suporte@empresa.example"}

        Return String.Join(Environment.NewLine, linhas)
    End Function

    Private Sub MenuPrincipal_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles MenuPrincipal.ItemClicked

    End Sub
End Class
