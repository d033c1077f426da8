Imports System.Security.Cryptography
Imports Misario.Utility.Crypto

Namespace PKCS7

    ''' <summary>
    ''' Holds a status value, a status text and a failure text, with both texts starting as
    ''' String.Empty.
    ''' </summary>
    Public Class PKIStatusInfo
        Private _Status As PKIStatus
        Private _StatusString As String = String.Empty
        Private _FailInfo As String = String.Empty
        Public Sub New(ByVal asn1 As ASN1)

        End Sub
    End Class

    Public Class TimestampInfo
        Public Sub New(ByVal asn1 As ASN1)

        End Sub
    End Class
End Namespace
