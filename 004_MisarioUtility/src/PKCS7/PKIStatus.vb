Namespace PKCS7

    ''' <summary>
    ''' Possible returned types from a timestamping server
    ''' </summary>
    Public Enum PKIStatus
        ''' <summary>
        ''' Success, time stamp token present
        ''' </summary>
        granted
        ''' <summary>
        ''' Success, token prest and DN fields not exactly as in request
        ''' </summary>
        grantedWithMods
        ''' <summary>
        ''' Failure of some kind, no token present
        ''' </summary>
        rejection
        ''' <summary>
        ''' Waiting for admin apdoval
        ''' </summary>
        waiting
        ''' <summary>
        ''' Revocation warning, a revocation is imminent
        ''' </summary>
        revocationWarning
        ''' <summary>
        ''' Values 0 to 5 follow the status codes of a timestamp reply, so a received integer maps
        ''' directly; keep this order.
        ''' </summary>
        revocationNotification
    End Enum

End Namespace
