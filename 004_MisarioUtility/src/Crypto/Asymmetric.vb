Imports System.Security.Cryptography

Namespace Crypto

    Public Class Asymmetric

        ''' <summary>
        ''' Fills both containers with a new RSA key pair.
        ''' </summary>
        Public Sub GenerateNewKeyset(ByRef pub As PublicKey, ByRef priv As PrivateKey)
            Using rsa As New RSACryptoServiceProvider
                rsa.PersistKeyInCsp = False
                pub = New PublicKey(rsa.ExportParameters(False))
                priv = New PrivateKey(rsa.ExportParameters(True))
            End Using
        End Sub

        Public Sub New()
        End Sub
    End Class

End Namespace
