' Looks up certificates that have a private key in the current user's personal store and match a
' search term by subject text, subject digits or serial number. FunctObterCertificado picks one
' match, preferring a given thumbprint and otherwise the latest expiry, and logs the outcome to
' the console. ListarCertificadosPorCnpj returns all matches, newest first. Both open the store
' read-only and close it when their Using block ends.
Imports System.Security.Cryptography.X509Certificates

Public Class ObterCertificado
    Public Function FunctObterCertificado(Optional termoBusca As String = Nothing, Optional thumbprintPreferencial As String = Nothing) As X509Certificate2
        Try
            ' A blank term returns Nothing before the store is opened, because the shared filter
            ' would otherwise accept every certificate.
            Dim termo = (If(termoBusca, String.Empty)).Trim()
            If String.IsNullOrWhiteSpace(termo) Then
                Return Nothing
            End If

            Using store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
                store.Open(OpenFlags.ReadOnly)
                Dim certificadosCompativeis = ListarCertificadosCorrespondentes(store, termo)
                Dim thumbprintDesejado = NormalizarThumbprint(thumbprintPreferencial)
                ' Thumbprints are compared after removing whitespace and uppercasing, so "ab 12"
                ' matches "AB12". With no preferred thumbprint the predicate is false for every
                ' item.
                Dim CertificadoX509 = certificadosCompativeis.FirstOrDefault(Function(item) Not String.IsNullOrWhiteSpace(thumbprintDesejado) AndAlso NormalizarThumbprint(item.Thumbprint) = thumbprintDesejado)
                If CertificadoX509 Is Nothing Then
                    ' The fallback picks the match with the latest NotAfter date; an empty list
                    ' leaves Nothing.
                    CertificadoX509 = certificadosCompativeis.OrderByDescending(Function(item) item.NotAfter).FirstOrDefault()
                End If

                If CertificadoX509 Is Nothing Then
                    Console.WriteLine("Certificado nao encontrado.")
                    Return Nothing
                Else
                    Console.WriteLine("Certificado encontrado!")
                    Console.WriteLine("Assunto: " & CertificadoX509.Subject)
                    Console.WriteLine("Emissor: " & CertificadoX509.Issuer)
                    Console.WriteLine("Expira em: " & CertificadoX509.GetExpirationDateString())

                    Return CertificadoX509
                End If

            End Using

        Catch ex As Exception
            ' Any failure, such as the store not opening, is reported on the console and yields
            ' Nothing instead of propagating.
            Console.WriteLine("Erro ao obter certificado: " & ex.Message)
            Return Nothing
        End Try
    End Function

    Public Function ListarCertificadosPorCnpj(cnpj As String) As List(Of X509Certificate2)
        Using store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadOnly)
            ' Unlike FunctObterCertificado, this method does not reject a blank cnpj, which
            ' returns every certificate with a private key. Each result is a new X509Certificate2
            ' built from the store's entry.
            Return ListarCertificadosCorrespondentes(store, cnpj) _
                .OrderByDescending(Function(item) item.NotAfter) _
                .Select(Function(item) New X509Certificate2(item)) _
                .ToList()
        End Using
    End Function

    Private Function ListarCertificadosCorrespondentes(store As X509Store, termoBusca As String) As List(Of X509Certificate2)
        Dim termoNormalizado = (If(termoBusca, String.Empty)).Trim()
        ' Digits-only form of the term, so "12.345.678/0001-99" becomes "12345678000199" and
        ' punctuation does not block a match against the subject's digits.
        Dim somenteDigitosBusca = New String(termoNormalizado.Where(AddressOf Char.IsDigit).ToArray())

        Return store.Certificates _
            .Cast(Of X509Certificate2)() _
            .Where(Function(item) item.HasPrivateKey) _
            .Where(Function(item)
                       If String.IsNullOrWhiteSpace(termoNormalizado) Then
                           Return True
                       End If

                       Dim somenteDigitosSubject = SomenteDigitos(item.Subject)
                       ' The blank-digits guards matter because IndexOf with an empty string
                       ' returns 0, which would match every subject.
                       Return item.Subject.IndexOf(termoNormalizado, StringComparison.OrdinalIgnoreCase) >= 0 _
                           OrElse (Not String.IsNullOrWhiteSpace(somenteDigitosBusca) AndAlso somenteDigitosSubject.IndexOf(somenteDigitosBusca, StringComparison.OrdinalIgnoreCase) >= 0) _
                           OrElse (Not String.IsNullOrWhiteSpace(somenteDigitosBusca) AndAlso item.Subject.IndexOf(somenteDigitosBusca, StringComparison.OrdinalIgnoreCase) >= 0) _
                           OrElse item.SerialNumber.IndexOf(termoNormalizado, StringComparison.OrdinalIgnoreCase) >= 0
                   End Function) _
            .ToList()
    End Function

    Private Function SomenteDigitos(valor As String) As String
        If valor Is Nothing Then
            Return String.Empty
        End If

        Return New String(valor.Where(AddressOf Char.IsDigit).ToArray())
    End Function

    Private Function NormalizarThumbprint(valor As String) As String
        If String.IsNullOrWhiteSpace(valor) Then
            Return String.Empty
        End If

        Return New String(valor.Where(Function(ch) Not Char.IsWhiteSpace(ch)).ToArray()).ToUpperInvariant()
    End Function

End Class
