''' <summary>
''' Keeps monitor settings plus a list of recipient companies keyed by digit-only CNPJ, with one
''' selected recipient whose CNPJ, name and state are mirrored into the top-level Cnpj, RazaoSocial
''' and Uf. Each list operation first runs NormalizarDestinatarios to clean entries, drop duplicates
''' and repair the selection. MigrarDestinatarioLegadoSeExistir turns a single-company setup held
''' only in the top-level fields into the first list entry.
''' </summary>
Public Class MonitorAppSettings

    Public Property Cnpj As String = String.Empty
    Public Property RazaoSocial As String = String.Empty
    Public Property Uf As String = String.Empty
    Public Property CnpjSelecionado As String = String.Empty
    ''' <summary>
    ''' NormalizarDestinatarios replaces this list with a new instance, so a reference taken earlier
    ''' may no longer be the stored list.
    ''' </summary>
    Public Property Destinatarios As List(Of MonitorDestinatarioConfig) = New List(Of MonitorDestinatarioConfig)
    Public Property DiretorioBase As String = String.Empty
    Public Property ProxyServidor As String = String.Empty
    Public Property ProxyPorta As String = String.Empty
    Public Property ProxyUsuario As String = String.Empty
    Public Property ProxySenha As String = String.Empty
    Public Property IntervaloComNovidadeMinutos As Integer = 10
    Public Property IntervaloSemNovidadeMinutos As Integer = 60
    Public Property IntervaloErroMinutos As Integer = 15
    Public Property RegistrosPorPagina As Integer = 100
    Public Property MinimizarParaBandeja As Boolean = True
    Public Property IniciarComWindows As Boolean = False
    Public Property NotificacaoAudivel As Boolean = True
    Public Property MonitoramentoAutomatico As Boolean = True
    Public Property IntervaloMonitoramentoAutomaticoMinutos As Integer = 5

    Public Function ObterDestinatarioSelecionado() As MonitorDestinatarioConfig
        NormalizarDestinatarios()

        If Destinatarios.Count = 0 Then
            LimparDestinatarioSelecionado()
            Return Nothing
        End If

        ' If the stored selection matches no entry, the first entry becomes selected and its CNPJ
        ' is kept in CnpjSelecionado.
        Dim Destinatario = Destinatarios.FirstOrDefault(Function(item) String.Equals(item.Cnpj, CnpjSelecionado, StringComparison.OrdinalIgnoreCase))
        If Destinatario Is Nothing Then
            Destinatario = Destinatarios.First()
            CnpjSelecionado = Destinatario.Cnpj
        End If

        ' Copying here keeps the top-level fields in step with the selection, which
        ' NormalizarDestinatarios alone does not do.
        Cnpj = Destinatario.Cnpj
        RazaoSocial = Destinatario.RazaoSocial
        Uf = Destinatario.Uf

        Return Destinatario
    End Function

    Public Sub SelecionarCnpj(cnpj As String)
        Dim CnpjNormalizado = NormalizarCnpj(cnpj)
        ' Input with no digits, such as null or "--", clears the selection; a CNPJ not in the list
        ' instead leaves the current selection untouched.
        If String.IsNullOrWhiteSpace(CnpjNormalizado) Then
            LimparDestinatarioSelecionado()
            Exit Sub
        End If

        NormalizarDestinatarios()
        Dim Destinatario = Destinatarios.FirstOrDefault(Function(item) item.Cnpj = CnpjNormalizado)
        If Destinatario Is Nothing Then
            Return
        End If

        CnpjSelecionado = CnpjNormalizado
        Me.Cnpj = Destinatario.Cnpj
        RazaoSocial = Destinatario.RazaoSocial
        Uf = Destinatario.Uf
    End Sub

    Public Sub SalvarDestinatario(destinatario As MonitorDestinatarioConfig)
        If destinatario Is Nothing Then
            Return
        End If

        ' The caller's object is normalised in place: "12.345.678/0001-90" becomes
        ' "12345678000190", and a value with no digits is ignored.
        destinatario.Cnpj = NormalizarCnpj(destinatario.Cnpj)
        If String.IsNullOrWhiteSpace(destinatario.Cnpj) Then
            Return
        End If

        NormalizarDestinatarios()
        Dim Existente = Destinatarios.FirstOrDefault(Function(item) item.Cnpj = destinatario.Cnpj)
        If Existente Is Nothing Then
            Destinatarios.Add(destinatario)
        Else
            Existente.RazaoSocial = destinatario.RazaoSocial
            Existente.Uf = destinatario.Uf
            Existente.CertificadoThumbprint = destinatario.CertificadoThumbprint
        End If

        SelecionarCnpj(destinatario.Cnpj)
    End Sub

    Public Function RemoverDestinatario(cnpj As String) As Boolean
        Dim CnpjNormalizado = NormalizarCnpj(cnpj)
        NormalizarDestinatarios()

        ' Input that normalises to empty matches nothing, because entries without a CNPJ were
        ' already removed, so the method returns False.
        Dim Destinatario = Destinatarios.FirstOrDefault(Function(item) item.Cnpj = CnpjNormalizado)
        If Destinatario Is Nothing Then
            Return False
        End If

        Destinatarios.Remove(Destinatario)

        ' Removing the selected recipient moves the selection to the first remaining one, or
        ' clears it when none remain; removing another leaves it as is.
        If CnpjSelecionado = CnpjNormalizado Then
            If Destinatarios.Count = 0 Then
                LimparDestinatarioSelecionado()
            Else
                SelecionarCnpj(Destinatarios.First().Cnpj)
            End If
        End If

        Return True
    End Function

    Public Function PossuiDestinatarioCadastrado() As Boolean
        NormalizarDestinatarios()
        Return Destinatarios.Count > 0
    End Function

    Public Sub NormalizarDestinatarios()
        If Destinatarios Is Nothing Then
            Destinatarios = New List(Of MonitorDestinatarioConfig)
        End If

        ' Drops null entries, trims text fields and turns null ones into empty strings, removes
        ' entries whose CNPJ has no digits, and keeps only the first entry per CNPJ in list order.
        Destinatarios = Destinatarios _
            .Where(Function(item) item IsNot Nothing) _
            .Select(Function(item)
                        item.Cnpj = NormalizarCnpj(item.Cnpj)
                        item.RazaoSocial = If(item.RazaoSocial, String.Empty).Trim()
                        item.Uf = If(item.Uf, String.Empty).Trim()
                        item.CertificadoThumbprint = If(item.CertificadoThumbprint, String.Empty).Trim()
                        Return item
                    End Function) _
            .Where(Function(item) Not String.IsNullOrWhiteSpace(item.Cnpj)) _
            .GroupBy(Function(item) item.Cnpj) _
            .Select(Function(group) group.First()) _
            .ToList()

        Cnpj = NormalizarCnpj(Cnpj)

        If Destinatarios.Count = 0 Then
            LimparDestinatarioSelecionado()
            Return
        End If

        ' An empty selection adopts the top-level Cnpj; the next check still replaces it if no
        ' entry carries that CNPJ.
        If String.IsNullOrWhiteSpace(CnpjSelecionado) AndAlso Not String.IsNullOrWhiteSpace(Cnpj) Then
            CnpjSelecionado = Cnpj
        End If

        If String.IsNullOrWhiteSpace(CnpjSelecionado) OrElse Not Destinatarios.Any(Function(item) item.Cnpj = CnpjSelecionado) Then
            CnpjSelecionado = Destinatarios.First().Cnpj
        End If
    End Sub

    Private Sub LimparDestinatarioSelecionado()
        Cnpj = String.Empty
        RazaoSocial = String.Empty
        Uf = String.Empty
        CnpjSelecionado = String.Empty
    End Sub

    Public Sub MigrarDestinatarioLegadoSeExistir()
        ' Taken before NormalizarDestinatarios, which clears the top-level fields while the list is
        ' empty.
        Dim legado As New MonitorDestinatarioConfig With {
            .Cnpj = NormalizarCnpj(Cnpj),
            .RazaoSocial = RazaoSocial,
            .Uf = Uf
        }
        NormalizarDestinatarios()

        ' The legacy values are added only when the list is empty after cleaning, so an existing
        ' list always wins over them.
        If Destinatarios.Count = 0 AndAlso Not String.IsNullOrWhiteSpace(legado.Cnpj) Then
            Destinatarios.Add(legado)
        End If

        ' The first pass cleared the selection, so this pass selects the migrated entry as the
        ' first in the list.
        NormalizarDestinatarios()
    End Sub

    Public Shared Function NormalizarCnpj(valor As String) As String
        If valor Is Nothing Then
            Return String.Empty
        End If

        ' Keeps only characters Char.IsDigit accepts, which includes non-ASCII Unicode decimal
        ' digits.
        Return New String((valor.Where(Function(ch) Char.IsDigit(ch))).ToArray())
    End Function

End Class
