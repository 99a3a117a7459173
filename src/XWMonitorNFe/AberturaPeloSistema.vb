''' <summary>
''' Hands a file or folder to the system, as the shell does on Windows. Mono's shell execute on
''' Linux looks up xdg-open but never runs it, so there xdg-open is called directly.
''' </summary>
Public Module AberturaPeloSistema
    Public Sub Abrir(caminho As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start(New ProcessStartInfo("xdg-open", """" & caminho & """") With {.UseShellExecute = False})
        Else
            Process.Start(New ProcessStartInfo(caminho) With {.UseShellExecute = True})
        End If
    End Sub
End Module
