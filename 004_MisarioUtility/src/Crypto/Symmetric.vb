Imports System.Security.Cryptography
Imports Misario.Utility.IO

Namespace Crypto

    ''' <summary>
    ''' Encrypts and decrypts with the chosen symmetric algorithm in CBC mode with PKCS7 padding.
    ''' Key and IntializationVector must be set first, unless the default IV was asked for. An IV
    ''' longer than the algorithm's block is cut to the block size.
    ''' </summary>
    Public Class Symmetric
        Private _Provider As enumSymmetricProvider
        Private _IV As Buffer
        Private _Key As Buffer

        Public Property IntializationVector() As Buffer
            Get
                Return _IV
            End Get
            Set(ByVal value As Buffer)
                _IV = value
            End Set
        End Property

        Public Property Key() As Buffer
            Get
                Return _Key
            End Get
            Set(ByVal value As Buffer)
                _Key = value
            End Set
        End Property

        Private Function CreateAlgorithm() As SymmetricAlgorithm
            Select Case _Provider
                Case enumSymmetricProvider.DES : Return DES.Create
                Case enumSymmetricProvider.RC2 : Return RC2.Create
                Case enumSymmetricProvider.TripleDES : Return TripleDES.Create
                Case Else : Return Rijndael.Create
            End Select
        End Function

        Private Function Transform(ByVal data As Byte(), ByVal bEncrypt As Boolean) As Buffer
            Using alg As SymmetricAlgorithm = CreateAlgorithm()
                Dim iv(alg.BlockSize \ 8 - 1) As Byte
                Array.Copy(_IV.Bytes, iv, System.Math.Min(iv.Length, _IV.Length))
                Dim t As ICryptoTransform
                If bEncrypt Then
                    t = alg.CreateEncryptor(_Key.Bytes, iv)
                Else
                    t = alg.CreateDecryptor(_Key.Bytes, iv)
                End If
                Using t
                    Return New Buffer(t.TransformFinalBlock(data, 0, data.Length))
                End Using
            End Using
        End Function

        Private Shared Function ReadAll(ByVal s As System.IO.Stream) As Byte()
            Using ms As New System.IO.MemoryStream
                s.CopyTo(ms)
                Return ms.ToArray
            End Using
        End Function

        Public Function Encrypt(ByVal data As Buffer) As Buffer
            Return Transform(data.Bytes, True)
        End Function

        Public Function Encrypt(ByVal s As System.IO.Stream) As Buffer
            Return Transform(ReadAll(s), True)
        End Function

        Public Function Decrypt(ByVal data As Buffer) As Buffer
            Return Transform(data.Bytes, False)
        End Function

        Public Function Decrypt(ByVal s As System.IO.Stream) As Buffer
            Return Transform(ReadAll(s), False)
        End Function

        ''' <summary>
        ''' With useDefaultIV the IV is CryptoHelpers' default vector.
        ''' </summary>
        Public Sub New(ByVal provider As enumSymmetricProvider, ByVal useDefaultIV As Boolean)
            _Provider = provider
            If useDefaultIV Then _IV = CryptoHelpers.GetSymmetricInitializationVector("")
        End Sub
    End Class

End Namespace
