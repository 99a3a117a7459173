' Shows an informational tray balloon for eight seconds, optionally preceded by the system
' asterisk sound.
Imports System.Media

Public Module MonitorNotificationService
    Public Sub Notificar(notifyIcon As NotifyIcon, titulo As String, mensagem As String, audivel As Boolean)
        If notifyIcon Is Nothing Then
            Return
        End If

        If audivel Then
            ' Sound failures are swallowed so the balloon still appears.
            Try
                SystemSounds.Asterisk.Play()
            Catch
            End Try
        End If

        notifyIcon.BalloonTipTitle = titulo
        notifyIcon.BalloonTipText = mensagem
        notifyIcon.BalloonTipIcon = ToolTipIcon.Info
        notifyIcon.ShowBalloonTip(8000)
    End Sub
End Module
