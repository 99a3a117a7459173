''' <summary>
''' Holds one recipient's CNPJ, name, state and certificate thumbprint; CertificadoConfigurado shows
''' "Automatico" when the thumbprint is blank, otherwise the thumbprint itself.
''' </summary>
Public Class MonitorDestinatarioConfig

    Public Property Cnpj As String = String.Empty
    Public Property RazaoSocial As String = String.Empty
    Public Property Uf As String = "SP"
    Public Property CertificadoThumbprint As String = String.Empty

    Public ReadOnly Property CertificadoConfigurado As String
        Get
            If String.IsNullOrWhiteSpace(CertificadoThumbprint) Then
                Return "Automatico"
            End If

            Return CertificadoThumbprint
        End Get
    End Property

End Class
