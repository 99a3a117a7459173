' Holds the monitor's settings: identity, certificate lookup values, environment flag, query
' timeout, the three wait intervals, folders and proxy details, with defaults for the timeout and
' intervals. CreateDefault builds a ready instance whose certificate search key and folders all
' come from the normalized Cnpj.
Imports System.IO

Public Class MonitorConfig
    Public Property Cnpj As String
    Public Property CertificadoBusca As String
    Public Property CertificadoThumbprint As String
    Public Property UfAutor As Integer = 35
    Public Property Homologacao As Boolean
    Public Property Timeout As TimeSpan = TimeSpan.FromSeconds(45)
    Public Property IntervaloSemNovidade As TimeSpan = TimeSpan.FromHours(1)
    Public Property IntervaloComNovidade As TimeSpan = TimeSpan.FromMinutes(10)
    Public Property IntervaloErro As TimeSpan = TimeSpan.FromMinutes(15)
    Public Property DiretorioBase As String
    Public Property DiretorioDownload As String
    Public Property ProxyServidor As String
    Public Property ProxyPorta As String
    Public Property ProxyUsuario As String
    Public Property ProxySenha As String

    Public Shared Function CreateDefault(cnpj As String, Optional diretorioBase As String = "") As MonitorConfig
        ' A blank or whitespace diretorioBase falls back to the settings store's default monitor
        ' folder; otherwise the trimmed path is used.
        Dim baseRoot = If(String.IsNullOrWhiteSpace(diretorioBase),
                          MonitorAppSettingsStore.ObterDiretorioPadraoMonitor(),
                          diretorioBase.Trim())
        Dim normalized = MonitorAppSettings.NormalizarCnpj(cnpj)
        ' If normalization leaves nothing, files go straight under the root (root\Downloads)
        ' instead of a per-Cnpj subfolder (root\<cnpj>\Downloads).
        Dim targetDir = If(String.IsNullOrWhiteSpace(normalized),
                           baseRoot,
                           Path.Combine(baseRoot, normalized))
        Return New MonitorConfig With {
            .Cnpj = normalized,
            .CertificadoBusca = normalized,
            .DiretorioBase = targetDir,
            .DiretorioDownload = Path.Combine(targetDir, "Downloads")
        }
    End Function
End Class
