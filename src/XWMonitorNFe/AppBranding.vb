''' <summary>
''' Gives each window the application's icon. The icon art is missing: AppIcon.ico is a blank
''' placeholder, embedded in the program.
''' </summary>
Public Module AppBranding
    Private _icone As Icon

    Public Sub AplicarIcone(form As Form)
        If _icone Is Nothing Then
            Using stream = GetType(AppBranding).Assembly.GetManifestResourceStream("XWMonitorNFe.AppIcon.ico")
                _icone = New Icon(stream)
            End Using
        End If

        form.Icon = _icone
    End Sub
End Module
