Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Xml

Namespace Crypto
    ''' <summary>
    ''' Holds each RSA private-key component as a Base64 string. It converts to and from
    ''' RSAParameters, and to and from the RSAKeyValue XML layout used by the .NET RSA classes'
    ''' ToXmlString and FromXmlString.
    ''' </summary>
    Public Class PrivateKey
        Public Modulus As String = ""
        Public Exponent As String = ""
        Public PrimeP As String = ""
        Public PrimeQ As String = ""
        Public PrimeExponentP As String = ""
        Public PrimeExponentQ As String = ""
        Public Coefficient As String = ""
        Public PrivateExponent As String = ""

        ''' <summary>
        ''' Each string goes through IOHelpers.FromBase64 into the matching RSAParameters field.
        ''' FromParameters does the reverse with ToBase64, so the two methods round-trip.
        ''' </summary>
        Public Function ToParameters() As RSAParameters
            Dim r As New System.Security.Cryptography.RSAParameters
            r.Modulus = IO.IOHelpers.FromBase64(Me.Modulus)
            r.Exponent = IO.IOHelpers.FromBase64(Me.Exponent)
            r.P = IO.IOHelpers.FromBase64(Me.PrimeP)
            r.Q = IO.IOHelpers.FromBase64(Me.PrimeQ)
            r.DP = IO.IOHelpers.FromBase64(Me.PrimeExponentP)
            r.DQ = IO.IOHelpers.FromBase64(Me.PrimeExponentQ)
            r.InverseQ = IO.IOHelpers.FromBase64(Me.Coefficient)
            r.D = IO.IOHelpers.FromBase64(Me.PrivateExponent)
            Return r
        End Function

        Public Sub FromParameters(ByVal r As RSAParameters)
            Me.Modulus = IO.IOHelpers.ToBase64(r.Modulus)
            Me.Exponent = IO.IOHelpers.ToBase64(r.Exponent)
            Me.PrimeP = IO.IOHelpers.ToBase64(r.P)
            Me.PrimeQ = IO.IOHelpers.ToBase64(r.Q)
            Me.PrimeExponentP = IO.IOHelpers.ToBase64(r.DP)
            Me.PrimeExponentQ = IO.IOHelpers.ToBase64(r.DQ)
            Me.Coefficient = IO.IOHelpers.ToBase64(r.InverseQ)
            Me.PrivateExponent = IO.IOHelpers.ToBase64(r.D)
        End Sub

        ''' <summary>
        ''' Each value is read with an XPath of the form //Name/text(), which matches the element
        ''' anywhere in the document. XmlResolver is cleared before loading so that no external
        ''' resources are fetched.
        ''' </summary>
        Public Sub FromXml(ByVal keyXml As String)
            Dim d As New System.Xml.XmlDocument
            d.XmlResolver = Nothing
            d.LoadXml(keyXml)

            Me.Modulus = Data.XmlHelpers.GetElementValue(d, "//Modulus/text()")
            Me.Exponent = Data.XmlHelpers.GetElementValue(d, "//Exponent/text()")
            Me.PrimeP = Data.XmlHelpers.GetElementValue(d, "//P/text()")
            Me.PrimeQ = Data.XmlHelpers.GetElementValue(d, "//Q/text()")
            Me.PrimeExponentP = Data.XmlHelpers.GetElementValue(d, "//DP/text()")
            Me.PrimeExponentQ = Data.XmlHelpers.GetElementValue(d, "//DQ/text()")
            Me.Coefficient = Data.XmlHelpers.GetElementValue(d, "//InverseQ/text()")
            Me.PrivateExponent = Data.XmlHelpers.GetElementValue(d, "//D/text()")
        End Sub

        ''' <summary>
        ''' Writes the same element names that FromXml reads, so the output can be loaded back by
        ''' FromXml or by PublicKey.FromXml. No XML declaration is written, because
        ''' WriteStartDocument is never called.
        ''' </summary>
        Public Function ToXml() As String
            Dim b As New StringBuilder
            Dim sw As New IO.StringWriterWithEncoding(b, System.Text.Encoding.UTF8)
            Dim xw As New XmlTextWriter(sw)

            xw.WriteStartElement("RSAKeyValue")
            xw.WriteElementString("Modulus", Me.Modulus)
            xw.WriteElementString("Exponent", Me.Exponent)
            xw.WriteElementString("P", Me.PrimeP)
            xw.WriteElementString("Q", Me.PrimeQ)
            xw.WriteElementString("DP", Me.PrimeExponentP)
            xw.WriteElementString("DQ", Me.PrimeExponentQ)
            xw.WriteElementString("InverseQ", Me.Coefficient)
            xw.WriteElementString("D", Me.PrivateExponent)
            xw.WriteEndElement()
            xw.Close()
            Return b.ToString
        End Function

        ''' <summary>
        ''' The full XML is returned, including the private exponent and both primes.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ToXml()
        End Function

        ''' <summary>
        ''' The False argument makes StreamWriter overwrite an existing file rather than append to
        ''' it.
        ''' </summary>
        Public Sub ExportToXmlFile(ByVal filePath As String)
            Dim sw As New StreamWriter(filePath, False)

            sw.Write(Me.ToXml)
            sw.Close()
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Because the XML is parsed in the constructor, malformed input throws XmlException from
        ''' LoadXml here.
        ''' </summary>
        Public Sub New(ByVal keyXml As String)
            FromXml(keyXml)
        End Sub

        Public Sub New(ByVal r As System.Security.Cryptography.RSAParameters)
            FromParameters(r)
        End Sub
    End Class

    ''' <summary>
    ''' Holds only the modulus and exponent. FromXml ignores any private elements, so a full
    ''' private-key XML loads here as its public half.
    ''' </summary>
    Public Class PublicKey
        Public Modulus As String = ""
        Public Exponent As String = ""

        Public Sub FromXml(ByVal keyXml As String)
            Dim docKey As New XmlDocument

            docKey.XmlResolver = Nothing
            docKey.LoadXml(keyXml)
            Modulus = Data.XmlHelpers.GetElementValue(docKey, "//Modulus/text()")
            Exponent = Data.XmlHelpers.GetElementValue(docKey, "//Exponent/text()")
        End Sub

        ''' <summary>
        ''' Unlike PrivateKey, this decodes with Convert.FromBase64String directly, which throws
        ''' FormatException on invalid Base64 and gives an empty array for "".
        ''' </summary>
        Public Function ToParameters() As System.Security.Cryptography.RSAParameters
            Dim r As New System.Security.Cryptography.RSAParameters
            r.Modulus = Convert.FromBase64String(Me.Modulus)
            r.Exponent = Convert.FromBase64String(Me.Exponent)
            Return r
        End Function

        Public Sub FromParameters(ByVal r As System.Security.Cryptography.RSAParameters)
            Me.Modulus = IO.IOHelpers.ToBase64(r.Modulus)
            Me.Exponent = IO.IOHelpers.ToBase64(r.Exponent)
        End Sub

        ''' <summary>
        ''' Produces the same RSAKeyValue layout as PrivateKey.ToXml, with only Modulus and
        ''' Exponent.
        ''' </summary>
        Public Function ToXml() As String
            Dim b As New StringBuilder
            Dim sw As New IO.StringWriterWithEncoding(b, System.Text.Encoding.UTF8)
            Dim xw As New XmlTextWriter(sw)

            xw.WriteStartElement("RSAKeyValue")
            xw.WriteElementString("Modulus", Me.Modulus)
            xw.WriteElementString("Exponent", Me.Exponent)
            xw.WriteEndElement()
            xw.Close()
            Return b.ToString
        End Function

        Public Overrides Function ToString() As String
            Return ToXml()
        End Function

        Public Sub ExportToXmlFile(ByVal filePath As String)
            Dim sw As New StreamWriter(filePath, False)

            sw.Write(Me.ToXml)
            sw.Close()
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(ByVal KeyXml As String)
            Me.FromXml(KeyXml)
        End Sub

        Public Sub New(ByVal r As System.Security.Cryptography.RSAParameters)
            Me.FromParameters(r)
        End Sub
    End Class
End Namespace
