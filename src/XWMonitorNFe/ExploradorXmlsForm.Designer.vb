<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ExploradorXmlsForm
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
        Me.LblTotal = New System.Windows.Forms.Label()
        Me.GridXmls = New System.Windows.Forms.DataGridView()
        Me.ColTipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColCategoria = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColNumero = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSerie = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColEmitente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColData = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColValor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSituacao = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColPDF = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColArquivo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BtnLeituraHumana = New System.Windows.Forms.Button()
        Me.BtnVisualizarDanfe = New System.Windows.Forms.Button()
        Me.BtnAtualizar = New System.Windows.Forms.Button()
        Me.BtnFechar = New System.Windows.Forms.Button()
        CType(Me.GridXmls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblTotal
        '
        Me.LblTotal.AutoSize = True
        Me.LblTotal.Location = New System.Drawing.Point(12, 12)
        Me.LblTotal.Name = "LblTotal"
        Me.LblTotal.Text = "-"
        '
        'GridXmls
        '
        Me.GridXmls.AllowUserToAddRows = False
        Me.GridXmls.AllowUserToDeleteRows = False
        Me.GridXmls.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridXmls.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColTipo, Me.ColCategoria, Me.ColNumero, Me.ColSerie, Me.ColEmitente, Me.ColData, Me.ColValor, Me.ColSituacao, Me.ColPDF, Me.ColArquivo})
        Me.GridXmls.Location = New System.Drawing.Point(12, 35)
        Me.GridXmls.MultiSelect = False
        Me.GridXmls.Name = "GridXmls"
        Me.GridXmls.ReadOnly = True
        Me.GridXmls.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GridXmls.Size = New System.Drawing.Size(1136, 500)
        Me.GridXmls.TabIndex = 0
        '
        'ColTipo
        '
        Me.ColTipo.DataPropertyName = "TipoDocumento"
        Me.ColTipo.HeaderText = "Tipo"
        Me.ColTipo.Name = "ColTipo"
        Me.ColTipo.Width = 60
        '
        'ColCategoria
        '
        Me.ColCategoria.DataPropertyName = "CategoriaExibicao"
        Me.ColCategoria.HeaderText = "Categoria"
        Me.ColCategoria.Name = "ColCategoria"
        Me.ColCategoria.Width = 70
        '
        'ColNumero
        '
        Me.ColNumero.DataPropertyName = "Numero"
        Me.ColNumero.HeaderText = "Numero"
        Me.ColNumero.Name = "ColNumero"
        Me.ColNumero.Width = 70
        '
        'ColSerie
        '
        Me.ColSerie.DataPropertyName = "Serie"
        Me.ColSerie.HeaderText = "Serie"
        Me.ColSerie.Name = "ColSerie"
        Me.ColSerie.Width = 45
        '
        'ColEmitente
        '
        Me.ColEmitente.DataPropertyName = "Emitente"
        Me.ColEmitente.HeaderText = "Emitente"
        Me.ColEmitente.Name = "ColEmitente"
        Me.ColEmitente.Width = 220
        '
        'ColData
        '
        Me.ColData.DataPropertyName = "DataDocumentoTexto"
        Me.ColData.HeaderText = "Data"
        Me.ColData.Name = "ColData"
        Me.ColData.Width = 120
        '
        'ColValor
        '
        Me.ColValor.DataPropertyName = "ValorDocumentoTexto"
        Me.ColValor.HeaderText = "Valor"
        Me.ColValor.Name = "ColValor"
        Me.ColValor.Width = 90
        '
        'ColSituacao
        '
        Me.ColSituacao.DataPropertyName = "Situacao"
        Me.ColSituacao.HeaderText = "Situacao"
        Me.ColSituacao.Name = "ColSituacao"
        Me.ColSituacao.Width = 160
        '
        'ColPDF
        '
        Me.ColPDF.DataPropertyName = "PossuiPdf"
        Me.ColPDF.HeaderText = "PDF"
        Me.ColPDF.Name = "ColPDF"
        Me.ColPDF.Width = 40
        '
        'ColArquivo
        '
        Me.ColArquivo.DataPropertyName = "NomeArquivo"
        Me.ColArquivo.HeaderText = "Arquivo"
        Me.ColArquivo.Name = "ColArquivo"
        Me.ColArquivo.Width = 260
        '
        'BtnLeituraHumana
        '
        Me.BtnLeituraHumana.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnLeituraHumana.Location = New System.Drawing.Point(12, 545)
        Me.BtnLeituraHumana.Name = "BtnLeituraHumana"
        Me.BtnLeituraHumana.Size = New System.Drawing.Size(105, 28)
        Me.BtnLeituraHumana.TabIndex = 1
        Me.BtnLeituraHumana.Text = "Leitura humana"
        Me.BtnLeituraHumana.UseVisualStyleBackColor = True
        '
        'BtnVisualizarDanfe
        '
        Me.BtnVisualizarDanfe.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnVisualizarDanfe.Location = New System.Drawing.Point(123, 545)
        Me.BtnVisualizarDanfe.Name = "BtnVisualizarDanfe"
        Me.BtnVisualizarDanfe.Size = New System.Drawing.Size(105, 28)
        Me.BtnVisualizarDanfe.TabIndex = 2
        Me.BtnVisualizarDanfe.Text = "Visualizar DANFE"
        Me.BtnVisualizarDanfe.UseVisualStyleBackColor = True
        '
        'BtnAtualizar
        '
        Me.BtnAtualizar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnAtualizar.Location = New System.Drawing.Point(234, 545)
        Me.BtnAtualizar.Name = "BtnAtualizar"
        Me.BtnAtualizar.Size = New System.Drawing.Size(105, 28)
        Me.BtnAtualizar.TabIndex = 3
        Me.BtnAtualizar.Text = "Atualizar"
        Me.BtnAtualizar.UseVisualStyleBackColor = True
        '
        'BtnFechar
        '
        Me.BtnFechar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnFechar.Location = New System.Drawing.Point(1053, 545)
        Me.BtnFechar.Name = "BtnFechar"
        Me.BtnFechar.Size = New System.Drawing.Size(105, 28)
        Me.BtnFechar.TabIndex = 4
        Me.BtnFechar.Text = "Fechar"
        Me.BtnFechar.UseVisualStyleBackColor = True
        '
        'ExploradorXmlsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1160, 585)
        Me.Controls.Add(Me.BtnFechar)
        Me.Controls.Add(Me.BtnAtualizar)
        Me.Controls.Add(Me.BtnVisualizarDanfe)
        Me.Controls.Add(Me.BtnLeituraHumana)
        Me.Controls.Add(Me.GridXmls)
        Me.Controls.Add(Me.LblTotal)
        Me.MinimumSize = New System.Drawing.Size(800, 400)
        Me.Name = "ExploradorXmlsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Explorador de XMLs"
        CType(Me.GridXmls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblTotal As Label
    Friend WithEvents GridXmls As DataGridView
    Friend WithEvents ColTipo As DataGridViewTextBoxColumn
    Friend WithEvents ColCategoria As DataGridViewTextBoxColumn
    Friend WithEvents ColNumero As DataGridViewTextBoxColumn
    Friend WithEvents ColSerie As DataGridViewTextBoxColumn
    Friend WithEvents ColEmitente As DataGridViewTextBoxColumn
    Friend WithEvents ColData As DataGridViewTextBoxColumn
    Friend WithEvents ColValor As DataGridViewTextBoxColumn
    Friend WithEvents ColSituacao As DataGridViewTextBoxColumn
    Friend WithEvents ColPDF As DataGridViewCheckBoxColumn
    Friend WithEvents ColArquivo As DataGridViewTextBoxColumn
    Friend WithEvents BtnLeituraHumana As Button
    Friend WithEvents BtnVisualizarDanfe As Button
    Friend WithEvents BtnAtualizar As Button
    Friend WithEvents BtnFechar As Button
End Class
