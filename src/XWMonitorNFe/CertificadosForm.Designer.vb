<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CertificadosForm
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
        Me.LblDestinatarioTitulo = New System.Windows.Forms.Label()
        Me.LblDestinatarioValor = New System.Windows.Forms.Label()
        Me.GridCertificados = New System.Windows.Forms.DataGridView()
        Me.ColAssunto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColEmissor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColValidoDe = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColValidoAte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColThumbprint = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LblVinculadoTitulo = New System.Windows.Forms.Label()
        Me.LblVinculadoValor = New System.Windows.Forms.Label()
        Me.BtnVincular = New System.Windows.Forms.Button()
        Me.BtnAutomatico = New System.Windows.Forms.Button()
        Me.BtnFechar = New System.Windows.Forms.Button()
        CType(Me.GridCertificados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblDestinatarioTitulo
        '
        Me.LblDestinatarioTitulo.AutoSize = True
        Me.LblDestinatarioTitulo.Location = New System.Drawing.Point(12, 15)
        Me.LblDestinatarioTitulo.Name = "LblDestinatarioTitulo"
        Me.LblDestinatarioTitulo.Text = "Destinatario:"
        '
        'LblDestinatarioValor
        '
        Me.LblDestinatarioValor.AutoSize = True
        Me.LblDestinatarioValor.Location = New System.Drawing.Point(140, 15)
        Me.LblDestinatarioValor.Name = "LblDestinatarioValor"
        Me.LblDestinatarioValor.Text = "-"
        '
        'GridCertificados
        '
        Me.GridCertificados.AllowUserToAddRows = False
        Me.GridCertificados.AllowUserToDeleteRows = False
        Me.GridCertificados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColAssunto, Me.ColEmissor, Me.ColValidoDe, Me.ColValidoAte, Me.ColThumbprint})
        Me.GridCertificados.Location = New System.Drawing.Point(12, 40)
        Me.GridCertificados.MultiSelect = False
        Me.GridCertificados.Name = "GridCertificados"
        Me.GridCertificados.ReadOnly = True
        Me.GridCertificados.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GridCertificados.Size = New System.Drawing.Size(760, 220)
        Me.GridCertificados.TabIndex = 0
        '
        'ColAssunto
        '
        Me.ColAssunto.DataPropertyName = "Subject"
        Me.ColAssunto.HeaderText = "Assunto"
        Me.ColAssunto.Name = "ColAssunto"
        Me.ColAssunto.Width = 220
        '
        'ColEmissor
        '
        Me.ColEmissor.DataPropertyName = "Issuer"
        Me.ColEmissor.HeaderText = "Emissor"
        Me.ColEmissor.Name = "ColEmissor"
        Me.ColEmissor.Width = 160
        '
        'ColValidoDe
        '
        Me.ColValidoDe.DataPropertyName = "NotBefore"
        Me.ColValidoDe.HeaderText = "Valido de"
        Me.ColValidoDe.Name = "ColValidoDe"
        Me.ColValidoDe.Width = 110
        '
        'ColValidoAte
        '
        Me.ColValidoAte.DataPropertyName = "NotAfter"
        Me.ColValidoAte.HeaderText = "Valido ate"
        Me.ColValidoAte.Name = "ColValidoAte"
        Me.ColValidoAte.Width = 110
        '
        'ColThumbprint
        '
        Me.ColThumbprint.DataPropertyName = "Thumbprint"
        Me.ColThumbprint.HeaderText = "Thumbprint"
        Me.ColThumbprint.Name = "ColThumbprint"
        Me.ColThumbprint.Width = 280
        '
        'LblVinculadoTitulo
        '
        Me.LblVinculadoTitulo.AutoSize = True
        Me.LblVinculadoTitulo.Location = New System.Drawing.Point(12, 275)
        Me.LblVinculadoTitulo.Name = "LblVinculadoTitulo"
        Me.LblVinculadoTitulo.Text = "Certificado vinculado:"
        '
        'LblVinculadoValor
        '
        Me.LblVinculadoValor.AutoSize = True
        Me.LblVinculadoValor.Location = New System.Drawing.Point(140, 275)
        Me.LblVinculadoValor.Name = "LblVinculadoValor"
        Me.LblVinculadoValor.Text = "-"
        '
        'BtnVincular
        '
        Me.BtnVincular.Location = New System.Drawing.Point(375, 300)
        Me.BtnVincular.Name = "BtnVincular"
        Me.BtnVincular.Size = New System.Drawing.Size(190, 28)
        Me.BtnVincular.TabIndex = 1
        Me.BtnVincular.Text = "Vincular certificado selecionado"
        Me.BtnVincular.UseVisualStyleBackColor = True
        '
        'BtnAutomatico
        '
        Me.BtnAutomatico.Location = New System.Drawing.Point(571, 300)
        Me.BtnAutomatico.Name = "BtnAutomatico"
        Me.BtnAutomatico.Size = New System.Drawing.Size(95, 28)
        Me.BtnAutomatico.TabIndex = 2
        Me.BtnAutomatico.Text = "Automatico"
        Me.BtnAutomatico.UseVisualStyleBackColor = True
        '
        'BtnFechar
        '
        Me.BtnFechar.Location = New System.Drawing.Point(677, 300)
        Me.BtnFechar.Name = "BtnFechar"
        Me.BtnFechar.Size = New System.Drawing.Size(95, 28)
        Me.BtnFechar.TabIndex = 3
        Me.BtnFechar.Text = "Fechar"
        Me.BtnFechar.UseVisualStyleBackColor = True
        '
        'CertificadosForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(785, 340)
        Me.Controls.Add(Me.BtnFechar)
        Me.Controls.Add(Me.BtnAutomatico)
        Me.Controls.Add(Me.BtnVincular)
        Me.Controls.Add(Me.LblVinculadoValor)
        Me.Controls.Add(Me.LblVinculadoTitulo)
        Me.Controls.Add(Me.GridCertificados)
        Me.Controls.Add(Me.LblDestinatarioValor)
        Me.Controls.Add(Me.LblDestinatarioTitulo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CertificadosForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Certificados do destinatario"
        CType(Me.GridCertificados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblDestinatarioTitulo As Label
    Friend WithEvents LblDestinatarioValor As Label
    Friend WithEvents GridCertificados As DataGridView
    Friend WithEvents ColAssunto As DataGridViewTextBoxColumn
    Friend WithEvents ColEmissor As DataGridViewTextBoxColumn
    Friend WithEvents ColValidoDe As DataGridViewTextBoxColumn
    Friend WithEvents ColValidoAte As DataGridViewTextBoxColumn
    Friend WithEvents ColThumbprint As DataGridViewTextBoxColumn
    Friend WithEvents LblVinculadoTitulo As Label
    Friend WithEvents LblVinculadoValor As Label
    Friend WithEvents BtnVincular As Button
    Friend WithEvents BtnAutomatico As Button
    Friend WithEvents BtnFechar As Button
End Class
