''' <summary>
''' Holds the outcome of a license check and caches one such outcome for the whole process. The
''' result class stores status, reason, customer, date and file-path fields, and derives usability
''' and a display label from the status alone. The module keeps a single shared result:
''' CurrentStatus fills it lazily on first read, while Initialize and Refresh always run a new
''' validation and replace whatever was cached.
''' </summary>
Public Class XWLicenseValidationResult
    Public Property Status As XWLicenseStatus
    Public Property FailureReason As XWLicenseFailureReason
    Public Property Message As String = String.Empty
    Public Property LicenseId As String = String.Empty
    Public Property CustomerId As String = String.Empty
    Public Property CustomerName As String = String.Empty
    Public Property ValidFromUtc As DateTimeOffset?
    Public Property ExpiresAtUtc As DateTimeOffset?
    Public Property CheckedAtUtc As DateTimeOffset
    Public Property DaysRemaining As Integer
    Public Property LicenseFilePath As String = String.Empty
    Public Property TrialStateFilePath As String = String.Empty

    Public ReadOnly Property IsUsable As Boolean
        Get
            ' Only Trial and Active count as usable; Expired, FraudSuspected and every other
            ' status give False, which also makes RequiresActivation True.
            Return Status = XWLicenseStatus.Trial OrElse Status = XWLicenseStatus.Active
        End Get
    End Property

    Public ReadOnly Property RequiresActivation As Boolean
        Get
            Return Not IsUsable
        End Get
    End Property

    Public ReadOnly Property StatusText As String
        Get
            Select Case Status
                Case XWLicenseStatus.Trial
                    Return "Trial"
                Case XWLicenseStatus.Active
                    Return "Licenca ativa"
                Case XWLicenseStatus.Expired
                    Return "Licenca expirada"
                Case XWLicenseStatus.FraudSuspected
                    Return "Licenca bloqueada"
                ' Any status not matched above, including failure values without their own label,
                ' is shown as an invalid license.
                Case Else
                    Return "Licenca invalida"
            End Select
        End Get
    End Property
End Class

Public Module XWMonitorLicenseContext
    Private _currentStatus As XWLicenseValidationResult

    Public ReadOnly Property CurrentStatus As XWLicenseValidationResult
        Get
            ' Validation runs here only on the first read; later reads return the cached result
            ' until Initialize or Refresh replaces it.
            If _currentStatus Is Nothing Then
                _currentStatus = XWLicenseManager.Validate()
            End If

            Return _currentStatus
        End Get
    End Property

    Public Function Initialize() As XWLicenseValidationResult
        _currentStatus = XWLicenseManager.Validate()
        Return _currentStatus
    End Function

    Public Function Refresh() As XWLicenseValidationResult
        Return Initialize()
    End Function
End Module
