Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' Read-only board that fills two text boxes once, at construction: a summary of the selected
''' recipient, monitor state and downloaded documents, and the tail of the monitor log.
''' </summary>
Public Class QuadroAvisosForm
    ''' <summary>
    ''' Number of trailing log lines shown; a shorter log is shown whole.
    ''' </summary>
    Private Const LinhasDeLog As Integer = 15

    ''' <summary>
    ''' Shows the summary of what it is handed; it reads nothing else but monitor.log.
    ''' </summary>
    Public Sub New(settings As MonitorAppSettings, documentos As List(Of DocumentoFiscalResumo), estado As MonitorState, config As MonitorConfig)
        InitializeComponent()
        AppBranding.AplicarIcone(Me)
        ' Null documents or state are replaced by an empty list and a new MonitorState, so the
        ' board shows zero documents and default counters instead of failing; config has no such
        ' guard and must be set, since both this line and the next read its DiretorioBase.
        TxtResumo.Text = MontarResumo(settings, If(documentos, New List(Of DocumentoFiscalResumo)()), If(estado, New MonitorState()), config)
        ' The log is read from the base folder, not from the downloads folder shown in the
        ' summary.
        TxtLog.Text = LerUltimasLinhasLog(Path.Combine(config.DiretorioBase, "monitor.log"))
    End Sub

    ''' <summary>
    ''' Writes blocks of lines separated by blank lines: recipient and certificate, query times and
    ''' NSU counters, document count and total with a count per status, the two folders, and the
    ''' automatic monitor setting.
    ''' </summary>
    Private Shared Function MontarResumo(settings As MonitorAppSettings, documentos As List(Of DocumentoFiscalResumo), estado As MonitorState, config As MonitorConfig) As String
        Dim destinatario = settings.ObterDestinatarioSelecionado()
        Dim linhas As New StringBuilder()

        linhas.AppendLine(String.Format("Destinatario: {0} - {1} ({2}) | Certificado: {3}", destinatario.Cnpj, destinatario.RazaoSocial, destinatario.Uf, destinatario.CertificadoConfigurado))
        linhas.AppendLine()
        ' Dates go through Form1's shared formatter, so the board and the main window show them
        ' the same way.
        linhas.AppendLine("Ultima consulta: " & Form1.FormatarDataMonitor(estado.UltimaConsultaEm))
        linhas.AppendLine("Proxima consulta permitida: " & Form1.FormatarDataMonitor(estado.ProximaConsultaPermitidaEm))
        ' The pending estimate is computed by the monitor class from the same two counters printed
        ' beside it.
        linhas.AppendLine(String.Format("ultNSU: {0} | maxNSU: {1} | NSUs pendentes (estimativa): {2}", estado.UltimoNsu, estado.MaxNsu, DistribuicaoDFeMonitor.CalcularQuantidadePendenteEstimada(estado.UltimoNsu, estado.MaxNsu)))
        linhas.AppendLine()
        ' The total is formatted with the pt-BR culture whatever the machine's culture, so a sum
        ' of 1186.26 prints as R$ 1.186,26; with no documents it prints R$ 0,00.
        linhas.AppendLine(String.Format("Documentos baixados: {0} | Valor total: {1}", documentos.Count, documentos.Sum(Function(doc) doc.ValorTotal).ToString("C2", New CultureInfo("pt-BR"))))
        ' Blank or missing statuses are counted under "Sem status". Groups sort by key with
        ' default string ordering, so that label falls among the others alphabetically. An empty
        ' list writes no status lines.
        For Each grupo In documentos.GroupBy(Function(doc) If(String.IsNullOrWhiteSpace(doc.SituacaoNFe), "Sem status", doc.SituacaoNFe)).OrderBy(Function(g) g.Key)
            linhas.AppendLine(String.Format("  {0}: {1}", grupo.Key, grupo.Count()))
        Next
        linhas.AppendLine()
        linhas.AppendLine("Pasta base: " & config.DiretorioBase)
        linhas.AppendLine("Pasta de downloads: " & config.DiretorioDownload)
        linhas.AppendLine()
        linhas.AppendLine(String.Format("Monitor automatico: {0} | Intervalo: {1} min", If(settings.MonitoramentoAutomatico, "ativo", "inativo"), settings.IntervaloMonitoramentoAutomaticoMinutos))

        Return linhas.ToString()
    End Function

    ''' <summary>
    ''' Returns the last LinhasDeLog lines joined with the platform newline, or a message naming the
    ''' path when the log does not exist yet.
    ''' </summary>
    Private Shared Function LerUltimasLinhasLog(caminhoLog As String) As String
        If Not File.Exists(caminhoLog) Then
            Return "Nenhuma consulta registrada em " & caminhoLog
        End If

        Dim linhas = File.ReadAllLines(caminhoLog)
        Return String.Join(Environment.NewLine, linhas.Skip(Math.Max(0, linhas.Length - LinhasDeLog)))
    End Function

    Private Sub BtnFechar_Click(sender As Object, e As EventArgs) Handles BtnFechar.Click
        Close()
    End Sub
End Class
