<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DestinatarioForm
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
        Me.LblCnpj = New System.Windows.Forms.Label()
        Me.TxtCnpj = New System.Windows.Forms.TextBox()
        Me.LblRazaoSocial = New System.Windows.Forms.Label()
        Me.TxtRazaoSocial = New System.Windows.Forms.TextBox()
        Me.LblUf = New System.Windows.Forms.Label()
        Me.TxtUf = New System.Windows.Forms.TextBox()
        Me.BtnSalvar = New System.Windows.Forms.Button()
        Me.GridDestinatarios = New System.Windows.Forms.DataGridView()
        Me.ColCnpj = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColRazaoSocial = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColUf = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColCertificado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LblSelecionadoTitulo = New System.Windows.Forms.Label()
        Me.LblSelecionadoValor = New System.Windows.Forms.Label()
        Me.BtnSelecionar = New System.Windows.Forms.Button()
        Me.BtnRemover = New System.Windows.Forms.Button()
        Me.BtnFechar = New System.Windows.Forms.Button()
        CType(Me.GridDestinatarios, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblCnpj
        '
        Me.LblCnpj.AutoSize = True
        Me.LblCnpj.Location = New System.Drawing.Point(12, 15)
        Me.LblCnpj.Name = "LblCnpj"
        Me.LblCnpj.Text = "CNPJ:"
        '
        'TxtCnpj
        '
        Me.TxtCnpj.Location = New System.Drawing.Point(100, 12)
        Me.TxtCnpj.Name = "TxtCnpj"
        Me.TxtCnpj.Size = New System.Drawing.Size(160, 20)
        Me.TxtCnpj.TabIndex = 0
        '
        'LblRazaoSocial
        '
        Me.LblRazaoSocial.AutoSize = True
        Me.LblRazaoSocial.Location = New System.Drawing.Point(12, 43)
        Me.LblRazaoSocial.Name = "LblRazaoSocial"
        Me.LblRazaoSocial.Text = "Razao Social:"
        '
        'TxtRazaoSocial
        '
        Me.TxtRazaoSocial.Location = New System.Drawing.Point(100, 40)
        Me.TxtRazaoSocial.Name = "TxtRazaoSocial"
        Me.TxtRazaoSocial.Size = New System.Drawing.Size(300, 20)
        Me.TxtRazaoSocial.TabIndex = 1
        '
        'LblUf
        '
        Me.LblUf.AutoSize = True
        Me.LblUf.Location = New System.Drawing.Point(12, 71)
        Me.LblUf.Name = "LblUf"
        Me.LblUf.Text = "UF:"
        '
        'TxtUf
        '
        Me.TxtUf.Location = New System.Drawing.Point(100, 68)
        Me.TxtUf.MaxLength = 2
        Me.TxtUf.Name = "TxtUf"
        Me.TxtUf.Size = New System.Drawing.Size(40, 20)
        Me.TxtUf.TabIndex = 2
        '
        'BtnSalvar
        '
        Me.BtnSalvar.Location = New System.Drawing.Point(420, 38)
        Me.BtnSalvar.Name = "BtnSalvar"
        Me.BtnSalvar.Size = New System.Drawing.Size(95, 28)
        Me.BtnSalvar.TabIndex = 3
        Me.BtnSalvar.Text = "Salvar"
        Me.BtnSalvar.UseVisualStyleBackColor = True
        '
        'GridDestinatarios
        '
        Me.GridDestinatarios.AllowUserToAddRows = False
        Me.GridDestinatarios.AllowUserToDeleteRows = False
        Me.GridDestinatarios.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColCnpj, Me.ColRazaoSocial, Me.ColUf, Me.ColCertificado})
        Me.GridDestinatarios.Location = New System.Drawing.Point(12, 100)
        Me.GridDestinatarios.MultiSelect = False
        Me.GridDestinatarios.Name = "GridDestinatarios"
        Me.GridDestinatarios.ReadOnly = True
        Me.GridDestinatarios.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GridDestinatarios.Size = New System.Drawing.Size(600, 220)
        Me.GridDestinatarios.TabIndex = 4
        '
        'ColCnpj
        '
        Me.ColCnpj.DataPropertyName = "Cnpj"
        Me.ColCnpj.HeaderText = "CNPJ"
        Me.ColCnpj.Name = "ColCnpj"
        Me.ColCnpj.Width = 120
        '
        'ColRazaoSocial
        '
        Me.ColRazaoSocial.DataPropertyName = "RazaoSocial"
        Me.ColRazaoSocial.HeaderText = "Razao Social"
        Me.ColRazaoSocial.Name = "ColRazaoSocial"
        Me.ColRazaoSocial.Width = 230
        '
        'ColUf
        '
        Me.ColUf.DataPropertyName = "Uf"
        Me.ColUf.HeaderText = "UF"
        Me.ColUf.Name = "ColUf"
        Me.ColUf.Width = 40
        '
        'ColCertificado
        '
        Me.ColCertificado.DataPropertyName = "CertificadoConfigurado"
        Me.ColCertificado.HeaderText = "Certificado"
        Me.ColCertificado.Name = "ColCertificado"
        Me.ColCertificado.Width = 160
        '
        'LblSelecionadoTitulo
        '
        Me.LblSelecionadoTitulo.AutoSize = True
        Me.LblSelecionadoTitulo.Location = New System.Drawing.Point(12, 335)
        Me.LblSelecionadoTitulo.Name = "LblSelecionadoTitulo"
        Me.LblSelecionadoTitulo.Text = "Selecionado:"
        '
        'LblSelecionadoValor
        '
        Me.LblSelecionadoValor.AutoSize = True
        Me.LblSelecionadoValor.Location = New System.Drawing.Point(100, 335)
        Me.LblSelecionadoValor.Name = "LblSelecionadoValor"
        Me.LblSelecionadoValor.Text = "-"
        '
        'BtnSelecionar
        '
        Me.BtnSelecionar.Location = New System.Drawing.Point(315, 360)
        Me.BtnSelecionar.Name = "BtnSelecionar"
        Me.BtnSelecionar.Size = New System.Drawing.Size(95, 28)
        Me.BtnSelecionar.TabIndex = 5
        Me.BtnSelecionar.Text = "Selecionar"
        Me.BtnSelecionar.UseVisualStyleBackColor = True
        '
        'BtnRemover
        '
        Me.BtnRemover.Location = New System.Drawing.Point(416, 360)
        Me.BtnRemover.Name = "BtnRemover"
        Me.BtnRemover.Size = New System.Drawing.Size(95, 28)
        Me.BtnRemover.TabIndex = 6
        Me.BtnRemover.Text = "Remover"
        Me.BtnRemover.UseVisualStyleBackColor = True
        '
        'BtnFechar
        '
        Me.BtnFechar.Location = New System.Drawing.Point(517, 360)
        Me.BtnFechar.Name = "BtnFechar"
        Me.BtnFechar.Size = New System.Drawing.Size(95, 28)
        Me.BtnFechar.TabIndex = 7
        Me.BtnFechar.Text = "Fechar"
        Me.BtnFechar.UseVisualStyleBackColor = True
        '
        'DestinatarioForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(625, 400)
        Me.Controls.Add(Me.BtnFechar)
        Me.Controls.Add(Me.BtnRemover)
        Me.Controls.Add(Me.BtnSelecionar)
        Me.Controls.Add(Me.LblSelecionadoValor)
        Me.Controls.Add(Me.LblSelecionadoTitulo)
        Me.Controls.Add(Me.GridDestinatarios)
        Me.Controls.Add(Me.BtnSalvar)
        Me.Controls.Add(Me.TxtUf)
        Me.Controls.Add(Me.LblUf)
        Me.Controls.Add(Me.TxtRazaoSocial)
        Me.Controls.Add(Me.LblRazaoSocial)
        Me.Controls.Add(Me.TxtCnpj)
        Me.Controls.Add(Me.LblCnpj)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DestinatarioForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Destinatarios (CNPJ)"
        CType(Me.GridDestinatarios, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblCnpj As Label
    Friend WithEvents TxtCnpj As TextBox
    Friend WithEvents LblRazaoSocial As Label
    Friend WithEvents TxtRazaoSocial As TextBox
    Friend WithEvents LblUf As Label
    Friend WithEvents TxtUf As TextBox
    Friend WithEvents BtnSalvar As Button
    Friend WithEvents GridDestinatarios As DataGridView
    Friend WithEvents ColCnpj As DataGridViewTextBoxColumn
    Friend WithEvents ColRazaoSocial As DataGridViewTextBoxColumn
    Friend WithEvents ColUf As DataGridViewTextBoxColumn
    Friend WithEvents ColCertificado As DataGridViewTextBoxColumn
    Friend WithEvents LblSelecionadoTitulo As Label
    Friend WithEvents LblSelecionadoValor As Label
    Friend WithEvents BtnSelecionar As Button
    Friend WithEvents BtnRemover As Button
    Friend WithEvents BtnFechar As Button
End Class
