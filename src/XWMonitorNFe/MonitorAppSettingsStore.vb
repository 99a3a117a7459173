' Persists monitor settings as key=value lines in app-settings.txt under the common application
' data folder, and rebuilds a MonitorAppSettings from them. The constructor fixes the file path
' and may seed it with a copy from the application's base directory. Load then parses each line,
' keeping the object's defaults for values that do not parse, and Save writes every field back.
' The proxy password passes through ProtegerSenha and DesprotegerSenha so only its DPAPI form
' reaches disk. Each recipient is one Destinatario line, encoded by SerializarDestinatario and
' decoded by DesserializarDestinatario.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Class MonitorAppSettingsStore
    ''' <summary>
    ''' Full path of the settings file, set once in the constructor and shared by Load, Save and the
    ''' migration step.
    ''' </summary>
    Private ReadOnly _arquivo As String

    Public Sub New()
        Dim diretorioConfiguracao = ObterDiretorioConfiguracao()
        ' CreateDirectory does nothing if the folder already exists, and it must run before the
        ' migration copy or any Save can write into that folder.
        Directory.CreateDirectory(diretorioConfiguracao)
        _arquivo = Path.Combine(diretorioConfiguracao, "app-settings.txt")
        ' Runs after _arquivo is assigned because it checks and copies into that path.
        MigrarConfiguracaoLegadaSeNecessario()
    End Sub

    Public Function Load() As MonitorAppSettings
        Dim settings As New MonitorAppSettings()
        ' On first run the defaults are written out at once, so the next Load finds a file.
        If Not File.Exists(_arquivo) Then
            Save(settings)
            Return settings
        End If

        For Each linha In File.ReadAllLines(_arquivo, Encoding.UTF8)
            ' A limit of 2 splits only at the first '=', so a value may contain '=' (Base64
            ' password padding, for instance); " ProxyUsuario = a=b " gives key "ProxyUsuario" and
            ' value "a=b" after trimming. Lines without '=' and unknown keys are ignored, and a
            ' repeated scalar key keeps its last value.
            Dim partes = linha.Split(New Char() {"="c}, 2)
            If partes.Length = 2 Then
                Dim chave = partes(0).Trim()
                Dim valor = partes(1).Trim()

                Select Case chave
                    Case "Cnpj"
                        settings.Cnpj = valor
                    Case "RazaoSocial"
                        settings.RazaoSocial = valor
                    Case "Uf"
                        settings.Uf = valor
                    Case "CnpjSelecionado"
                        settings.CnpjSelecionado = MonitorAppSettings.NormalizarCnpj(valor)
                    Case "DiretorioBase"
                        settings.DiretorioBase = valor
                    Case "ProxyServidor"
                        settings.ProxyServidor = valor
                    Case "ProxyPorta"
                        settings.ProxyPorta = valor
                    Case "ProxyUsuario"
                        settings.ProxyUsuario = valor
                    Case "ProxySenha"
                        settings.ProxySenha = DesprotegerSenha(valor)
                    Case "IntervaloComNovidadeMinutos"
                        ' Each numeric field passes its current default as the fallback, so an
                        ' empty or non-numeric value leaves the default in place.
                        settings.IntervaloComNovidadeMinutos = InteiroSeguro(valor, settings.IntervaloComNovidadeMinutos)
                    Case "IntervaloSemNovidadeMinutos"
                        settings.IntervaloSemNovidadeMinutos = InteiroSeguro(valor, settings.IntervaloSemNovidadeMinutos)
                    Case "IntervaloErroMinutos"
                        settings.IntervaloErroMinutos = InteiroSeguro(valor, settings.IntervaloErroMinutos)
                    Case "RegistrosPorPagina"
                        settings.RegistrosPorPagina = InteiroSeguro(valor, settings.RegistrosPorPagina)
                    Case "MinimizarParaBandeja"
                        settings.MinimizarParaBandeja = BooleanoSeguro(valor, settings.MinimizarParaBandeja)
                    Case "IniciarComWindows"
                        settings.IniciarComWindows = BooleanoSeguro(valor, settings.IniciarComWindows)
                    Case "NotificacaoAudivel"
                        settings.NotificacaoAudivel = BooleanoSeguro(valor, settings.NotificacaoAudivel)
                    Case "MonitoramentoAutomatico"
                        settings.MonitoramentoAutomatico = BooleanoSeguro(valor, settings.MonitoramentoAutomatico)
                    Case "IntervaloMonitoramentoAutomaticoMinutos"
                        settings.IntervaloMonitoramentoAutomaticoMinutos = InteiroSeguro(valor, settings.IntervaloMonitoramentoAutomaticoMinutos)
                    ' Unlike the scalar keys, every valid Destinatario line is appended, so
                    ' repeats accumulate instead of overwriting; malformed entries come back as
                    ' Nothing and are dropped.
                    Case "Destinatario"
                        Dim destinatario = DesserializarDestinatario(valor)
                        If Not destinatario Is Nothing Then
                            settings.Destinatarios.Add(destinatario)
                        End If

                End Select
            End If
        Next

        ' These run only after all lines are read, so they see the complete recipient list and the
        ' stored CnpjSelecionado.
        settings.MigrarDestinatarioLegadoSeExistir()
        settings.SelecionarCnpj(settings.CnpjSelecionado)
        Return settings
    End Function

    Public Sub Save(settings As MonitorAppSettings)
        ' Both calls run on the caller's object before any line is built, so whatever they change
        ' is in place when the fields are read below.
        settings.NormalizarDestinatarios()
        settings.ObterDestinatarioSelecionado()
        ' Booleans are written as "True" or "False" and integers with the invariant culture, the
        ' forms BooleanoSeguro and InteiroSeguro parse back. A key left out of this list would
        ' revert to its default on the next Load.
        Dim linhas As New List(Of String) From {
            "Cnpj=" & settings.Cnpj,
            "RazaoSocial=" & settings.RazaoSocial,
            "Uf=" & settings.Uf,
            "CnpjSelecionado=" & settings.CnpjSelecionado,
            "DiretorioBase=" & settings.DiretorioBase,
            "ProxyServidor=" & settings.ProxyServidor,
            "ProxyPorta=" & settings.ProxyPorta,
            "ProxyUsuario=" & settings.ProxyUsuario,
            "ProxySenha=" & ProtegerSenha(settings.ProxySenha),
            "IntervaloComNovidadeMinutos=" & settings.IntervaloComNovidadeMinutos.ToString(CultureInfo.InvariantCulture),
            "IntervaloSemNovidadeMinutos=" & settings.IntervaloSemNovidadeMinutos.ToString(CultureInfo.InvariantCulture),
            "IntervaloErroMinutos=" & settings.IntervaloErroMinutos.ToString(CultureInfo.InvariantCulture),
            "RegistrosPorPagina=" & settings.RegistrosPorPagina.ToString(CultureInfo.InvariantCulture),
            "MinimizarParaBandeja=" & settings.MinimizarParaBandeja.ToString(CultureInfo.InvariantCulture),
            "IniciarComWindows=" & settings.IniciarComWindows.ToString(CultureInfo.InvariantCulture),
            "NotificacaoAudivel=" & settings.NotificacaoAudivel.ToString(CultureInfo.InvariantCulture),
            "MonitoramentoAutomatico=" & settings.MonitoramentoAutomatico.ToString(CultureInfo.InvariantCulture),
            "IntervaloMonitoramentoAutomaticoMinutos=" & settings.IntervaloMonitoramentoAutomaticoMinutos.ToString(CultureInfo.InvariantCulture)
        }

        ' Recipients are stored sorted by RazaoSocial, so Load rebuilds the list in that order
        ' rather than in the caller's order.
        For Each destinatario In settings.Destinatarios.OrderBy(Function(item) item.RazaoSocial)
            linhas.Add("Destinatario=" & SerializarDestinatario(destinatario))
        Next

        ' Replaces the whole file and writes no BOM; Load's UTF-8 reader reads it the same way
        ' with or without one.
        File.WriteAllLines(_arquivo, linhas, New UTF8Encoding(False))
    End Sub

    Public Shared Function ObterDiretorioBaseEfetivo(settings As MonitorAppSettings) As String
        ' A null settings object and a blank DiretorioBase both fall back to the default folder; a
        ' value that is set is returned trimmed.
        If Not settings Is Nothing AndAlso Not String.IsNullOrWhiteSpace(settings.DiretorioBase) Then
            Return settings.DiretorioBase.Trim()
        End If

        Return ObterDiretorioPadraoMonitor()
    End Function

    Public Shared Function ObterDiretorioPadraoMonitor() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                            "XWCore",
                            "VALDANOR-Monitor-NFe",
                            "MonitorNFe")
    End Function

    Public Shared Function ObterDiretorioConfiguracao() As String
        ' The configuration folder and the default base folder are the same path, so the settings
        ' file sits with the monitor data unless DiretorioBase points elsewhere.
        Return ObterDiretorioPadraoMonitor()
    End Function

    Private Sub MigrarConfiguracaoLegadaSeNecessario()
        ' An existing file is never replaced, so the copy happens at most once.
        If File.Exists(_arquivo) Then
            Return
        End If

        Dim arquivoLegado = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MonitorNFe", "app-settings.txt")
        If File.Exists(arquivoLegado) Then
            File.Copy(arquivoLegado, _arquivo, False)
        End If
    End Sub

    Private Function InteiroSeguro(valor As String, padrao As Integer) As Integer
        Dim numero As Integer
        ' NumberStyles.Integer accepts surrounding spaces and a leading sign, so "-5" yields -5,
        ' while "1,5" or "abc" yield padrao.
        If Integer.TryParse(valor, NumberStyles.Integer, CultureInfo.InvariantCulture, numero) Then
            Return numero
        End If

        Return padrao
    End Function

    Private Function BooleanoSeguro(valor As String, padrao As Boolean) As Boolean
        Dim booleano As Boolean
        ' Boolean.TryParse ignores case, so "true" and "False" both parse, but "1" or "sim" return
        ' padrao.
        If Boolean.TryParse(valor, booleano) Then
            Return booleano
        End If

        Return padrao
    End Function

    ''' <summary>
    ''' The proxy password is kept encrypted for the current Windows user (DPAPI), in Base64.
    ''' </summary>
    Private Shared Function ProtegerSenha(senha As String) As String
        ' An empty or missing password is stored as an empty value, which DesprotegerSenha maps
        ' back to an empty string without calling DPAPI.
        If String.IsNullOrEmpty(senha) Then
            Return String.Empty
        End If

        ' No extra entropy is passed, so only the scope decides who can decrypt. The Base64 output
        ' may end in '=' padding, which Load's single split keeps.
        Return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(senha), Nothing, DataProtectionScope.CurrentUser))
    End Function

    ''' <summary>
    ''' A value that is not a protected password, as written in plain text by earlier versions, is
    ''' read as it is.
    ''' </summary>
    Private Shared Function DesprotegerSenha(valor As String) As String
        If String.IsNullOrEmpty(valor) Then
            Return String.Empty
        End If

        Try
            Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(valor), Nothing, DataProtectionScope.CurrentUser))
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is CryptographicException
            Return valor
        End Try
    End Function

    Private Function DesserializarDestinatario(valor As String) As MonitorDestinatarioConfig
        ' There is no split limit: fewer than three fields counts as malformed, a fourth is the
        ' optional thumbprint, and any further fields are ignored. "X|Empresa A|SP" yields an
        ' empty CertificadoThumbprint.
        Dim partes = valor.Split(New Char() {"|"c})
        If partes.Length < 3 Then
            Return Nothing
        End If

        Return New MonitorDestinatarioConfig With {
            .Cnpj = MonitorAppSettings.NormalizarCnpj(partes(0)),
            .RazaoSocial = Desescapar(partes(1)),
            .Uf = Desescapar(partes(2)),
            .CertificadoThumbprint = If(partes.Length >= 4, Desescapar(partes(3)), String.Empty)
        }
    End Function

    Private Function SerializarDestinatario(destinatario As MonitorDestinatarioConfig) As String
        ' Always writes four fields, with Escapar turning null values into empty strings, so
        ' DesserializarDestinatario finds a thumbprint position on reading back.
        Return String.Join("|", New String() {
            MonitorAppSettings.NormalizarCnpj(destinatario.Cnpj),
            Escapar(destinatario.RazaoSocial),
            Escapar(destinatario.Uf),
            Escapar(destinatario.CertificadoThumbprint)
        })
    End Function

    Private Function Escapar(valor As String) As String
        ' Replaces '|' and line breaks (CRLF, CR or LF) with spaces so a value cannot add fields or
        ' split the line, for example "A|B" becomes "A B". This is lossy: Desescapar only trims and
        ' cannot restore the original.
        Return (If(valor, String.Empty)).Replace("|", " ").Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

    Private Function Desescapar(valor As String) As String
        Return If(valor, String.Empty).Trim()
    End Function
End Class
