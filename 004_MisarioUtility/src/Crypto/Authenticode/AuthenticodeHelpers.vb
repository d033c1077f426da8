Namespace Crypto.Authenticode

    ''' <summary>
    ''' What an Authenticode check found out about a file.
    ''' </summary>
    Public Class VerificationDetails2
        Public Property Description As String = ""
        Public Property Signer As String = ""
        Public Property ElapsedSeconds As Double = 0
        Public Property FailureReason As enumAuthenticodeFailureReason = enumAuthenticodeFailureReason.None
    End Class

    Public Class AuthenticodeHelpers

        ''' <summary>
        ''' The managed Authenticode check comes with the downloads issue; until then no file
        ''' passes, so the signature rule stays in force.
        ''' </summary>
        Public Shared Function VerifyManaged(ByVal sFilePath As String, ByVal bOffline As Boolean, ByRef details As VerificationDetails2) As Boolean
            details = New VerificationDetails2
            Return False
        End Function

    End Class

End Namespace
