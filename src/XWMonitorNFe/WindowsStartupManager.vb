' Turns the application's start at Windows sign-in on or off through the current user's Run
' registry key, and reports whether that entry exists. Both methods use the same key and value
' name, so EstaConfigurado reads what Aplicar writes.
Imports Microsoft.Win32

Public Module WindowsStartupManager
    Private Const RunKeyPath As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    Private Const AppRunName As String = "XWMonitorNFe"

    Public Sub Aplicar(ByVal iniciarComWindows As Boolean)
        Using runKey = Registry.CurrentUser.OpenSubKey(RunKeyPath, True)
            If runKey Is Nothing Then
                Return
            End If

            If iniciarComWindows Then
                ' Quoting keeps an executable path containing spaces read as one command.
                runKey.SetValue(AppRunName, Quote(Application.ExecutablePath), RegistryValueKind.String)
            Else
                ' False means no error when the value is already absent.
                runKey.DeleteValue(AppRunName, False)
            End If
        End Using
    End Sub

    Public Function EstaConfigurado() As Boolean
        Using runKey = Registry.CurrentUser.OpenSubKey(RunKeyPath, False)
            If runKey Is Nothing Then
                Return False
            End If
            Return runKey.GetValue(AppRunName) IsNot Nothing
        End Using
    End Function

    Private Function Quote(ByVal value As String) As String
        Return """" & value & """"
    End Function
End Module
