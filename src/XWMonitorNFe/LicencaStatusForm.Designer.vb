<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicencaStatusForm
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblStatusTitulo = New System.Windows.Forms.Label()
        Me.LblStatusValor = New System.Windows.Forms.Label()
        Me.LblMensagemTitulo = New System.Windows.Forms.Label()
        Me.LblMensagemValor = New System.Windows.Forms.Label()
        Me.LblDiasTitulo = New System.Windows.Forms.Label()
        Me.LblDiasValor = New System.Windows.Forms.Label()
        Me.LblExpiraTitulo = New System.Windows.Forms.Label()
        Me.LblExpiraValor = New System.Windows.Forms.Label()
        Me.LblClienteTitulo = New System.Windows.Forms.Label()
        Me.LblClienteValor = New System.Windows.Forms.Label()
        Me.LblCaminhoTitulo = New System.Windows.Forms.Label()
        Me.TxtCaminhoLicenca = New System.Windows.Forms.TextBox()
        Me.BtnAtualizar = New System.Windows.Forms.Button()
        Me.BtnAbrirPasta = New System.Windows.Forms.Button()
        Me.BtnFechar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblStatusTitulo
        '
        Me.LblStatusTitulo.AutoSize = True
        Me.LblStatusTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblStatusTitulo.Location = New System.Drawing.Point(16, 18)
        Me.LblStatusTitulo.Name = "LblStatusTitulo"
        Me.LblStatusTitulo.Size = New System.Drawing.Size(47, 13)
        Me.LblStatusTitulo.TabIndex = 0
        Me.LblStatusTitulo.Text = "Status:"
        '
        'LblStatusValor
        '
        Me.LblStatusValor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblStatusValor.Location = New System.Drawing.Point(118, 13)
        Me.LblStatusValor.Name = "LblStatusValor"
        Me.LblStatusValor.Size = New System.Drawing.Size(330, 23)
        Me.LblStatusValor.TabIndex = 1
        Me.LblStatusValor.Text = "-"
        Me.LblStatusValor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblMensagemTitulo
        '
        Me.LblMensagemTitulo.AutoSize = True
        Me.LblMensagemTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblMensagemTitulo.Location = New System.Drawing.Point(16, 52)
        Me.LblMensagemTitulo.Name = "LblMensagemTitulo"
        Me.LblMensagemTitulo.Size = New System.Drawing.Size(74, 13)
        Me.LblMensagemTitulo.TabIndex = 2
        Me.LblMensagemTitulo.Text = "Mensagem:"
        '
        'LblMensagemValor
        '
        Me.LblMensagemValor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblMensagemValor.Location = New System.Drawing.Point(118, 47)
        Me.LblMensagemValor.Name = "LblMensagemValor"
        Me.LblMensagemValor.Size = New System.Drawing.Size(330, 42)
        Me.LblMensagemValor.TabIndex = 3
        Me.LblMensagemValor.Text = "-"
        '
        'LblDiasTitulo
        '
        Me.LblDiasTitulo.AutoSize = True
        Me.LblDiasTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblDiasTitulo.Location = New System.Drawing.Point(16, 106)
        Me.LblDiasTitulo.Name = "LblDiasTitulo"
        Me.LblDiasTitulo.Size = New System.Drawing.Size(96, 13)
        Me.LblDiasTitulo.TabIndex = 4
        Me.LblDiasTitulo.Text = "Dias restantes:"
        '
        'LblDiasValor
        '
        Me.LblDiasValor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblDiasValor.Location = New System.Drawing.Point(118, 101)
        Me.LblDiasValor.Name = "LblDiasValor"
        Me.LblDiasValor.Size = New System.Drawing.Size(88, 23)
        Me.LblDiasValor.TabIndex = 5
        Me.LblDiasValor.Text = "0"
        Me.LblDiasValor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblExpiraTitulo
        '
        Me.LblExpiraTitulo.AutoSize = True
        Me.LblExpiraTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblExpiraTitulo.Location = New System.Drawing.Point(223, 106)
        Me.LblExpiraTitulo.Name = "LblExpiraTitulo"
        Me.LblExpiraTitulo.Size = New System.Drawing.Size(44, 13)
        Me.LblExpiraTitulo.TabIndex = 6
        Me.LblExpiraTitulo.Text = "Expira:"
        '
        'LblExpiraValor
        '
        Me.LblExpiraValor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblExpiraValor.Location = New System.Drawing.Point(273, 101)
        Me.LblExpiraValor.Name = "LblExpiraValor"
        Me.LblExpiraValor.Size = New System.Drawing.Size(175, 23)
        Me.LblExpiraValor.TabIndex = 7
        Me.LblExpiraValor.Text = "-"
        Me.LblExpiraValor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblClienteTitulo
        '
        Me.LblClienteTitulo.AutoSize = True
        Me.LblClienteTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblClienteTitulo.Location = New System.Drawing.Point(16, 140)
        Me.LblClienteTitulo.Name = "LblClienteTitulo"
        Me.LblClienteTitulo.Size = New System.Drawing.Size(50, 13)
        Me.LblClienteTitulo.TabIndex = 8
        Me.LblClienteTitulo.Text = "Cliente:"
        '
        'LblClienteValor
        '
        Me.LblClienteValor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblClienteValor.Location = New System.Drawing.Point(118, 135)
        Me.LblClienteValor.Name = "LblClienteValor"
        Me.LblClienteValor.Size = New System.Drawing.Size(330, 23)
        Me.LblClienteValor.TabIndex = 9
        Me.LblClienteValor.Text = "-"
        Me.LblClienteValor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblCaminhoTitulo
        '
        Me.LblCaminhoTitulo.AutoSize = True
        Me.LblCaminhoTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblCaminhoTitulo.Location = New System.Drawing.Point(16, 174)
        Me.LblCaminhoTitulo.Name = "LblCaminhoTitulo"
        Me.LblCaminhoTitulo.Size = New System.Drawing.Size(96, 13)
        Me.LblCaminhoTitulo.TabIndex = 10
        Me.LblCaminhoTitulo.Text = "Arquivo licenca:"
        '
        'TxtCaminhoLicenca
        '
        Me.TxtCaminhoLicenca.Location = New System.Drawing.Point(118, 171)
        Me.TxtCaminhoLicenca.Name = "TxtCaminhoLicenca"
        Me.TxtCaminhoLicenca.ReadOnly = True
        Me.TxtCaminhoLicenca.Size = New System.Drawing.Size(330, 20)
        Me.TxtCaminhoLicenca.TabIndex = 11
        '
        'BtnAtualizar
        '
        Me.BtnAtualizar.Location = New System.Drawing.Point(118, 211)
        Me.BtnAtualizar.Name = "BtnAtualizar"
        Me.BtnAtualizar.Size = New System.Drawing.Size(95, 28)
        Me.BtnAtualizar.TabIndex = 12
        Me.BtnAtualizar.Text = "Atualizar"
        Me.BtnAtualizar.UseVisualStyleBackColor = True
        '
        'BtnAbrirPasta
        '
        Me.BtnAbrirPasta.Location = New System.Drawing.Point(219, 211)
        Me.BtnAbrirPasta.Name = "BtnAbrirPasta"
        Me.BtnAbrirPasta.Size = New System.Drawing.Size(113, 28)
        Me.BtnAbrirPasta.TabIndex = 13
        Me.BtnAbrirPasta.Text = "Abrir pasta"
        Me.BtnAbrirPasta.UseVisualStyleBackColor = True
        '
        'BtnFechar
        '
        Me.BtnFechar.Location = New System.Drawing.Point(353, 211)
        Me.BtnFechar.Name = "BtnFechar"
        Me.BtnFechar.Size = New System.Drawing.Size(95, 28)
        Me.BtnFechar.TabIndex = 14
        Me.BtnFechar.Text = "Fechar"
        Me.BtnFechar.UseVisualStyleBackColor = True
        '
        'LicencaStatusForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(467, 258)
        Me.Controls.Add(Me.BtnFechar)
        Me.Controls.Add(Me.BtnAbrirPasta)
        Me.Controls.Add(Me.BtnAtualizar)
        Me.Controls.Add(Me.TxtCaminhoLicenca)
        Me.Controls.Add(Me.LblCaminhoTitulo)
        Me.Controls.Add(Me.LblClienteValor)
        Me.Controls.Add(Me.LblClienteTitulo)
        Me.Controls.Add(Me.LblExpiraValor)
        Me.Controls.Add(Me.LblExpiraTitulo)
        Me.Controls.Add(Me.LblDiasValor)
        Me.Controls.Add(Me.LblDiasTitulo)
        Me.Controls.Add(Me.LblMensagemValor)
        Me.Controls.Add(Me.LblMensagemTitulo)
        Me.Controls.Add(Me.LblStatusValor)
        Me.Controls.Add(Me.LblStatusTitulo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicencaStatusForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Status da Licenca"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblStatusTitulo As Label
    Friend WithEvents LblStatusValor As Label
    Friend WithEvents LblMensagemTitulo As Label
    Friend WithEvents LblMensagemValor As Label
    Friend WithEvents LblDiasTitulo As Label
    Friend WithEvents LblDiasValor As Label
    Friend WithEvents LblExpiraTitulo As Label
    Friend WithEvents LblExpiraValor As Label
    Friend WithEvents LblClienteTitulo As Label
    Friend WithEvents LblClienteValor As Label
    Friend WithEvents LblCaminhoTitulo As Label
    Friend WithEvents TxtCaminhoLicenca As TextBox
    Friend WithEvents BtnAtualizar As Button
    Friend WithEvents BtnAbrirPasta As Button
    Friend WithEvents BtnFechar As Button
End Class
