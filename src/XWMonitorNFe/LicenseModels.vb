''' <summary>
''' Enumerates license states as one coarse status, plus a separate, finer reason describing why a
''' license check failed.
''' </summary>
Public Enum XWLicenseStatus
    Trial
    Active
    Expired
    Invalid
    FraudSuspected
End Enum

Public Enum XWLicenseFailureReason
    None
    MissingLicense
    InvalidLicenseFile
    MissingPublicKey
    InvalidSignature
    ProductMismatch
    DeviceMismatch
    NotYetValid
    Expired
    TrialExpired
    ClockRollbackDetected
    OnlineValidationFailed
End Enum
