' Persists a MonitorState as key=value lines in estado.txt under the config's base folder. Load
' accepts a missing file, malformed lines, unknown keys and unparsable dates, keeping the defaults
' for anything it cannot read. Save rewrites every key, with timestamps in the round-trip "o"
' format so Load can parse them back.
Imports System.Globalization
Imports System.IO
Imports System.Text

Public Class MonitorStateStore
    Private ReadOnly _config As MonitorConfig
    Private ReadOnly _stateFile As String

    Public Sub New(config As MonitorConfig)
        _config = config
        ' Creating the folder here lets the first Save succeed on a fresh install.
        Directory.CreateDirectory(_config.DiretorioBase)
        _stateFile = Path.Combine(_config.DiretorioBase, "estado.txt")
    End Sub

    Public Function Load() As MonitorState
        If Not File.Exists(_stateFile) Then
            Return New MonitorState()
        End If
        Dim lines = File.ReadAllLines(_stateFile)
        Dim state As New MonitorState()
        For Each line In lines
            ' The limit of 2 keeps any '=' after the first inside the value.
            Dim parts = line.Split(New Char() {"="c}, 2)
            If parts.Length <> 2 Then
                Continue For
            End If
            Dim key = parts(0).Trim()
            Dim value = parts(1).Trim()
            Select Case key
                Case "UltimoNsu"
                    state.UltimoNsu = value
                Case "MaxNsu"
                    state.MaxNsu = value
                Case "UltimaConsultaEm"
                    Dim dto As DateTimeOffset
                    ' RoundtripKind preserves the offset written by Save's "o" format; a failed
                    ' parse keeps MinValue.
                    If DateTimeOffset.TryParse(value, Nothing, DateTimeStyles.RoundtripKind, dto) Then
                        state.UltimaConsultaEm = dto
                    End If
                Case "ProximaConsultaPermitidaEm"
                    Dim dto As DateTimeOffset
                    If DateTimeOffset.TryParse(value, Nothing, DateTimeStyles.RoundtripKind, dto) Then
                        state.ProximaConsultaPermitidaEm = dto
                    End If
            End Select
        Next
        Return state
    End Function

    Public Sub Save(state As MonitorState)
        ' Repeated here in case the folder was removed after construction.
        Directory.CreateDirectory(_config.DiretorioBase)
        Dim lines = {
            "UltimoNsu=" & state.UltimoNsu,
            "MaxNsu=" & state.MaxNsu,
            "UltimaConsultaEm=" & state.UltimaConsultaEm.ToString("o", CultureInfo.InvariantCulture),
            "ProximaConsultaPermitidaEm=" & state.ProximaConsultaPermitidaEm.ToString("o", CultureInfo.InvariantCulture)
        }
        ' Overwrites the whole file, encoded as UTF-8 without a byte-order mark.
        File.WriteAllLines(_stateFile, lines, New UTF8Encoding(False))
    End Sub
End Class
