''' <summary>
''' The SOAP header that carries the caller's identity on every authenticated web method. The
''' caller fills the four fields in plain text, then Encrypt replaces each with its encrypted form.
''' </summary>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace), XmlRoot([Namespace]:=srvSpanky.ServiceNamespace, IsNullable:=False)>
Partial Public Class WebServiceCredentials
    Inherits SoapHeader

    Public Property ComputerName As String
    Public Property Guid As String
    Public Property Username As String
    Public Property Password As String

    ''' <summary>
    ''' Encrypts each field with the server's RSA public key, the key XML that GetPublicKey
    ''' returns (PKCS#1 v1.5 padding), and stores it as base-64 text. Only the holder of the
    ''' matching private key can read the fields back.
    ''' </summary>
    Public Sub Encrypt(ByVal serverPublicKey As String)
        Using rsa As New RSACryptoServiceProvider()
            rsa.FromXmlString(serverPublicKey)
            ComputerName = EncryptField(rsa, ComputerName)
            Guid = EncryptField(rsa, Guid)
            Username = EncryptField(rsa, Username)
            Password = EncryptField(rsa, Password)
        End Using
    End Sub

    Private Shared Function EncryptField(ByVal rsa As RSACryptoServiceProvider, ByVal value As String) As String
        Return Convert.ToBase64String(rsa.Encrypt(System.Text.Encoding.UTF8.GetBytes(If(value, "")), False))
    End Function
End Class
