<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DanfeViewerForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents pnlTopo As Panel
    Friend WithEvents lblStatus As Label
    Friend WithEvents btnFechar As Button
    Friend WithEvents btnAbrirPdf As Button
    Friend WithEvents pnlConteudo As Panel
    Friend WithEvents browserDanfe As WebBrowser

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
        Me.pnlTopo = New System.Windows.Forms.Panel()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnFechar = New System.Windows.Forms.Button()
        Me.btnAbrirPdf = New System.Windows.Forms.Button()
        Me.pnlConteudo = New System.Windows.Forms.Panel()
        Me.browserDanfe = New System.Windows.Forms.WebBrowser()
        Me.pnlTopo.SuspendLayout()
        Me.pnlConteudo.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTopo
        '
        Me.pnlTopo.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(218, Byte), Integer))
        Me.pnlTopo.Controls.Add(Me.lblStatus)
        Me.pnlTopo.Controls.Add(Me.btnFechar)
        Me.pnlTopo.Controls.Add(Me.btnAbrirPdf)
        Me.pnlTopo.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTopo.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopo.Name = "pnlTopo"
        Me.pnlTopo.Size = New System.Drawing.Size(1084, 46)
        Me.pnlTopo.TabIndex = 0
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(220, 16)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(840, 18)
        Me.lblStatus.TabIndex = 2
        Me.lblStatus.Text = "Carregando DANFE..."
        '
        'btnFechar
        '
        Me.btnFechar.Location = New System.Drawing.Point(108, 10)
        Me.btnFechar.Name = "btnFechar"
        Me.btnFechar.Size = New System.Drawing.Size(90, 28)
        Me.btnFechar.TabIndex = 1
        Me.btnFechar.Text = "Fechar"
        Me.btnFechar.UseVisualStyleBackColor = True
        '
        'btnAbrirPdf
        '
        Me.btnAbrirPdf.Location = New System.Drawing.Point(12, 10)
        Me.btnAbrirPdf.Name = "btnAbrirPdf"
        Me.btnAbrirPdf.Size = New System.Drawing.Size(90, 28)
        Me.btnAbrirPdf.TabIndex = 0
        Me.btnAbrirPdf.Text = "Abrir PDF"
        Me.btnAbrirPdf.UseVisualStyleBackColor = True
        '
        'pnlConteudo
        '
        Me.pnlConteudo.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(218, Byte), Integer))
        Me.pnlConteudo.Controls.Add(Me.browserDanfe)
        Me.pnlConteudo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlConteudo.Location = New System.Drawing.Point(0, 46)
        Me.pnlConteudo.Name = "pnlConteudo"
        Me.pnlConteudo.Size = New System.Drawing.Size(1084, 735)
        Me.pnlConteudo.TabIndex = 1
        '
        'browserDanfe
        '
        Me.browserDanfe.AllowWebBrowserDrop = False
        Me.browserDanfe.IsWebBrowserContextMenuEnabled = True
        Me.browserDanfe.Location = New System.Drawing.Point(142, 0)
        Me.browserDanfe.MinimumSize = New System.Drawing.Size(20, 20)
        Me.browserDanfe.Name = "browserDanfe"
        Me.browserDanfe.ScriptErrorsSuppressed = True
        Me.browserDanfe.Size = New System.Drawing.Size(800, 600)
        Me.browserDanfe.TabIndex = 0
        Me.browserDanfe.WebBrowserShortcutsEnabled = True
        '
        'DanfeViewerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(218, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1084, 781)
        Me.Controls.Add(Me.pnlConteudo)
        Me.Controls.Add(Me.pnlTopo)
        Me.MinimumSize = New System.Drawing.Size(960, 680)
        Me.Name = "DanfeViewerForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Visualizacao do DANFE"
        Me.pnlTopo.ResumeLayout(False)
        Me.pnlConteudo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
