<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class XmlLeituraHumanaForm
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
        Me.tabPrincipal = New System.Windows.Forms.TabControl()
        Me.abaResumo = New System.Windows.Forms.TabPage()
        Me.txtResumo = New System.Windows.Forms.TextBox()
        Me.abaXml = New System.Windows.Forms.TabPage()
        Me.txtXml = New System.Windows.Forms.TextBox()
        Me.pnlRodape = New System.Windows.Forms.Panel()
        Me.btnFechar = New System.Windows.Forms.Button()
        Me.btnAbrirOriginal = New System.Windows.Forms.Button()
        Me.tabPrincipal.SuspendLayout()
        Me.abaResumo.SuspendLayout()
        Me.abaXml.SuspendLayout()
        Me.pnlRodape.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabPrincipal
        '
        Me.tabPrincipal.Controls.Add(Me.abaResumo)
        Me.tabPrincipal.Controls.Add(Me.abaXml)
        Me.tabPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.tabPrincipal.Name = "tabPrincipal"
        Me.tabPrincipal.SelectedIndex = 0
        Me.tabPrincipal.Size = New System.Drawing.Size(1024, 673)
        Me.tabPrincipal.TabIndex = 0
        '
        'abaResumo
        '
        Me.abaResumo.Controls.Add(Me.txtResumo)
        Me.abaResumo.Location = New System.Drawing.Point(4, 22)
        Me.abaResumo.Name = "abaResumo"
        Me.abaResumo.Padding = New System.Windows.Forms.Padding(3)
        Me.abaResumo.Size = New System.Drawing.Size(1016, 647)
        Me.abaResumo.TabIndex = 0
        Me.abaResumo.Text = "Leitura humana"
        Me.abaResumo.UseVisualStyleBackColor = True
        '
        'txtResumo
        '
        Me.txtResumo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtResumo.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.txtResumo.Location = New System.Drawing.Point(3, 3)
        Me.txtResumo.Multiline = True
        Me.txtResumo.Name = "txtResumo"
        Me.txtResumo.ReadOnly = True
        Me.txtResumo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtResumo.Size = New System.Drawing.Size(1010, 641)
        Me.txtResumo.TabIndex = 0
        '
        'abaXml
        '
        Me.abaXml.Controls.Add(Me.txtXml)
        Me.abaXml.Location = New System.Drawing.Point(4, 22)
        Me.abaXml.Name = "abaXml"
        Me.abaXml.Padding = New System.Windows.Forms.Padding(3)
        Me.abaXml.Size = New System.Drawing.Size(1016, 647)
        Me.abaXml.TabIndex = 1
        Me.abaXml.Text = "XML formatado"
        Me.abaXml.UseVisualStyleBackColor = True
        '
        'txtXml
        '
        Me.txtXml.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtXml.Font = New System.Drawing.Font("Consolas", 9.5!)
        Me.txtXml.Location = New System.Drawing.Point(3, 3)
        Me.txtXml.Multiline = True
        Me.txtXml.Name = "txtXml"
        Me.txtXml.ReadOnly = True
        Me.txtXml.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtXml.Size = New System.Drawing.Size(1010, 641)
        Me.txtXml.TabIndex = 0
        Me.txtXml.WordWrap = False
        '
        'pnlRodape
        '
        Me.pnlRodape.BackColor = System.Drawing.Color.FromArgb(244, 240, 218)
        Me.pnlRodape.Controls.Add(Me.btnFechar)
        Me.pnlRodape.Controls.Add(Me.btnAbrirOriginal)
        Me.pnlRodape.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlRodape.Location = New System.Drawing.Point(0, 673)
        Me.pnlRodape.Name = "pnlRodape"
        Me.pnlRodape.Size = New System.Drawing.Size(1024, 48)
        Me.pnlRodape.TabIndex = 1
        '
        'btnFechar
        '
        Me.btnFechar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFechar.Location = New System.Drawing.Point(922, 10)
        Me.btnFechar.Name = "btnFechar"
        Me.btnFechar.Size = New System.Drawing.Size(90, 28)
        Me.btnFechar.TabIndex = 1
        Me.btnFechar.Text = "Fechar"
        Me.btnFechar.UseVisualStyleBackColor = True
        '
        'btnAbrirOriginal
        '
        Me.btnAbrirOriginal.Location = New System.Drawing.Point(12, 10)
        Me.btnAbrirOriginal.Name = "btnAbrirOriginal"
        Me.btnAbrirOriginal.Size = New System.Drawing.Size(120, 28)
        Me.btnAbrirOriginal.TabIndex = 0
        Me.btnAbrirOriginal.Text = "Abrir XML original"
        Me.btnAbrirOriginal.UseVisualStyleBackColor = True
        '
        'XmlLeituraHumanaForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(244, 240, 218)
        Me.ClientSize = New System.Drawing.Size(1024, 721)
        Me.Controls.Add(Me.tabPrincipal)
        Me.Controls.Add(Me.pnlRodape)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.MinimumSize = New System.Drawing.Size(860, 620)
        Me.Name = "XmlLeituraHumanaForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Leitura humana do XML"
        Me.tabPrincipal.ResumeLayout(False)
        Me.abaResumo.ResumeLayout(False)
        Me.abaResumo.PerformLayout()
        Me.abaXml.ResumeLayout(False)
        Me.abaXml.PerformLayout()
        Me.pnlRodape.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents tabPrincipal As System.Windows.Forms.TabControl
    Friend WithEvents abaResumo As System.Windows.Forms.TabPage
    Friend WithEvents txtResumo As System.Windows.Forms.TextBox
    Friend WithEvents abaXml As System.Windows.Forms.TabPage
    Friend WithEvents txtXml As System.Windows.Forms.TextBox
    Friend WithEvents pnlRodape As System.Windows.Forms.Panel
    Friend WithEvents btnFechar As System.Windows.Forms.Button
    Friend WithEvents btnAbrirOriginal As System.Windows.Forms.Button
End Class
