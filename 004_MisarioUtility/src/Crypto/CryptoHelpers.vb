Imports System.Security.Cryptography
Imports Misario.Utility.IO
Imports Misario.Utility.IO.IOHelpers

Imports System.Text
Imports Misario.Utility.Data

Namespace Crypto
''' <summary>
''' Every member is Shared except GeneratePassword, so the hashing and key helpers are called on the
''' class without creating an instance.
''' </summary>
Public Class CryptoHelpers

#Region "HashFunctions"

    'CreateHashString uses this by default
    'It would be smart to have each application have a unique salt, though in cases where multiple apps
    'should be able to read from the same vault this may not be possible
    'Placeholder value; supply the application's own salt
    Private Shared _Salt As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}

    ''' <summary>
    ''' Compares the two strings ordinally, character by character, with no culture rules. Two
    ''' Nothing values also count as a match.
    ''' </summary>
    Public Shared Function HashesMatch(ByVal Hash1 As String, ByVal Hash2 As String) As Boolean
        If (String.CompareOrdinal(Hash1, Hash2) = 0) Then
            Return True
        Else
            Return False
        End If
    End Function

    'Provides a single point for data validation
    Public Shared Function CreateHashBytes(ByVal password As String) As Byte()
        Return CreateHashBytes(_Salt, password)
    End Function
    ''' <summary>
    ''' Same as the other password-only overload, but the caller picks how many bytes to derive
    ''' instead of the default 20.
    ''' </summary>
    Public Shared Function CreateHashBytes(ByVal password As String, ByVal size As Integer) As Byte()
        Return CreateHashBytes(_Salt, password, size)
    End Function
    Public Shared Function CreateHashString(ByVal password As String) As String
        Return CreateHashString(_Salt, password)
    End Function

#Region "raw hash functions"
    Public Shared Function CreateHashString(ByVal salt() As Byte, ByVal password As String) As String
        Return ToBase64(CreateHashBytes(salt, password))
    End Function
    Public Shared Function CreateHashBytes(ByVal salt() As Byte, ByVal password As String) As Byte()
        ' Twenty bytes is the default output length for every overload that does not take a size.
        Return CreateHashBytes(salt, password, 20)
    End Function
    ''' <summary>
    ''' All hashing overloads end here. Rfc2898DeriveBytes runs PBKDF2 with its default iteration
    ''' count, so the same salt, password and size always give the same bytes. The salt must be at
    ''' least 8 bytes, or the constructor throws. A new instance is created on each call, so
    ''' GetBytes starts from the beginning of the derived stream every time.
    ''' </summary>
    Public Shared Function CreateHashBytes(ByVal salt() As Byte, ByVal password As String, ByVal size As Integer) As Byte()
        Dim pbkdf2 = New Rfc2898DeriveBytes(password, salt)
        Return pbkdf2.GetBytes(size)
    End Function
    ''' <summary>
    ''' The salt string is turned into its UTF-8 bytes. A salt string shorter than 8 UTF-8 bytes
    ''' therefore fails in the PBKDF2 step.
    ''' </summary>
    Public Shared Function CreateHashBytes(ByVal salt As String, ByVal password As String) As Byte()
        Return CreateHashBytes(Encoding.UTF8.GetBytes(salt), password)
    End Function
    Public Shared Function CreateHashString(ByVal salt As String, ByVal password As String) As String
        Return CreateHashString(Encoding.UTF8.GetBytes(salt), password)
    End Function


#End Region

#End Region

#Region "RSA Functions"

    ''' <summary>
    ''' The string must be RSA key XML of the form produced by ToXmlString. If it has the private
    ''' parameters, the returned key can sign; if not, it can only verify.
    ''' </summary>
    Public Shared Function KeyFromString(ByVal s As String) As RSA
        Dim key As RSA = RSA.Create
        key.FromXmlString(s)
        Return key
    End Function
    Public Shared Function KeyFromFile(ByVal keyFile As String) As RSA
        Dim key As RSA = RSA.Create
        ' Reads the whole file as text, for example a file written by
        ' DigitalSignature.GenerateKeys, and parses it as key XML.
        key.FromXmlString(FileToString(keyFile))
        Return key
    End Function
    Public Shared Function KeyFromXML(ByVal xml As String) As RSA
        Dim key As RSA = RSA.Create
        key.FromXmlString(xml)
        Return key
    End Function

    Public Shared Function KeyFromPrivateKey(ByVal privateKey As PrivateKey) As RSA
        Dim key As RSA = RSA.Create
        ' Builds the RSA instance from the RSAParameters that the PrivateKey object produces.
        key.ImportParameters(privateKey.ToParameters)
        Return key
    End Function
    Public Shared Function KeyFromPublicKey(ByVal publicKey As PublicKey) As RSA
        Dim key As RSA = RSA.Create
        key.ImportParameters(publicKey.ToParameters)
        Return key
    End Function

#End Region

#Region "Not Implemented"

    ''' <summary>
    ''' Each character is picked from passString by reducing a random Int32 modulo the alphabet
    ''' length.
    ''' </summary>
    Private Function GeneratePassword(ByVal length As Integer) As String
        ' GENERATE MY CUSTOM KEY

        Dim passString As String = "01234567890ABCDEVGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"

        Dim sb As New System.Text.StringBuilder()

        Dim rnd As New System.Security.Cryptography.RNGCryptoServiceProvider

        Dim intStrRange As Integer
        Dim intRandomNumber As Integer

        Dim bRndNum(4) As Byte

        For intIndex As Integer = 0 To length - 1

            rnd.GetBytes(bRndNum)
            intRandomNumber = System.BitConverter.ToInt32(bRndNum, 0)

            intStrRange = System.Math.Abs(intRandomNumber)

            ' For example, if Abs gives 100 and the alphabet has 63 characters, 100 Mod 63 = 37,
            ' so the character at index 37 is appended.
            sb.Append(passString.Chars(intStrRange Mod passString.Length))

        Next

        Return sb.ToString()

    End Function

#End Region

    ''' <summary>
    ''' Always returns 16 bytes. The bytes come from one of three sources: a built-in fixed sequence
    ''' when iv is Nothing or empty, the raw bytes of a GUID, or the ASCII bytes of the text.
    ''' </summary>
    Public Shared Function GetSymmetricInitializationVector(ByVal iv As String) As Buffer
        Dim initializationVector As New Buffer
        'get initialization vector
        If String.IsNullOrEmpty(iv) Then
            initializationVector = New Buffer
            initializationVector.AppendBytes(New Byte() {&H13})
            initializationVector.AppendBytes(New Byte() {&HCE})
            initializationVector.AppendBytes(New Byte() {&H71})
            initializationVector.AppendBytes(New Byte() {&H2D})
            initializationVector.AppendBytes(New Byte() {&HF})
            initializationVector.AppendBytes(New Byte() {&H6})
            initializationVector.AppendBytes(New Byte() {&H11})
            initializationVector.AppendBytes(New Byte() {&H12})
            initializationVector.AppendBytes(New Byte() {&H9})
            initializationVector.AppendBytes(New Byte() {&HA})
            initializationVector.AppendBytes(New Byte() {&HB})
            initializationVector.AppendBytes(New Byte() {&HC})
            initializationVector.AppendBytes(New Byte() {&H37})
            initializationVector.AppendBytes(New Byte() {&H40})
            initializationVector.AppendBytes(New Byte() {&H9C})
            initializationVector.AppendBytes(New Byte() {&HD8})
        Else
            If DataHelpers.IsGUID(iv) Then
                Dim vector As New System.Guid(iv)
                ' Guid.ToByteArray stores the first three GUID fields in little-endian order. The
                ' resulting bytes are therefore not the hex digits of the string read left to
                ' right.
                Dim vectorBytes() As Byte = vector.ToByteArray()
                initializationVector.AppendBytes(vectorBytes, 0, 16)
            Else
                ' Non-ASCII characters are encoded as '?'. Text longer than 16 bytes is cut to its
                ' first 16 bytes by the append below.
                Dim vectorBytes() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes(iv)
                ' Pads short text with zero bytes. For example, "abc" becomes the bytes 'a', 'b',
                ' 'c' followed by 13 zeros.
                If vectorBytes.Length < 16 Then ReDim Preserve vectorBytes(15)
                initializationVector.AppendBytes(vectorBytes, 0, 16)
            End If
        End If

        Return initializationVector
    End Function
End Class
End Namespace
