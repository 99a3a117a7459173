<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.MenuPrincipal = New System.Windows.Forms.MenuStrip()
        Me.MenuConsulta = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuExploradorXmls = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSair = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSistema = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuQuadroAvisos = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuCertificados = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuParametros = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuDestinatario = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuLicenca = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuAjuda = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuManualUsuario = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSuporte = New System.Windows.Forms.ToolStripMenuItem()
        Me.LblVersao = New System.Windows.Forms.Label()
        Me.LblRazaoSocialTitulo = New System.Windows.Forms.Label()
        Me.LblRazaoSocialValor = New System.Windows.Forms.Label()
        Me.LblCnpjCabecalhoTitulo = New System.Windows.Forms.Label()
        Me.LblCnpjCabecalhoValor = New System.Windows.Forms.Label()
        Me.GrpFiltros = New System.Windows.Forms.GroupBox()
        Me.BtnTestarCertificado = New System.Windows.Forms.Button()
        Me.BtnConsultarSefaz = New System.Windows.Forms.Button()
        Me.BtnNovaPesquisa = New System.Windows.Forms.Button()
        Me.BtnPesquisar = New System.Windows.Forms.Button()
        Me.CmbSituacaoNFe = New System.Windows.Forms.ComboBox()
        Me.TxtChaveAcesso = New System.Windows.Forms.TextBox()
        Me.TxtNumeroFinal = New System.Windows.Forms.TextBox()
        Me.TxtNumeroInicial = New System.Windows.Forms.TextBox()
        Me.TxtSerie = New System.Windows.Forms.TextBox()
        Me.TxtPeriodoFinal = New System.Windows.Forms.TextBox()
        Me.TxtPeriodoInicial = New System.Windows.Forms.TextBox()
        Me.TxtCnpjFiltro = New System.Windows.Forms.TextBox()
        Me.LblChave = New System.Windows.Forms.Label()
        Me.LblNumero = New System.Windows.Forms.Label()
        Me.LblSerie = New System.Windows.Forms.Label()
        Me.LblSituacao = New System.Windows.Forms.Label()
        Me.LblPeriodo = New System.Windows.Forms.Label()
        Me.LblCnpjFiltro = New System.Windows.Forms.Label()
        Me.LblModoOperacao = New System.Windows.Forms.Label()
        Me.LblUltimaConsultaTitulo = New System.Windows.Forms.Label()
        Me.LblUltimaConsultaValor = New System.Windows.Forms.Label()
        Me.LblProximaConsultaTitulo = New System.Windows.Forms.Label()
        Me.LblProximaConsultaValor = New System.Windows.Forms.Label()
        Me.LblUltimoNsuTitulo = New System.Windows.Forms.Label()
        Me.LblUltimoNsuValor = New System.Windows.Forms.Label()
        Me.LblXmlTitulo = New System.Windows.Forms.Label()
        Me.CmbXmls = New System.Windows.Forms.ComboBox()
        Me.GridDocumentos = New System.Windows.Forms.DataGridView()
        Me.BtnVisualizarDanfe = New System.Windows.Forms.Button()
        Me.BtnImprimirDanfe = New System.Windows.Forms.Button()
        Me.BtnAbrirXml = New System.Windows.Forms.Button()
        Me.BtnAtualizarListaXml = New System.Windows.Forms.Button()
        Me.LblCertificadoTitulo = New System.Windows.Forms.Label()
        Me.LblCertificadoStatus = New System.Windows.Forms.Label()
        Me.LblResultadoTitulo = New System.Windows.Forms.Label()
        Me.TxtResultado = New System.Windows.Forms.TextBox()
        Me.MenuPrincipal.SuspendLayout()
        Me.GrpFiltros.SuspendLayout()
        CType(Me.GridDocumentos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuPrincipal
        '
        Me.MenuPrincipal.BackColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(231, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.MenuPrincipal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.MenuPrincipal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuConsulta, Me.MenuSistema, Me.MenuAjuda})
        Me.MenuPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.MenuPrincipal.Name = "MenuPrincipal"
        Me.MenuPrincipal.Size = New System.Drawing.Size(1280, 24)
        Me.MenuPrincipal.TabIndex = 0
        Me.MenuPrincipal.Text = "MenuStrip1"
        '
        'MenuConsulta
        '
        Me.MenuConsulta.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuExploradorXmls, Me.MenuSair})
        Me.MenuConsulta.Name = "MenuConsulta"
        Me.MenuConsulta.Size = New System.Drawing.Size(138, 20)
        Me.MenuConsulta.Text = "Gerenciar XML/DANFE"
        '
        'MenuExploradorXmls
        '
        Me.MenuExploradorXmls.Name = "MenuExploradorXmls"
        Me.MenuExploradorXmls.Size = New System.Drawing.Size(179, 22)
        Me.MenuExploradorXmls.Text = "Explorador de XMLs"
        '
        'MenuSair
        '
        Me.MenuSair.Name = "MenuSair"
        Me.MenuSair.Size = New System.Drawing.Size(179, 22)
        Me.MenuSair.Text = "Sair"
        '
        'MenuSistema
        '
        Me.MenuSistema.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuQuadroAvisos, Me.MenuCertificados, Me.MenuParametros, Me.MenuDestinatario, Me.MenuLicenca})
        Me.MenuSistema.Name = "MenuSistema"
        Me.MenuSistema.Size = New System.Drawing.Size(60, 20)
        Me.MenuSistema.Text = "Sistema"
        '
        'MenuQuadroAvisos
        '
        Me.MenuQuadroAvisos.Name = "MenuQuadroAvisos"
        Me.MenuQuadroAvisos.Size = New System.Drawing.Size(180, 22)
        Me.MenuQuadroAvisos.Text = "Quadro de Avisos"
        '
        'MenuCertificados
        '
        Me.MenuCertificados.Name = "MenuCertificados"
        Me.MenuCertificados.Size = New System.Drawing.Size(180, 22)
        Me.MenuCertificados.Text = "Certificados"
        '
        'MenuParametros
        '
        Me.MenuParametros.Name = "MenuParametros"
        Me.MenuParametros.Size = New System.Drawing.Size(180, 22)
        Me.MenuParametros.Text = "Parametros"
        '
        'MenuDestinatario
        '
        Me.MenuDestinatario.Name = "MenuDestinatario"
        Me.MenuDestinatario.Size = New System.Drawing.Size(180, 22)
        Me.MenuDestinatario.Text = "Destinatario"
        '
        'MenuLicenca
        '
        Me.MenuLicenca.Name = "MenuLicenca"
        Me.MenuLicenca.Size = New System.Drawing.Size(180, 22)
        Me.MenuLicenca.Text = "Licenca"
        '
        'MenuAjuda
        '
        Me.MenuAjuda.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuManualUsuario, Me.MenuSuporte})
        Me.MenuAjuda.Name = "MenuAjuda"
        Me.MenuAjuda.Size = New System.Drawing.Size(50, 20)
        Me.MenuAjuda.Text = "Ajuda"
        '
        'MenuManualUsuario
        '
        Me.MenuManualUsuario.Name = "MenuManualUsuario"
        Me.MenuManualUsuario.Size = New System.Drawing.Size(180, 22)
        Me.MenuManualUsuario.Text = "Manual do Usuario"
        '
        'MenuSuporte
        '
        Me.MenuSuporte.Name = "MenuSuporte"
        Me.MenuSuporte.Size = New System.Drawing.Size(180, 22)
        Me.MenuSuporte.Text = "Suporte"
        '
        'LblVersao
        '
        Me.LblVersao.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblVersao.AutoSize = True
        Me.LblVersao.Location = New System.Drawing.Point(1146, 36)
        Me.LblVersao.Name = "LblVersao"
        Me.LblVersao.Size = New System.Drawing.Size(52, 13)
        Me.LblVersao.TabIndex = 1
        Me.LblVersao.Text = "Versao ---"
        '
        'LblRazaoSocialTitulo
        '
        Me.LblRazaoSocialTitulo.AutoSize = True
        Me.LblRazaoSocialTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblRazaoSocialTitulo.ForeColor = System.Drawing.Color.Blue
        Me.LblRazaoSocialTitulo.Location = New System.Drawing.Point(12, 36)
        Me.LblRazaoSocialTitulo.Name = "LblRazaoSocialTitulo"
        Me.LblRazaoSocialTitulo.Size = New System.Drawing.Size(86, 13)
        Me.LblRazaoSocialTitulo.TabIndex = 2
        Me.LblRazaoSocialTitulo.Text = "Razao Social:"
        '
        'LblRazaoSocialValor
        '
        Me.LblRazaoSocialValor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblRazaoSocialValor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblRazaoSocialValor.Location = New System.Drawing.Point(94, 31)
        Me.LblRazaoSocialValor.Name = "LblRazaoSocialValor"
        Me.LblRazaoSocialValor.Size = New System.Drawing.Size(510, 23)
        Me.LblRazaoSocialValor.TabIndex = 3
        Me.LblRazaoSocialValor.Text = "-"
        Me.LblRazaoSocialValor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblCnpjCabecalhoTitulo
        '
        Me.LblCnpjCabecalhoTitulo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblCnpjCabecalhoTitulo.AutoSize = True
        Me.LblCnpjCabecalhoTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCnpjCabecalhoTitulo.ForeColor = System.Drawing.Color.Blue
        Me.LblCnpjCabecalhoTitulo.Location = New System.Drawing.Point(622, 36)
        Me.LblCnpjCabecalhoTitulo.Name = "LblCnpjCabecalhoTitulo"
        Me.LblCnpjCabecalhoTitulo.Size = New System.Drawing.Size(42, 13)
        Me.LblCnpjCabecalhoTitulo.TabIndex = 4
        Me.LblCnpjCabecalhoTitulo.Text = "CNPJ:"
        '
        'LblCnpjCabecalhoValor
        '
        Me.LblCnpjCabecalhoValor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblCnpjCabecalhoValor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblCnpjCabecalhoValor.Location = New System.Drawing.Point(666, 31)
        Me.LblCnpjCabecalhoValor.Name = "LblCnpjCabecalhoValor"
        Me.LblCnpjCabecalhoValor.Size = New System.Drawing.Size(180, 23)
        Me.LblCnpjCabecalhoValor.TabIndex = 5
        Me.LblCnpjCabecalhoValor.Text = "-"
        Me.LblCnpjCabecalhoValor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GrpFiltros
        '
        Me.GrpFiltros.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrpFiltros.Controls.Add(Me.BtnTestarCertificado)
        Me.GrpFiltros.Controls.Add(Me.BtnConsultarSefaz)
        Me.GrpFiltros.Controls.Add(Me.BtnNovaPesquisa)
        Me.GrpFiltros.Controls.Add(Me.BtnPesquisar)
        Me.GrpFiltros.Controls.Add(Me.CmbSituacaoNFe)
        Me.GrpFiltros.Controls.Add(Me.TxtChaveAcesso)
        Me.GrpFiltros.Controls.Add(Me.TxtNumeroFinal)
        Me.GrpFiltros.Controls.Add(Me.TxtNumeroInicial)
        Me.GrpFiltros.Controls.Add(Me.TxtSerie)
        Me.GrpFiltros.Controls.Add(Me.TxtPeriodoFinal)
        Me.GrpFiltros.Controls.Add(Me.TxtPeriodoInicial)
        Me.GrpFiltros.Controls.Add(Me.TxtCnpjFiltro)
        Me.GrpFiltros.Controls.Add(Me.LblChave)
        Me.GrpFiltros.Controls.Add(Me.LblNumero)
        Me.GrpFiltros.Controls.Add(Me.LblSerie)
        Me.GrpFiltros.Controls.Add(Me.LblSituacao)
        Me.GrpFiltros.Controls.Add(Me.LblPeriodo)
        Me.GrpFiltros.Controls.Add(Me.LblCnpjFiltro)
        Me.GrpFiltros.Location = New System.Drawing.Point(15, 66)
        Me.GrpFiltros.Name = "GrpFiltros"
        Me.GrpFiltros.Size = New System.Drawing.Size(1249, 122)
        Me.GrpFiltros.TabIndex = 6
        Me.GrpFiltros.TabStop = False
        Me.GrpFiltros.Text = "Gerenciamento de Notas Destinadas"
        '
        'BtnTestarCertificado
        '
        Me.BtnTestarCertificado.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnTestarCertificado.Location = New System.Drawing.Point(1124, 78)
        Me.BtnTestarCertificado.Name = "BtnTestarCertificado"
        Me.BtnTestarCertificado.Size = New System.Drawing.Size(106, 28)
        Me.BtnTestarCertificado.TabIndex = 17
        Me.BtnTestarCertificado.Text = "Testar certificado"
        Me.BtnTestarCertificado.UseVisualStyleBackColor = True
        '
        'BtnConsultarSefaz
        '
        Me.BtnConsultarSefaz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnConsultarSefaz.Location = New System.Drawing.Point(1004, 78)
        Me.BtnConsultarSefaz.Name = "BtnConsultarSefaz"
        Me.BtnConsultarSefaz.Size = New System.Drawing.Size(106, 28)
        Me.BtnConsultarSefaz.TabIndex = 16
        Me.BtnConsultarSefaz.Text = "Consultar NF-e"
        Me.BtnConsultarSefaz.UseVisualStyleBackColor = True
        '
        'BtnNovaPesquisa
        '
        Me.BtnNovaPesquisa.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnNovaPesquisa.Location = New System.Drawing.Point(885, 78)
        Me.BtnNovaPesquisa.Name = "BtnNovaPesquisa"
        Me.BtnNovaPesquisa.Size = New System.Drawing.Size(106, 28)
        Me.BtnNovaPesquisa.TabIndex = 15
        Me.BtnNovaPesquisa.Text = "Nova Pesquisa"
        Me.BtnNovaPesquisa.UseVisualStyleBackColor = True
        '
        'BtnPesquisar
        '
        Me.BtnPesquisar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnPesquisar.Location = New System.Drawing.Point(765, 78)
        Me.BtnPesquisar.Name = "BtnPesquisar"
        Me.BtnPesquisar.Size = New System.Drawing.Size(106, 28)
        Me.BtnPesquisar.TabIndex = 14
        Me.BtnPesquisar.Text = "Pesquisar"
        Me.BtnPesquisar.UseVisualStyleBackColor = True
        '
        'CmbSituacaoNFe
        '
        Me.CmbSituacaoNFe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSituacaoNFe.FormattingEnabled = True
        Me.CmbSituacaoNFe.Location = New System.Drawing.Point(416, 24)
        Me.CmbSituacaoNFe.Name = "CmbSituacaoNFe"
        Me.CmbSituacaoNFe.Size = New System.Drawing.Size(177, 21)
        Me.CmbSituacaoNFe.TabIndex = 13
        '
        'TxtChaveAcesso
        '
        Me.TxtChaveAcesso.Location = New System.Drawing.Point(111, 52)
        Me.TxtChaveAcesso.Name = "TxtChaveAcesso"
        Me.TxtChaveAcesso.Size = New System.Drawing.Size(482, 20)
        Me.TxtChaveAcesso.TabIndex = 12
        '
        'TxtNumeroFinal
        '
        Me.TxtNumeroFinal.Location = New System.Drawing.Point(693, 24)
        Me.TxtNumeroFinal.Name = "TxtNumeroFinal"
        Me.TxtNumeroFinal.Size = New System.Drawing.Size(77, 20)
        Me.TxtNumeroFinal.TabIndex = 11
        '
        'TxtNumeroInicial
        '
        Me.TxtNumeroInicial.Location = New System.Drawing.Point(610, 24)
        Me.TxtNumeroInicial.Name = "TxtNumeroInicial"
        Me.TxtNumeroInicial.Size = New System.Drawing.Size(60, 20)
        Me.TxtNumeroInicial.TabIndex = 10
        '
        'TxtSerie
        '
        Me.TxtSerie.Location = New System.Drawing.Point(111, 24)
        Me.TxtSerie.Name = "TxtSerie"
        Me.TxtSerie.Size = New System.Drawing.Size(58, 20)
        Me.TxtSerie.TabIndex = 9
        '
        'TxtPeriodoFinal
        '
        Me.TxtPeriodoFinal.Location = New System.Drawing.Point(326, 24)
        Me.TxtPeriodoFinal.Name = "TxtPeriodoFinal"
        Me.TxtPeriodoFinal.Size = New System.Drawing.Size(67, 20)
        Me.TxtPeriodoFinal.TabIndex = 8
        '
        'TxtPeriodoInicial
        '
        Me.TxtPeriodoInicial.Location = New System.Drawing.Point(239, 24)
        Me.TxtPeriodoInicial.Name = "TxtPeriodoInicial"
        Me.TxtPeriodoInicial.Size = New System.Drawing.Size(67, 20)
        Me.TxtPeriodoInicial.TabIndex = 7
        '
        'TxtCnpjFiltro
        '
        Me.TxtCnpjFiltro.Location = New System.Drawing.Point(693, 52)
        Me.TxtCnpjFiltro.Name = "TxtCnpjFiltro"
        Me.TxtCnpjFiltro.Size = New System.Drawing.Size(195, 20)
        Me.TxtCnpjFiltro.TabIndex = 6
        '
        'LblChave
        '
        Me.LblChave.AutoSize = True
        Me.LblChave.Location = New System.Drawing.Point(12, 55)
        Me.LblChave.Name = "LblChave"
        Me.LblChave.Size = New System.Drawing.Size(91, 13)
        Me.LblChave.TabIndex = 5
        Me.LblChave.Text = "Chave de Acesso"
        '
        'LblNumero
        '
        Me.LblNumero.AutoSize = True
        Me.LblNumero.Location = New System.Drawing.Point(554, 27)
        Me.LblNumero.Name = "LblNumero"
        Me.LblNumero.Size = New System.Drawing.Size(44, 13)
        Me.LblNumero.TabIndex = 4
        Me.LblNumero.Text = "Numero"
        '
        'LblSerie
        '
        Me.LblSerie.AutoSize = True
        Me.LblSerie.Location = New System.Drawing.Point(12, 27)
        Me.LblSerie.Name = "LblSerie"
        Me.LblSerie.Size = New System.Drawing.Size(31, 13)
        Me.LblSerie.TabIndex = 3
        Me.LblSerie.Text = "Serie"
        '
        'LblSituacao
        '
        Me.LblSituacao.AutoSize = True
        Me.LblSituacao.Location = New System.Drawing.Point(348, 27)
        Me.LblSituacao.Name = "LblSituacao"
        Me.LblSituacao.Size = New System.Drawing.Size(49, 13)
        Me.LblSituacao.TabIndex = 2
        Me.LblSituacao.Text = "Situacao"
        '
        'LblPeriodo
        '
        Me.LblPeriodo.AutoSize = True
        Me.LblPeriodo.Location = New System.Drawing.Point(181, 27)
        Me.LblPeriodo.Name = "LblPeriodo"
        Me.LblPeriodo.Size = New System.Drawing.Size(43, 13)
        Me.LblPeriodo.TabIndex = 1
        Me.LblPeriodo.Text = "Periodo"
        '
        'LblCnpjFiltro
        '
        Me.LblCnpjFiltro.AutoSize = True
        Me.LblCnpjFiltro.Location = New System.Drawing.Point(611, 55)
        Me.LblCnpjFiltro.Name = "LblCnpjFiltro"
        Me.LblCnpjFiltro.Size = New System.Drawing.Size(34, 13)
        Me.LblCnpjFiltro.TabIndex = 0
        Me.LblCnpjFiltro.Text = "CNPJ"
        '
        'LblModoOperacao
        '
        Me.LblModoOperacao.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblModoOperacao.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblModoOperacao.Location = New System.Drawing.Point(15, 195)
        Me.LblModoOperacao.Name = "LblModoOperacao"
        Me.LblModoOperacao.Size = New System.Drawing.Size(1249, 32)
        Me.LblModoOperacao.TabIndex = 7
        Me.LblModoOperacao.Text = "-"
        Me.LblModoOperacao.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblUltimaConsultaTitulo
        '
        Me.LblUltimaConsultaTitulo.AutoSize = True
        Me.LblUltimaConsultaTitulo.Location = New System.Drawing.Point(14, 239)
        Me.LblUltimaConsultaTitulo.Name = "LblUltimaConsultaTitulo"
        Me.LblUltimaConsultaTitulo.Size = New System.Drawing.Size(79, 13)
        Me.LblUltimaConsultaTitulo.TabIndex = 8
        Me.LblUltimaConsultaTitulo.Text = "Ultima consulta"
        '
        'LblUltimaConsultaValor
        '
        Me.LblUltimaConsultaValor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblUltimaConsultaValor.Location = New System.Drawing.Point(17, 256)
        Me.LblUltimaConsultaValor.Name = "LblUltimaConsultaValor"
        Me.LblUltimaConsultaValor.Size = New System.Drawing.Size(205, 22)
        Me.LblUltimaConsultaValor.TabIndex = 9
        Me.LblUltimaConsultaValor.Text = "Sem consulta"
        Me.LblUltimaConsultaValor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblProximaConsultaTitulo
        '
        Me.LblProximaConsultaTitulo.AutoSize = True
        Me.LblProximaConsultaTitulo.Location = New System.Drawing.Point(240, 239)
        Me.LblProximaConsultaTitulo.Name = "LblProximaConsultaTitulo"
        Me.LblProximaConsultaTitulo.Size = New System.Drawing.Size(109, 13)
        Me.LblProximaConsultaTitulo.TabIndex = 10
        Me.LblProximaConsultaTitulo.Text = "Proxima consulta livre"
        '
        'LblProximaConsultaValor
        '
        Me.LblProximaConsultaValor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblProximaConsultaValor.Location = New System.Drawing.Point(243, 256)
        Me.LblProximaConsultaValor.Name = "LblProximaConsultaValor"
        Me.LblProximaConsultaValor.Size = New System.Drawing.Size(205, 22)
        Me.LblProximaConsultaValor.TabIndex = 11
        Me.LblProximaConsultaValor.Text = "Sem consulta"
        Me.LblProximaConsultaValor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblUltimoNsuTitulo
        '
        Me.LblUltimoNsuTitulo.AutoSize = True
        Me.LblUltimoNsuTitulo.Location = New System.Drawing.Point(468, 239)
        Me.LblUltimoNsuTitulo.Name = "LblUltimoNsuTitulo"
        Me.LblUltimoNsuTitulo.Size = New System.Drawing.Size(62, 13)
        Me.LblUltimoNsuTitulo.TabIndex = 12
        Me.LblUltimoNsuTitulo.Text = "Ultimo NSU"
        '
        'LblUltimoNsuValor
        '
        Me.LblUltimoNsuValor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblUltimoNsuValor.Location = New System.Drawing.Point(471, 256)
        Me.LblUltimoNsuValor.Name = "LblUltimoNsuValor"
        Me.LblUltimoNsuValor.Size = New System.Drawing.Size(189, 22)
        Me.LblUltimoNsuValor.TabIndex = 13
        Me.LblUltimoNsuValor.Text = "000000000000000"
        Me.LblUltimoNsuValor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblXmlTitulo
        '
        Me.LblXmlTitulo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblXmlTitulo.AutoSize = True
        Me.LblXmlTitulo.Location = New System.Drawing.Point(682, 239)
        Me.LblXmlTitulo.Name = "LblXmlTitulo"
        Me.LblXmlTitulo.Size = New System.Drawing.Size(79, 13)
        Me.LblXmlTitulo.TabIndex = 14
        Me.LblXmlTitulo.Text = "XMLs baixados"
        '
        'CmbXmls
        '
        Me.CmbXmls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmbXmls.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbXmls.FormattingEnabled = True
        Me.CmbXmls.Location = New System.Drawing.Point(685, 256)
        Me.CmbXmls.Name = "CmbXmls"
        Me.CmbXmls.Size = New System.Drawing.Size(579, 21)
        Me.CmbXmls.TabIndex = 15
        '
        'GridDocumentos
        '
        Me.GridDocumentos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridDocumentos.AllowUserToAddRows = False
        Me.GridDocumentos.AllowUserToDeleteRows = False
        Me.GridDocumentos.BackgroundColor = System.Drawing.Color.White
        Me.GridDocumentos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridDocumentos.Location = New System.Drawing.Point(17, 289)
        Me.GridDocumentos.MultiSelect = False
        Me.GridDocumentos.Name = "GridDocumentos"
        Me.GridDocumentos.ReadOnly = True
        Me.GridDocumentos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GridDocumentos.Size = New System.Drawing.Size(1247, 276)
        Me.GridDocumentos.TabIndex = 16
        '
        'BtnVisualizarDanfe
        '
        Me.BtnVisualizarDanfe.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnVisualizarDanfe.Location = New System.Drawing.Point(17, 575)
        Me.BtnVisualizarDanfe.Name = "BtnVisualizarDanfe"
        Me.BtnVisualizarDanfe.Size = New System.Drawing.Size(120, 28)
        Me.BtnVisualizarDanfe.TabIndex = 17
        Me.BtnVisualizarDanfe.Text = "Visualizar DANFE"
        Me.BtnVisualizarDanfe.UseVisualStyleBackColor = True
        '
        'BtnImprimirDanfe
        '
        Me.BtnImprimirDanfe.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnImprimirDanfe.Location = New System.Drawing.Point(143, 575)
        Me.BtnImprimirDanfe.Name = "BtnImprimirDanfe"
        Me.BtnImprimirDanfe.Size = New System.Drawing.Size(120, 28)
        Me.BtnImprimirDanfe.TabIndex = 18
        Me.BtnImprimirDanfe.Text = "Imprimir DANFE"
        Me.BtnImprimirDanfe.UseVisualStyleBackColor = True
        '
        'BtnAbrirXml
        '
        Me.BtnAbrirXml.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnAbrirXml.Location = New System.Drawing.Point(269, 575)
        Me.BtnAbrirXml.Name = "BtnAbrirXml"
        Me.BtnAbrirXml.Size = New System.Drawing.Size(110, 28)
        Me.BtnAbrirXml.TabIndex = 19
        Me.BtnAbrirXml.Text = "Abrir XML"
        Me.BtnAbrirXml.UseVisualStyleBackColor = True
        '
        'BtnAtualizarListaXml
        '
        Me.BtnAtualizarListaXml.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnAtualizarListaXml.Location = New System.Drawing.Point(385, 575)
        Me.BtnAtualizarListaXml.Name = "BtnAtualizarListaXml"
        Me.BtnAtualizarListaXml.Size = New System.Drawing.Size(130, 28)
        Me.BtnAtualizarListaXml.TabIndex = 20
        Me.BtnAtualizarListaXml.Text = "Atualizar lista XML"
        Me.BtnAtualizarListaXml.UseVisualStyleBackColor = True
        '
        'LblCertificadoTitulo
        '
        Me.LblCertificadoTitulo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblCertificadoTitulo.AutoSize = True
        Me.LblCertificadoTitulo.Location = New System.Drawing.Point(529, 581)
        Me.LblCertificadoTitulo.Name = "LblCertificadoTitulo"
        Me.LblCertificadoTitulo.Size = New System.Drawing.Size(104, 13)
        Me.LblCertificadoTitulo.TabIndex = 21
        Me.LblCertificadoTitulo.Text = "Status do certificado"
        '
        'LblCertificadoStatus
        '
        Me.LblCertificadoStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblCertificadoStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblCertificadoStatus.Location = New System.Drawing.Point(639, 575)
        Me.LblCertificadoStatus.Name = "LblCertificadoStatus"
        Me.LblCertificadoStatus.Size = New System.Drawing.Size(625, 28)
        Me.LblCertificadoStatus.TabIndex = 22
        Me.LblCertificadoStatus.Text = "Nao testado."
        Me.LblCertificadoStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblResultadoTitulo
        '
        Me.LblResultadoTitulo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblResultadoTitulo.AutoSize = True
        Me.LblResultadoTitulo.Location = New System.Drawing.Point(14, 614)
        Me.LblResultadoTitulo.Name = "LblResultadoTitulo"
        Me.LblResultadoTitulo.Size = New System.Drawing.Size(55, 13)
        Me.LblResultadoTitulo.TabIndex = 23
        Me.LblResultadoTitulo.Text = "Resultado"
        '
        'TxtResultado
        '
        Me.TxtResultado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtResultado.Location = New System.Drawing.Point(17, 631)
        Me.TxtResultado.Multiline = True
        Me.TxtResultado.Name = "TxtResultado"
        Me.TxtResultado.ReadOnly = True
        Me.TxtResultado.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtResultado.Size = New System.Drawing.Size(1247, 78)
        Me.TxtResultado.TabIndex = 24
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(218, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1280, 721)
        Me.Controls.Add(Me.TxtResultado)
        Me.Controls.Add(Me.LblResultadoTitulo)
        Me.Controls.Add(Me.LblCertificadoStatus)
        Me.Controls.Add(Me.LblCertificadoTitulo)
        Me.Controls.Add(Me.BtnAtualizarListaXml)
        Me.Controls.Add(Me.BtnAbrirXml)
        Me.Controls.Add(Me.BtnImprimirDanfe)
        Me.Controls.Add(Me.BtnVisualizarDanfe)
        Me.Controls.Add(Me.GridDocumentos)
        Me.Controls.Add(Me.CmbXmls)
        Me.Controls.Add(Me.LblXmlTitulo)
        Me.Controls.Add(Me.LblUltimoNsuValor)
        Me.Controls.Add(Me.LblUltimoNsuTitulo)
        Me.Controls.Add(Me.LblProximaConsultaValor)
        Me.Controls.Add(Me.LblProximaConsultaTitulo)
        Me.Controls.Add(Me.LblUltimaConsultaValor)
        Me.Controls.Add(Me.LblUltimaConsultaTitulo)
        Me.Controls.Add(Me.LblModoOperacao)
        Me.Controls.Add(Me.GrpFiltros)
        Me.Controls.Add(Me.LblCnpjCabecalhoValor)
        Me.Controls.Add(Me.LblCnpjCabecalhoTitulo)
        Me.Controls.Add(Me.LblRazaoSocialValor)
        Me.Controls.Add(Me.LblRazaoSocialTitulo)
        Me.Controls.Add(Me.LblVersao)
        Me.Controls.Add(Me.MenuPrincipal)
        Me.MainMenuStrip = Me.MenuPrincipal
        Me.MinimumSize = New System.Drawing.Size(1100, 620)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Aplicativo de Consulta de XML e DANFE"
        Me.MenuPrincipal.ResumeLayout(False)
        Me.MenuPrincipal.PerformLayout()
        Me.GrpFiltros.ResumeLayout(False)
        Me.GrpFiltros.PerformLayout()
        CType(Me.GridDocumentos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuPrincipal As MenuStrip
    Friend WithEvents MenuConsulta As ToolStripMenuItem
    Friend WithEvents MenuExploradorXmls As ToolStripMenuItem
    Friend WithEvents MenuSair As ToolStripMenuItem
    Friend WithEvents MenuSistema As ToolStripMenuItem
    Friend WithEvents MenuQuadroAvisos As ToolStripMenuItem
    Friend WithEvents MenuCertificados As ToolStripMenuItem
    Friend WithEvents MenuParametros As ToolStripMenuItem
    Friend WithEvents MenuDestinatario As ToolStripMenuItem
    Friend WithEvents MenuLicenca As ToolStripMenuItem
    Friend WithEvents MenuAjuda As ToolStripMenuItem
    Friend WithEvents MenuManualUsuario As ToolStripMenuItem
    Friend WithEvents MenuSuporte As ToolStripMenuItem
    Friend WithEvents LblVersao As Label
    Friend WithEvents LblRazaoSocialTitulo As Label
    Friend WithEvents LblRazaoSocialValor As Label
    Friend WithEvents LblCnpjCabecalhoTitulo As Label
    Friend WithEvents LblCnpjCabecalhoValor As Label
    Friend WithEvents GrpFiltros As GroupBox
    Friend WithEvents BtnTestarCertificado As Button
    Friend WithEvents BtnConsultarSefaz As Button
    Friend WithEvents BtnNovaPesquisa As Button
    Friend WithEvents BtnPesquisar As Button
    Friend WithEvents CmbSituacaoNFe As ComboBox
    Friend WithEvents TxtChaveAcesso As TextBox
    Friend WithEvents TxtNumeroFinal As TextBox
    Friend WithEvents TxtNumeroInicial As TextBox
    Friend WithEvents TxtSerie As TextBox
    Friend WithEvents TxtPeriodoFinal As TextBox
    Friend WithEvents TxtPeriodoInicial As TextBox
    Friend WithEvents TxtCnpjFiltro As TextBox
    Friend WithEvents LblChave As Label
    Friend WithEvents LblNumero As Label
    Friend WithEvents LblSerie As Label
    Friend WithEvents LblSituacao As Label
    Friend WithEvents LblPeriodo As Label
    Friend WithEvents LblCnpjFiltro As Label
    Friend WithEvents LblModoOperacao As Label
    Friend WithEvents LblUltimaConsultaTitulo As Label
    Friend WithEvents LblUltimaConsultaValor As Label
    Friend WithEvents LblProximaConsultaTitulo As Label
    Friend WithEvents LblProximaConsultaValor As Label
    Friend WithEvents LblUltimoNsuTitulo As Label
    Friend WithEvents LblUltimoNsuValor As Label
    Friend WithEvents LblXmlTitulo As Label
    Friend WithEvents CmbXmls As ComboBox
    Friend WithEvents GridDocumentos As DataGridView
    Friend WithEvents BtnVisualizarDanfe As Button
    Friend WithEvents BtnImprimirDanfe As Button
    Friend WithEvents BtnAbrirXml As Button
    Friend WithEvents BtnAtualizarListaXml As Button
    Friend WithEvents LblCertificadoTitulo As Label
    Friend WithEvents LblCertificadoStatus As Label
    Friend WithEvents LblResultadoTitulo As Label
    Friend WithEvents TxtResultado As TextBox
End Class
