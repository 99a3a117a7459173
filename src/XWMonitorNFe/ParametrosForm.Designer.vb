<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ParametrosForm
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LblDiretorioBase = New System.Windows.Forms.Label()
        Me.TxtDiretorioBase = New System.Windows.Forms.TextBox()
        Me.LblProxyServidor = New System.Windows.Forms.Label()
        Me.TxtProxyServidor = New System.Windows.Forms.TextBox()
        Me.LblProxyPorta = New System.Windows.Forms.Label()
        Me.TxtProxyPorta = New System.Windows.Forms.TextBox()
        Me.LblProxyUsuario = New System.Windows.Forms.Label()
        Me.TxtProxyUsuario = New System.Windows.Forms.TextBox()
        Me.LblProxySenha = New System.Windows.Forms.Label()
        Me.TxtProxySenha = New System.Windows.Forms.TextBox()
        Me.LblIntervaloComNovidade = New System.Windows.Forms.Label()
        Me.NumIntervaloComNovidade = New System.Windows.Forms.NumericUpDown()
        Me.LblIntervaloSemNovidade = New System.Windows.Forms.Label()
        Me.NumIntervaloSemNovidade = New System.Windows.Forms.NumericUpDown()
        Me.LblIntervaloErro = New System.Windows.Forms.Label()
        Me.NumIntervaloErro = New System.Windows.Forms.NumericUpDown()
        Me.LblIntervaloMonitoramento = New System.Windows.Forms.Label()
        Me.NumIntervaloMonitoramento = New System.Windows.Forms.NumericUpDown()
        Me.LblRegistrosPorPagina = New System.Windows.Forms.Label()
        Me.NumRegistrosPorPagina = New System.Windows.Forms.NumericUpDown()
        Me.ChkMonitoramentoAutomatico = New System.Windows.Forms.CheckBox()
        Me.ChkMinimizarParaBandeja = New System.Windows.Forms.CheckBox()
        Me.ChkNotificacaoAudivel = New System.Windows.Forms.CheckBox()
        Me.ChkIniciarComWindows = New System.Windows.Forms.CheckBox()
        Me.LblRegistroWindows = New System.Windows.Forms.Label()
        Me.BtnSalvar = New System.Windows.Forms.Button()
        Me.BtnCancelar = New System.Windows.Forms.Button()
        CType(Me.NumIntervaloComNovidade, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumIntervaloSemNovidade, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumIntervaloErro, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumIntervaloMonitoramento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumRegistrosPorPagina, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblDiretorioBase
        '
        Me.LblDiretorioBase.AutoSize = True
        Me.LblDiretorioBase.Location = New System.Drawing.Point(12, 18)
        Me.LblDiretorioBase.Name = "LblDiretorioBase"
        Me.LblDiretorioBase.Text = "Pasta base:"
        '
        'TxtDiretorioBase
        '
        Me.TxtDiretorioBase.Location = New System.Drawing.Point(200, 15)
        Me.TxtDiretorioBase.Name = "TxtDiretorioBase"
        Me.TxtDiretorioBase.Size = New System.Drawing.Size(380, 20)
        Me.TxtDiretorioBase.TabIndex = 0
        '
        'LblProxyServidor
        '
        Me.LblProxyServidor.AutoSize = True
        Me.LblProxyServidor.Location = New System.Drawing.Point(12, 46)
        Me.LblProxyServidor.Name = "LblProxyServidor"
        Me.LblProxyServidor.Text = "Proxy servidor:"
        '
        'TxtProxyServidor
        '
        Me.TxtProxyServidor.Location = New System.Drawing.Point(200, 43)
        Me.TxtProxyServidor.Name = "TxtProxyServidor"
        Me.TxtProxyServidor.Size = New System.Drawing.Size(200, 20)
        Me.TxtProxyServidor.TabIndex = 1
        '
        'LblProxyPorta
        '
        Me.LblProxyPorta.AutoSize = True
        Me.LblProxyPorta.Location = New System.Drawing.Point(12, 74)
        Me.LblProxyPorta.Name = "LblProxyPorta"
        Me.LblProxyPorta.Text = "Proxy porta:"
        '
        'TxtProxyPorta
        '
        Me.TxtProxyPorta.Location = New System.Drawing.Point(200, 71)
        Me.TxtProxyPorta.Name = "TxtProxyPorta"
        Me.TxtProxyPorta.Size = New System.Drawing.Size(200, 20)
        Me.TxtProxyPorta.TabIndex = 2
        '
        'LblProxyUsuario
        '
        Me.LblProxyUsuario.AutoSize = True
        Me.LblProxyUsuario.Location = New System.Drawing.Point(12, 102)
        Me.LblProxyUsuario.Name = "LblProxyUsuario"
        Me.LblProxyUsuario.Text = "Proxy usuario:"
        '
        'TxtProxyUsuario
        '
        Me.TxtProxyUsuario.Location = New System.Drawing.Point(200, 99)
        Me.TxtProxyUsuario.Name = "TxtProxyUsuario"
        Me.TxtProxyUsuario.Size = New System.Drawing.Size(200, 20)
        Me.TxtProxyUsuario.TabIndex = 3
        '
        'LblProxySenha
        '
        Me.LblProxySenha.AutoSize = True
        Me.LblProxySenha.Location = New System.Drawing.Point(12, 130)
        Me.LblProxySenha.Name = "LblProxySenha"
        Me.LblProxySenha.Text = "Proxy senha:"
        '
        'TxtProxySenha
        '
        Me.TxtProxySenha.Location = New System.Drawing.Point(200, 127)
        Me.TxtProxySenha.Name = "TxtProxySenha"
        Me.TxtProxySenha.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtProxySenha.Size = New System.Drawing.Size(200, 20)
        Me.TxtProxySenha.TabIndex = 4
        '
        'LblIntervaloComNovidade
        '
        Me.LblIntervaloComNovidade.AutoSize = True
        Me.LblIntervaloComNovidade.Location = New System.Drawing.Point(12, 158)
        Me.LblIntervaloComNovidade.Name = "LblIntervaloComNovidade"
        Me.LblIntervaloComNovidade.Text = "Intervalo com documentos (min):"
        '
        'NumIntervaloComNovidade
        '
        Me.NumIntervaloComNovidade.Location = New System.Drawing.Point(200, 155)
        Me.NumIntervaloComNovidade.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumIntervaloComNovidade.Name = "NumIntervaloComNovidade"
        Me.NumIntervaloComNovidade.Size = New System.Drawing.Size(80, 20)
        Me.NumIntervaloComNovidade.TabIndex = 5
        '
        'LblIntervaloSemNovidade
        '
        Me.LblIntervaloSemNovidade.AutoSize = True
        Me.LblIntervaloSemNovidade.Location = New System.Drawing.Point(12, 186)
        Me.LblIntervaloSemNovidade.Name = "LblIntervaloSemNovidade"
        Me.LblIntervaloSemNovidade.Text = "Intervalo sem documentos (min):"
        '
        'NumIntervaloSemNovidade
        '
        Me.NumIntervaloSemNovidade.Location = New System.Drawing.Point(200, 183)
        Me.NumIntervaloSemNovidade.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumIntervaloSemNovidade.Name = "NumIntervaloSemNovidade"
        Me.NumIntervaloSemNovidade.Size = New System.Drawing.Size(80, 20)
        Me.NumIntervaloSemNovidade.TabIndex = 6
        '
        'LblIntervaloErro
        '
        Me.LblIntervaloErro.AutoSize = True
        Me.LblIntervaloErro.Location = New System.Drawing.Point(12, 214)
        Me.LblIntervaloErro.Name = "LblIntervaloErro"
        Me.LblIntervaloErro.Text = "Intervalo apos erro (min):"
        '
        'NumIntervaloErro
        '
        Me.NumIntervaloErro.Location = New System.Drawing.Point(200, 211)
        Me.NumIntervaloErro.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumIntervaloErro.Name = "NumIntervaloErro"
        Me.NumIntervaloErro.Size = New System.Drawing.Size(80, 20)
        Me.NumIntervaloErro.TabIndex = 7
        '
        'LblIntervaloMonitoramento
        '
        Me.LblIntervaloMonitoramento.AutoSize = True
        Me.LblIntervaloMonitoramento.Location = New System.Drawing.Point(12, 242)
        Me.LblIntervaloMonitoramento.Name = "LblIntervaloMonitoramento"
        Me.LblIntervaloMonitoramento.Text = "Monitor automatico a cada (min):"
        '
        'NumIntervaloMonitoramento
        '
        Me.NumIntervaloMonitoramento.Location = New System.Drawing.Point(200, 239)
        Me.NumIntervaloMonitoramento.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumIntervaloMonitoramento.Name = "NumIntervaloMonitoramento"
        Me.NumIntervaloMonitoramento.Size = New System.Drawing.Size(80, 20)
        Me.NumIntervaloMonitoramento.TabIndex = 8
        '
        'LblRegistrosPorPagina
        '
        Me.LblRegistrosPorPagina.AutoSize = True
        Me.LblRegistrosPorPagina.Location = New System.Drawing.Point(12, 270)
        Me.LblRegistrosPorPagina.Name = "LblRegistrosPorPagina"
        Me.LblRegistrosPorPagina.Text = "Registros por pagina:"
        '
        'NumRegistrosPorPagina
        '
        Me.NumRegistrosPorPagina.Location = New System.Drawing.Point(200, 267)
        Me.NumRegistrosPorPagina.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumRegistrosPorPagina.Name = "NumRegistrosPorPagina"
        Me.NumRegistrosPorPagina.Size = New System.Drawing.Size(80, 20)
        Me.NumRegistrosPorPagina.TabIndex = 9
        '
        'ChkMonitoramentoAutomatico
        '
        Me.ChkMonitoramentoAutomatico.AutoSize = True
        Me.ChkMonitoramentoAutomatico.Location = New System.Drawing.Point(15, 295)
        Me.ChkMonitoramentoAutomatico.Name = "ChkMonitoramentoAutomatico"
        Me.ChkMonitoramentoAutomatico.TabIndex = 10
        Me.ChkMonitoramentoAutomatico.Text = "Monitoramento automatico"
        Me.ChkMonitoramentoAutomatico.UseVisualStyleBackColor = True
        '
        'ChkMinimizarParaBandeja
        '
        Me.ChkMinimizarParaBandeja.AutoSize = True
        Me.ChkMinimizarParaBandeja.Location = New System.Drawing.Point(15, 319)
        Me.ChkMinimizarParaBandeja.Name = "ChkMinimizarParaBandeja"
        Me.ChkMinimizarParaBandeja.TabIndex = 11
        Me.ChkMinimizarParaBandeja.Text = "Minimizar para a bandeja do sistema"
        Me.ChkMinimizarParaBandeja.UseVisualStyleBackColor = True
        '
        'ChkNotificacaoAudivel
        '
        Me.ChkNotificacaoAudivel.AutoSize = True
        Me.ChkNotificacaoAudivel.Location = New System.Drawing.Point(15, 343)
        Me.ChkNotificacaoAudivel.Name = "ChkNotificacaoAudivel"
        Me.ChkNotificacaoAudivel.TabIndex = 12
        Me.ChkNotificacaoAudivel.Text = "Notificacao audivel"
        Me.ChkNotificacaoAudivel.UseVisualStyleBackColor = True
        '
        'ChkIniciarComWindows
        '
        Me.ChkIniciarComWindows.AutoSize = True
        Me.ChkIniciarComWindows.Location = New System.Drawing.Point(15, 367)
        Me.ChkIniciarComWindows.Name = "ChkIniciarComWindows"
        Me.ChkIniciarComWindows.TabIndex = 13
        Me.ChkIniciarComWindows.Text = "Iniciar com Windows"
        Me.ChkIniciarComWindows.UseVisualStyleBackColor = True
        '
        'LblRegistroWindows
        '
        Me.LblRegistroWindows.AutoSize = True
        Me.LblRegistroWindows.Location = New System.Drawing.Point(12, 395)
        Me.LblRegistroWindows.Name = "LblRegistroWindows"
        Me.LblRegistroWindows.Text = "-"
        '
        'BtnSalvar
        '
        Me.BtnSalvar.Location = New System.Drawing.Point(386, 421)
        Me.BtnSalvar.Name = "BtnSalvar"
        Me.BtnSalvar.Size = New System.Drawing.Size(95, 28)
        Me.BtnSalvar.TabIndex = 14
        Me.BtnSalvar.Text = "Salvar"
        Me.BtnSalvar.UseVisualStyleBackColor = True
        '
        'BtnCancelar
        '
        Me.BtnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancelar.Location = New System.Drawing.Point(487, 421)
        Me.BtnCancelar.Name = "BtnCancelar"
        Me.BtnCancelar.Size = New System.Drawing.Size(95, 28)
        Me.BtnCancelar.TabIndex = 15
        Me.BtnCancelar.Text = "Cancelar"
        Me.BtnCancelar.UseVisualStyleBackColor = True
        '
        'ParametrosForm
        '
        Me.AcceptButton = Me.BtnSalvar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancelar
        Me.ClientSize = New System.Drawing.Size(595, 461)
        Me.Controls.Add(Me.BtnCancelar)
        Me.Controls.Add(Me.BtnSalvar)
        Me.Controls.Add(Me.LblRegistroWindows)
        Me.Controls.Add(Me.ChkIniciarComWindows)
        Me.Controls.Add(Me.ChkNotificacaoAudivel)
        Me.Controls.Add(Me.ChkMinimizarParaBandeja)
        Me.Controls.Add(Me.ChkMonitoramentoAutomatico)
        Me.Controls.Add(Me.NumRegistrosPorPagina)
        Me.Controls.Add(Me.LblRegistrosPorPagina)
        Me.Controls.Add(Me.NumIntervaloMonitoramento)
        Me.Controls.Add(Me.LblIntervaloMonitoramento)
        Me.Controls.Add(Me.NumIntervaloErro)
        Me.Controls.Add(Me.LblIntervaloErro)
        Me.Controls.Add(Me.NumIntervaloSemNovidade)
        Me.Controls.Add(Me.LblIntervaloSemNovidade)
        Me.Controls.Add(Me.NumIntervaloComNovidade)
        Me.Controls.Add(Me.LblIntervaloComNovidade)
        Me.Controls.Add(Me.TxtProxySenha)
        Me.Controls.Add(Me.LblProxySenha)
        Me.Controls.Add(Me.TxtProxyUsuario)
        Me.Controls.Add(Me.LblProxyUsuario)
        Me.Controls.Add(Me.TxtProxyPorta)
        Me.Controls.Add(Me.LblProxyPorta)
        Me.Controls.Add(Me.TxtProxyServidor)
        Me.Controls.Add(Me.LblProxyServidor)
        Me.Controls.Add(Me.TxtDiretorioBase)
        Me.Controls.Add(Me.LblDiretorioBase)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ParametrosForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Parametros"
        CType(Me.NumIntervaloComNovidade, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumIntervaloSemNovidade, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumIntervaloErro, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumIntervaloMonitoramento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumRegistrosPorPagina, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblDiretorioBase As Label
    Friend WithEvents TxtDiretorioBase As TextBox
    Friend WithEvents LblProxyServidor As Label
    Friend WithEvents TxtProxyServidor As TextBox
    Friend WithEvents LblProxyPorta As Label
    Friend WithEvents TxtProxyPorta As TextBox
    Friend WithEvents LblProxyUsuario As Label
    Friend WithEvents TxtProxyUsuario As TextBox
    Friend WithEvents LblProxySenha As Label
    Friend WithEvents TxtProxySenha As TextBox
    Friend WithEvents LblIntervaloComNovidade As Label
    Friend WithEvents NumIntervaloComNovidade As NumericUpDown
    Friend WithEvents LblIntervaloSemNovidade As Label
    Friend WithEvents NumIntervaloSemNovidade As NumericUpDown
    Friend WithEvents LblIntervaloErro As Label
    Friend WithEvents NumIntervaloErro As NumericUpDown
    Friend WithEvents LblIntervaloMonitoramento As Label
    Friend WithEvents NumIntervaloMonitoramento As NumericUpDown
    Friend WithEvents LblRegistrosPorPagina As Label
    Friend WithEvents NumRegistrosPorPagina As NumericUpDown
    Friend WithEvents ChkMonitoramentoAutomatico As CheckBox
    Friend WithEvents ChkMinimizarParaBandeja As CheckBox
    Friend WithEvents ChkNotificacaoAudivel As CheckBox
    Friend WithEvents ChkIniciarComWindows As CheckBox
    Friend WithEvents LblRegistroWindows As Label
    Friend WithEvents BtnSalvar As Button
    Friend WithEvents BtnCancelar As Button
End Class
