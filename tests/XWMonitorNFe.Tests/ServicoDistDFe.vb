''' <summary>
''' Runs the distribution service stand-in of stubs/ on the port of the tests' config, serving a
''' documents folder of its own.
''' </summary>
Public NotInheritable Class ServicoDistDFe
    Implements IDisposable

    Public ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "xwmonitor-distdfe-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _processo As Process

    Public Sub New(raiz As String)
        Directory.CreateDirectory(Pasta)
        _processo = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" 18085 ""{1}""", Path.Combine(raiz, "stubs", "DistDFe", "bin", "Debug", "net48", "DistDFe.exe"), Pasta)) With {
            .UseShellExecute = False,
            .RedirectStandardOutput = True
        })
        ' The first line is written once it listens.
        _processo.StandardOutput.ReadLine()
    End Sub

    ''' <summary>
    ''' Drops a document into the CNPJ's folder; it gets the next NSU.
    ''' </summary>
    Public Sub Publicar(cnpj As String, amostra As String, Optional nome As String = Nothing)
        Dim destino = Path.Combine(Pasta, cnpj)
        Directory.CreateDirectory(destino)
        File.Copy(amostra, Path.Combine(destino, If(nome, Path.GetFileName(amostra))))
        ' Keeps each file's time apart from the one before, for the stand-in's order.
        Threading.Thread.Sleep(20)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _processo.Kill()
        _processo.WaitForExit()
        _processo.Dispose()
    End Sub
End Class
