' Lists the reasons an Authenticode check can fail, with None (0) meaning no failure.
Namespace Crypto.Authenticode

    ''' <summary>
    ''' AuthenticodeFailureReason Enumeration
    ''' </summary>
    Public Enum enumAuthenticodeFailureReason
        None
        SignatureMissing
        UnrecognizedHashAlgorithm
        SigningCertificateExpired
        SigningCertificateExpiredAtTimestamp
        HashMismatch
        SigningCertificateMissing
        SigningCertificateRootMissing
        SigningCertificateRootNotTrusted
        ''' <summary>
        ''' The implicit members count from 0 to 8, so the explicit 9 and 10 continue without a gap.
        ''' </summary>
        TimestampCertificateRootMissing = 9
        TimestampCertificateRootNotTrusted = 10
    End Enum

End Namespace
