<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class QuadroAvisosForm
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
        Me.TxtResumo = New System.Windows.Forms.TextBox()
        Me.LblLog = New System.Windows.Forms.Label()
        Me.TxtLog = New System.Windows.Forms.TextBox()
        Me.BtnFechar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TxtResumo
        '
        Me.TxtResumo.Location = New System.Drawing.Point(12, 12)
        Me.TxtResumo.Multiline = True
        Me.TxtResumo.Name = "TxtResumo"
        Me.TxtResumo.ReadOnly = True
        Me.TxtResumo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtResumo.Size = New System.Drawing.Size(760, 250)
        Me.TxtResumo.TabIndex = 1
        '
        'LblLog
        '
        Me.LblLog.AutoSize = True
        Me.LblLog.Location = New System.Drawing.Point(12, 272)
        Me.LblLog.Name = "LblLog"
        Me.LblLog.Text = "Ultimas linhas do monitor.log"
        '
        'TxtLog
        '
        Me.TxtLog.Font = New System.Drawing.Font("Consolas", 8.25!)
        Me.TxtLog.Location = New System.Drawing.Point(12, 290)
        Me.TxtLog.Multiline = True
        Me.TxtLog.Name = "TxtLog"
        Me.TxtLog.ReadOnly = True
        Me.TxtLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxtLog.Size = New System.Drawing.Size(760, 200)
        Me.TxtLog.TabIndex = 2
        Me.TxtLog.WordWrap = False
        '
        'BtnFechar
        '
        Me.BtnFechar.Location = New System.Drawing.Point(677, 500)
        Me.BtnFechar.Name = "BtnFechar"
        Me.BtnFechar.Size = New System.Drawing.Size(95, 28)
        Me.BtnFechar.TabIndex = 0
        Me.BtnFechar.Text = "Fechar"
        Me.BtnFechar.UseVisualStyleBackColor = True
        '
        'QuadroAvisosForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(785, 540)
        Me.Controls.Add(Me.BtnFechar)
        Me.Controls.Add(Me.TxtLog)
        Me.Controls.Add(Me.LblLog)
        Me.Controls.Add(Me.TxtResumo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "QuadroAvisosForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Quadro de Avisos"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxtResumo As TextBox
    Friend WithEvents LblLog As Label
    Friend WithEvents TxtLog As TextBox
    Friend WithEvents BtnFechar As Button
End Class
