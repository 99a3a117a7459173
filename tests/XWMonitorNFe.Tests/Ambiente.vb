Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test is a first run of the program: HOME and XDG_CONFIG_HOME point at a profile of this
''' test run (licence and trial state, Mono's certificate store and registry), the licence folder
''' starts empty, and the settings file, whose folder Mono fixes under /usr/share, is put aside and
''' restored afterwards.
''' </summary>
Public MustInherit Class TesteDoPrograma
    Implements IDisposable

    Public Const Cnpj As String = "12345678000190"
    Public Const RazaoSocial As String = "EMPRESA DESTINATARIA TESTE LTDA"
    Protected Shared ReadOnly Raiz As String
    Private Shared ReadOnly Abertos As String
    Protected ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "xwmonitor-teste-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _arquivoSettings As String = Path.Combine(MonitorAppSettingsStore.ObterDiretorioConfiguracao(), "app-settings.txt")
    Private ReadOnly _settingsOriginais As String

    Shared Sub New()
        Dim perfil = Path.Combine(Path.GetTempPath(), "xwmonitor-perfil-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("HOME", perfil)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(perfil, ".config"))
        ' The system's opener only notes what it is handed.
        Directory.CreateDirectory(perfil)
        File.WriteAllText(Path.Combine(perfil, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & Path.Combine(perfil, "abertos.txt") & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(perfil, "xdg-open") & """").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", perfil & ":" & Environment.GetEnvironmentVariable("PATH"))
        Abertos = Path.Combine(perfil, "abertos.txt")
        Raiz = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(Raiz, "XWMonitorNFe.sln"))
            Raiz = Path.GetDirectoryName(Raiz.TrimEnd("/"c))
        Loop
    End Sub

    Protected Sub New()
        If File.Exists(_arquivoSettings) Then
            _settingsOriginais = File.ReadAllText(_arquivoSettings)
            File.Delete(_arquivoSettings)
        End If

        Dim licenca = XWLicenseManager.GetLicenseDirectory()
        If Directory.Exists(licenca) Then Directory.Delete(licenca, True)
        Directory.CreateDirectory(Pasta)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            Dim principal = TryCast(form, Form1)
            If principal IsNot Nothing Then principal.MenuSair.PerformClick()
            form.Dispose()
        Next

        If _settingsOriginais Is Nothing Then
            File.Delete(_arquivoSettings)
        Else
            File.WriteAllText(_arquivoSettings, _settingsOriginais)
        End If
    End Sub

    ''' <summary>
    ''' Saves settings with the test recipient selected, files under Pasta, and neither timer nor
    ''' tray unless the test asks.
    ''' </summary>
    Protected Function SalvarSettings(Optional ajustar As Action(Of MonitorAppSettings) = Nothing) As MonitorAppSettings
        Dim settings As New MonitorAppSettings With {
            .DiretorioBase = Pasta,
            .MonitoramentoAutomatico = False,
            .MinimizarParaBandeja = False,
            .NotificacaoAudivel = False
        }
        settings.SalvarDestinatario(New MonitorDestinatarioConfig With {.Cnpj = Cnpj, .RazaoSocial = RazaoSocial, .Uf = "SP"})
        If ajustar IsNot Nothing Then ajustar(settings)
        Call New MonitorAppSettingsStore().Save(settings)
        Return settings
    End Function

    Protected Shared Function AbrirForm1() As Form1
        Dim form As New Form1()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Protected Shared Function Amostra(nome As String) As String
        Dim dados = Path.Combine(Raiz, "tests", "XWMonitorNFe.Tests", "Dados", nome)
        Return If(File.Exists(dados), dados, Path.Combine(Raiz, "stubs", "DistDFe", "documentos", Cnpj, nome))
    End Function

    Protected ReadOnly Property PastaDownloads As String
        Get
            Return Path.Combine(Pasta, Cnpj, "Downloads")
        End Get
    End Property

    ''' <summary>
    ''' Puts a sample where the query leaves documents, under the name it gives them.
    ''' </summary>
    Protected Function CopiarParaDownloads(amostraNome As String, schema As String) As String
        Directory.CreateDirectory(PastaDownloads)
        Dim destino = Path.Combine(PastaDownloads, Path.GetFileNameWithoutExtension(amostraNome) & "_" & schema & ".xml")
        File.Copy(Amostra(amostraNome), destino, True)
        Return destino
    End Function

    ''' <summary>
    ''' Waits for the system's opener to be handed the path.
    ''' </summary>
    Protected Shared Sub EsperarAbertura(caminho As String)
        For tentativa = 1 To 100
            If File.Exists(Abertos) AndAlso File.ReadAllLines(Abertos).Contains(caminho) Then Return
            Threading.Thread.Sleep(50)
        Next
        Assert.Fail("Nao foi aberto: " & caminho)
    End Sub

    Protected Shared Sub CriarCertificado(cnpjCertificado As String)
        Using processo = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(Raiz, "stubs", "criar-certificado.sh") & """ " & cnpjCertificado) With {.UseShellExecute = False})
            processo.WaitForExit()
            Assert.Equal(0, processo.ExitCode)
        End Using
    End Sub

    ''' <summary>
    ''' A private WithEvents field of the form, which VB keeps behind a property of that name.
    ''' </summary>
    Protected Shared Function Campo(Of T)(objeto As Object, nome As String) As T
        Return DirectCast(objeto.GetType().GetProperty(nome, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objeto), T)
    End Function
End Class

''' <summary>
''' Answers the windows that a step opens while it runs: a timer, ticking inside their modal loops,
''' closes each message box, noting "caption: text", and hands any other new window to the handler.
''' </summary>
Public NotInheritable Class Janelas
    Implements IDisposable

    Private ReadOnly _timer As New Timer() With {.Interval = 50}
    Private ReadOnly _vistas As New HashSet(Of Form)()
    Public ReadOnly Property Mensagens As New List(Of String)()

    Public Sub New(Optional tratar As Action(Of Form) = Nothing)
        _vistas.UnionWith(Application.OpenForms.Cast(Of Form)())
        AddHandler _timer.Tick,
            Sub()
                For Each form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not _vistas.Contains(f)).ToList()
                    _vistas.Add(form)
                    Dim texto = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If texto IsNot Nothing Then
                        Mensagens.Add(form.Text & ": " & CStr(texto.GetValue(form)))
                        form.BeginInvoke(New Action(AddressOf form.Close))
                    ElseIf tratar IsNot Nothing Then
                        Dim janela = form
                        form.BeginInvoke(New Action(Sub() tratar(janela)))
                    End If
                Next
            End Sub
        _timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
