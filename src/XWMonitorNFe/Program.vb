''' <summary>
''' Turns on visual styles and GDI+ text rendering, then runs Form1 as the main window until it
''' closes.
''' </summary>
Public Module Program
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New Form1())
    End Sub
End Module
