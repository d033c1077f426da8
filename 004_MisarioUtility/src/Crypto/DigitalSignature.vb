Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.IO
Imports System.Xml

Imports Misario.Utility.IO.IOHelpers


Namespace Crypto
Public Class DigitalSignature

#Region "Properties"

    ''' <summary>
    ''' Only set by Verify when the Signature element cannot be loaded. A later successful call does
    ''' not clear it.
    ''' </summary>
    Private _LastException As Exception = Nothing
    Public Property LastException() As Exception
        Get
            Return _LastException
        End Get
        Set(ByVal value As Exception)
            _LastException = value
        End Set
    End Property

#End Region

#Region "Digital Signature"

#Region "GenerateKeys"
    ''' <summary>
    ''' Creates a new RSA key pair on each call. The public file gets only the public parameters;
    ''' the private file gets all parameters and is needed for signing.
    ''' </summary>
    Public Sub GenerateKeys(ByVal PublicKeyFile As String, ByVal PrivateKeyFile As String)
        Dim key As RSA = RSACryptoServiceProvider.Create()
        StringToFile(PublicKeyFile, key.ToXmlString(False))
        StringToFile(PrivateKeyFile, key.ToXmlString(True))
    End Sub
#End Region
#Region "Sign"
    Public Sub Sign(ByVal PrivateKeyFile As String, ByVal xmlFile As String)
        Dim doc As XmlDocument = New XmlDocument
        ' With no resolver, external DTDs and entities are not fetched while the document loads.
        doc.XmlResolver = Nothing
        doc.LoadXml(FileToString(xmlFile))
        Dim key As RSA = CryptoHelpers.KeyFromFile(PrivateKeyFile)
        Sign(key, doc)
        ' Overwrites the input file with the signed document.
        StringToFile(xmlFile, doc.OuterXml)
    End Sub

    Public Function Sign(ByVal privateKey As PrivateKey, ByVal xml As String) As String
        Dim key As RSA = CryptoHelpers.KeyFromPrivateKey(privateKey)
        Return Sign(key, xml)
    End Function
    Public Function Sign(ByVal privateKey As RSA, ByVal xml As String) As String
        Dim doc As XmlDocument = New XmlDocument
        doc.XmlResolver = Nothing
        Dim s As MemoryStream = New MemoryStream
        Dim w As StreamWriter = New StreamWriter(s)
        w.Write(xml)
        w.Flush()
        s.Seek(0, SeekOrigin.Begin)
        ' The string is first written to a memory stream and then parsed from the start of that
        ' stream. The writer is closed only after Load has consumed the data.
        doc.Load(s)
        w.Close()

        Sign(privateKey, doc)

        ' A fresh stream receives the signed document, which is then read back as text.
        s = New MemoryStream
        doc.Save(s)
        s.Seek(0, SeekOrigin.Begin)
        Dim r As StreamReader = New StreamReader(s)
        xml = r.ReadToEnd
        r.Close()
        Return xml
    End Function
    Public Sub Sign(ByVal privateKey As PrivateKey, ByVal doc As XmlDocument)
        Dim key As RSA = CryptoHelpers.KeyFromPrivateKey(privateKey)
        Sign(key, doc)
    End Sub
    Public Sub Sign(ByVal privateKey As RSA, ByVal doc As XmlDocument)
        Dim sig As SignedXml = New SignedXml(doc)
        sig.SigningKey = privateKey
        ' Uses inclusive C14N without comments. The same form must be reproduced when the
        ' signature is verified.
        sig.SignedInfo.CanonicalizationMethod = "http://www.w3.org/TR/2001/REC-xml-c14n-20010315"

        ' The empty URI refers to the whole document. The enveloped transform leaves the Signature
        ' element out of the digest, so appending it below does not invalidate the signature.
        Dim reference As Reference = New Reference("")
        reference.AddTransform(New XmlDsigEnvelopedSignatureTransform(False))
        sig.AddReference(reference)
        sig.ComputeSignature()

        Dim xmlDigitalSignature As XmlElement = sig.GetXml()

        ' The element from GetXml belongs to a different owner document, so it must be imported
        ' before it can be appended as the root's last child.
        doc.DocumentElement.AppendChild(doc.ImportNode(xmlDigitalSignature, True))
    End Sub
    ''' <summary>
    ''' Reads the whole input stream and writes the signed document to the output. Neither stream is
    ''' closed here.
    ''' </summary>
    Public Sub Sign(ByVal privateKey As RSA, ByVal sInput As Stream, ByVal sOutput As Stream)
        Dim doc As XmlDocument = New XmlDocument
        doc.XmlResolver = Nothing
        doc.Load(sInput)
        Sign(privateKey, doc)
        doc.Save(sOutput)
    End Sub
    Public Sub Sign(ByVal PrivateKeyFile As String, ByVal sInput As Stream, ByVal sOutput As Stream)
        Dim o As RSA = CryptoHelpers.KeyFromFile(PrivateKeyFile)
        Sign(o, sInput, sOutput)
    End Sub
#End Region

#Region "Verify"

    Public Function Verify(ByVal PublicKeyFile As String, ByVal xmlFile As String) As Boolean
        Dim doc As XmlDocument = New XmlDocument
        doc.XmlResolver = Nothing
        doc.LoadXml(FileToString(xmlFile))
        Dim key As RSA = CryptoHelpers.KeyFromFile(PublicKeyFile)
        Return Verify(key, doc)
    End Function
    Public Function Verify(ByVal publicKey As PublicKey, ByVal doc As XmlDocument) As Boolean
        Dim key As RSA = CryptoHelpers.KeyFromPublicKey(publicKey)
        Return Verify(key, doc)
    End Function
    Public Function Verify(ByVal publicKey As RSA, ByVal doc As XmlDocument) As Boolean
        Dim sig As SignedXml = New SignedXml(doc)

        Try
            ' Only the first Signature element in the XML-DSig namespace is checked. If there is
            ' none, nodeList(0) is Nothing, LoadXml throws, and the method returns False.
            Dim nodeList As XmlNodeList = doc.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)
            Dim node As XmlNode = nodeList(0)
            sig.LoadXml(node)
        Catch ex As Exception
            _LastException = ex
            Return False
        End Try

        ' Returns False if any signed content changed or if the key does not match the one used to
        ' sign.
        Return sig.CheckSignature(publicKey)
    End Function

#End Region

#End Region

End Class
End Namespace
