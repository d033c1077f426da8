Imports System.Xml
Imports System.IO
Imports Misario.Utility.IO
Imports Misario.Utility.Data

Namespace Crypto
    ''' <summary>
    ''' Keeps named settings in the Properties list and saves them to a file as XML encrypted with
    ''' the Rijndael-backed Symmetric instance. Decrypt loads the file into Properties. Encrypt
    ''' writes Properties back in the same Configuration/Data shape, so a load, change, save cycle
    ''' round-trips every entry.
    ''' </summary>
    Public Class DPDat
        Inherits MarshalByRefObject
        ''' <summary>
        ''' All value and file encryption goes through this one instance. Its key and IV are set
        ''' only in the parameterless constructor, which both constructors run, so any two instances
        ''' can read each other's files and values.
        ''' </summary>
        Private _Crypto As New Symmetric(enumSymmetricProvider.Rijndael, False)
        Private _FileName As String = ""
        Private _User As String = ""
        Private _Password As String = ""
        Private _SAPassword As String = ""
        Private _HTTPUser As String = ""
        Private _HTTPPassword As String = ""
        Private _ReportsUser As String = ""
        Private _ReportsPassword As String = ""
        Private _CustomerID As String = ""
        Private _ConcurrentUsers As Integer = 0

        ''' <summary>
        ''' Like the other string-typed settings below, this reads and writes the Properties entry
        ''' of the same name. The value is therefore saved by Encrypt and replaced by Decrypt, and a
        ''' missing entry reads as "".
        ''' </summary>
        Public Property CustomerID() As String
            Get
                Return GetPropertyValue("CustomerID")
            End Get
            Set(ByVal Value As String)
                SetPropertyValue("CustomerID", Value)
            End Set
        End Property

        ''' <summary>
        ''' The number is stored as text, and reads return 0 when the entry is missing or not
        ''' numeric (see GetPropertyValueInt32).
        ''' </summary>
        Public Property ConcurrentUsers() As Integer
            Get
                Return GetPropertyValueInt32("ConcurrentUsers")
            End Get
            Set(ByVal Value As Integer)
                SetPropertyValue("ConcurrentUsers", Value.ToString)
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other properties, the path is held in a field rather than in Properties, so
        ''' it is never written into the encrypted file.
        ''' </summary>
        Public Property FileName() As String
            Get
                Return _FileName
            End Get
            Set(ByVal Value As String)
                _FileName = Value
            End Set
        End Property

        Public Property User() As String
            Get
                Return GetPropertyValue("User")
            End Get
            Set(ByVal Value As String)
                SetPropertyValue("User", Value)
            End Set
        End Property

        Public Property Password() As String
            Get
                Return GetPropertyValue("Password")
            End Get
            Set(ByVal Value As String)
                SetPropertyValue("Password", Value)
            End Set
        End Property

        Public Property SAPassword() As String
            Get
                Return GetPropertyValue("SAPassword")
            End Get
            Set(ByVal Value As String)
                SetPropertyValue("SAPassword", Value)
            End Set
        End Property

        Public Property HTTPUser() As String
            Get
                Return GetPropertyValue("HTTPUser")
            End Get
            Set(ByVal Value As String)
                SetPropertyValue("HTTPUser", Value)
            End Set
        End Property

        Public Property HTTPPassword() As String
            Get
                Return GetPropertyValue("HTTPPassword")
            End Get
            Set(ByVal Value As String)
                SetPropertyValue("HTTPPassword", Value)
            End Set
        End Property

        Public Property ReportsUser() As String
            Get
                Return GetPropertyValue("ReportsUser")
            End Get
            Set(ByVal Value As String)
                SetPropertyValue("ReportsUser", Value)
            End Set
        End Property

        Public Property ReportsPassword() As String
            Get
                Return GetPropertyValue("ReportsPassword")
            End Get
            Set(ByVal Value As String)
                SetPropertyValue("ReportsPassword", Value)
            End Set
        End Property

        ''' <summary>
        ''' Returning Nothing gives this remoted object an unlimited lease, so a remote client's
        ''' proxy does not expire while idle.
        ''' </summary>
        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function

        ''' <summary>
        ''' The stored text is converted back with DataHelpers.FromUTCTimeString, the counterpart of
        ''' the Date overload of SetPropertyValue. An entry that is empty or fails IsDate yields
        ''' NullHandler.NullDate() rather than throwing.
        ''' </summary>
        Public Function GetPropertyValueDate(ByVal PropertyName As String) As Date
            Dim s As String
            If Properties.Contains(PropertyName) Then
                s = Properties(PropertyName)
                If Len(s) > 0 AndAlso IsDate(s) Then
                    Return DataHelpers.FromUTCTimeString(s)
                Else
                    Return NullHandler.NullDate()
                End If
            End If
        End Function

        ''' <summary>
        ''' IsNumeric guards the conversion, so text like "abc" gives 0. Numeric text with a
        ''' fraction is accepted and rounded by CType, so "7.6" gives 8. Text beyond the Integer
        ''' range, such as "99999999999", passes IsNumeric but makes CType throw an
        ''' OverflowException.
        ''' </summary>
        Public Function GetPropertyValueInt32(ByVal PropertyName As String) As Integer
            Dim s As String
            If Properties.Contains(PropertyName) Then
                s = Properties(PropertyName)
                If IsNumeric(s) Then
                    Return CType(s, Integer)
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Returns the raw stored text, or "" when the name is absent.
        ''' </summary>
        Public Function GetPropertyValue(ByVal PropertyName As String) As String
            Dim s As String
            If Properties.Contains(PropertyName) Then
                s = Properties(PropertyName)
                Return s
            Else
                Return ""
            End If

        End Function

        ''' <summary>
        ''' Works as an upsert: an existing key is overwritten and a new one is added, so Add never
        ''' meets a duplicate key.
        ''' </summary>
        Public Sub SetPropertyValue(ByVal PropertyName As String, ByVal PropertyValue As String)
            If Properties.Contains(PropertyName) Then
                Properties(PropertyName) = PropertyValue
            Else
                Properties.Add(PropertyName, PropertyValue)
            End If
        End Sub

        ''' <summary>
        ''' The number is stored as its ToString text, which GetPropertyValueInt32 parses back.
        ''' </summary>
        Public Sub SetPropertyValue(ByVal PropertyName As String, ByVal PropertyValue As Integer)
            If Properties.Contains(PropertyName) Then
                Properties(PropertyName) = PropertyValue.ToString
            Else
                Properties.Add(PropertyName, PropertyValue.ToString())
            End If
        End Sub

        ''' <summary>
        ''' Dates are stored as DataHelpers.ToUTCTimeString text so that GetPropertyValueDate can
        ''' reverse them.
        ''' </summary>
        Public Sub SetPropertyValue(ByVal PropertyName As String, ByVal PropertyValue As Date)
            If Properties.Contains(PropertyName) Then
                Properties(PropertyName) = DataHelpers.ToUTCTimeString(PropertyValue)
            Else
                Properties.Add(PropertyName, DataHelpers.ToUTCTimeString(PropertyValue))
            End If
        End Sub

        ''' <summary>
        ''' The UTF-8 bytes are encrypted and then Base64-encoded, so the result is plain text that
        ''' can sit in a setting. DecryptValue(String) undoes the same steps in reverse order.
        ''' </summary>
        Public Function EncryptValue(ByVal Value As String) As String
            Dim bytes() As Byte
            bytes = System.Text.Encoding.UTF8.GetBytes(Value)
            bytes = EncryptValue(bytes)
            Value = System.Convert.ToBase64String(bytes)
            Return Value
        End Function

        ''' <summary>
        ''' Wraps the array in an IO.Buffer for the shared cipher and returns the encrypted bytes.
        ''' </summary>
        Public Function EncryptValue(ByVal buffer() As Byte) As Byte()
            Return _Crypto.Encrypt(New IO.Buffer(buffer)).Bytes
        End Function

        Public Function DecryptValue(ByVal EncryptedBytes() As Byte) As Byte()
            Return _Crypto.Decrypt(New IO.Buffer(EncryptedBytes)).Bytes
        End Function

        ''' <summary>
        ''' Convert.FromBase64String throws FormatException when the input is not valid Base64,
        ''' before any decryption is attempted.
        ''' </summary>
        Public Function DecryptValue(ByVal EncryptedValue As String) As String
            Dim bytes() As Byte
            bytes = System.Convert.FromBase64String(EncryptedValue)
            bytes = Me.DecryptValue(bytes)
            EncryptedValue = System.Text.Encoding.UTF8.GetString(bytes)
            Return EncryptedValue
        End Function

        ''' <summary>
        ''' FileName is set first so the parameterless Decrypt reads this path, and later Encrypt()
        ''' calls write back to it.
        ''' </summary>
        Public Sub Decrypt(ByVal sFileName As String)
            FileName = sFileName
            Decrypt()
        End Sub

        ''' <summary>
        ''' Reads FileName, decrypts the whole file into memory and parses it as XML. Properties is
        ''' then rebuilt from the children of /Configuration/Data, with each element name becoming a
        ''' key and its inner text the value.
        ''' </summary>
        Public Sub Decrypt()
            Dim fs As FileStream
            Dim ms As MemoryStream
            Dim xr As XmlTextReader
            Dim xd As New XmlDocument
            Dim xnl As XmlNodeList
            Dim xn As XmlNode
            Dim key, val As String
            Dim perm As System.Security.Permissions.FileIOPermission

            ' The read permission is demanded only for a file that exists. A missing file skips
            ' the demand, and FileMode.Open then throws FileNotFoundException.
            If System.IO.File.Exists(_FileName) Then
                perm = New System.Security.Permissions.FileIOPermission(System.Security.Permissions.PermissionState.None)
                perm.AddPathList(System.Security.Permissions.FileIOPermissionAccess.Read, _FileName)
                perm.Demand()
            End If

            'Open it up
            fs = New System.IO.FileStream(_FileName, FileMode.Open, System.IO.FileAccess.Read)
            Try
                'Decrypt the file
                ms = New System.IO.MemoryStream(_Crypto.Decrypt(fs).Bytes)
                ms.Seek(0, System.IO.SeekOrigin.Begin)

                'Load it into an XmlDocument
                xr = New System.Xml.XmlTextReader(ms)
                ' Clearing XmlResolver stops the reader from fetching any external DTD or entity
                ' while it parses the decrypted data.
                xr.XmlResolver = Nothing
                xd.Load(xr)
            Finally
                If xr IsNot Nothing Then xr.Close()
                fs.Close()
                fs.Dispose()
                If ms IsNot Nothing Then ms.Dispose()
            End Try

            ' The list is replaced only after the file has decrypted and parsed, so a failure
            ' there leaves the previous Properties untouched. Any reference held to the old list
            ' does not see the loaded values.
            Properties = New SortedList
            xnl = xd.SelectNodes("/Configuration/Data/*")
            ' SortedList.Add throws ArgumentException if two elements share a name, so a file with
            ' a repeated setting stops loading part way and leaves Properties partly filled.
            For Each xn In xnl
                key = xn.Name
                val = xn.InnerText
                Properties.Add(key, val)
            Next
        End Sub

        ''' <summary>
        ''' Sets FileName so that later Decrypt() and Encrypt() calls use the same path.
        ''' </summary>
        Public Function Encrypt(ByVal sFileName As String) As Boolean
            FileName = sFileName
            Return Encrypt()
        End Function

        ''' <summary>
        ''' Writes Properties as
        ''' &lt;Configuration&gt;&lt;Data&gt;&lt;Name&gt;value&lt;/Name&gt;...&lt;/Data&gt;&lt;/Configuration&gt;
        ''' in the list's sorted key order, encrypts that XML and writes the ciphertext to s. The
        ''' target stream is neither flushed nor closed here, which is left to the caller.
        ''' </summary>
        Public Function Encrypt(ByVal s As System.IO.Stream) As Boolean
            Dim ms As MemoryStream
            Dim x As XmlTextWriter
            Dim de As DictionaryEntry
            Dim b As IO.Buffer
            If s.CanWrite Then
                ms = New MemoryStream()
                x = New XmlTextWriter(ms, System.Text.Encoding.UTF8)
                x.WriteStartDocument()
                x.WriteStartElement("Configuration")
                x.WriteStartElement("Data")
                For Each de In Properties
                    x.WriteElementString(de.Key, de.Value)
                Next

                x.WriteEndElement()
                x.WriteEndElement()
                x.WriteEndDocument()
                ' Flush pushes the buffered XML into ms, and the seek rewinds it so the cipher
                ' reads the document from its first byte.
                x.Flush()
                ms.Seek(0, SeekOrigin.Begin)
                b = _Crypto.Encrypt(ms)
                x.Close()
                ms.Dispose()
                s.Write(b.Bytes, 0, b.Length)
                Return True
            Else
                ' A stream that cannot be written raises this exception instead of returning
                ' False, so the result is True whenever the method returns.
                Throw New System.Exception("Cannot encrypt to a closed stream.")
            End If
        End Function

        ''' <summary>
        ''' Because FileMode.Create truncates an existing file or creates a new one, the encrypted
        ''' document fully replaces the old contents.
        ''' </summary>
        Public Function Encrypt() As Boolean
            Dim perm As System.Security.Permissions.FileIOPermission
            If System.IO.File.Exists(_FileName) Then
                perm = New System.Security.Permissions.FileIOPermission(System.Security.Permissions.PermissionState.None)
                perm.AddPathList(System.Security.Permissions.FileIOPermissionAccess.Read Or System.Security.Permissions.FileIOPermissionAccess.Write, _FileName)
                perm.Demand()
            End If

            Dim fs As New System.IO.FileStream(_FileName, FileMode.Create)
            Dim r As Boolean
            r = Encrypt(fs)
            fs.Close()
            Return r
        End Function

        ''' <summary>
        ''' Returns "" when the XPath matches nothing; otherwise it returns the inner text of the
        ''' first match.
        ''' </summary>
        Private Function GetNodeValue(ByVal xd As XmlDocument, ByVal sNodeKey As String) As String
            Dim s As String = ""
            If Not xd.SelectSingleNode(sNodeKey) Is Nothing Then
                s = xd.SelectSingleNode(sNodeKey).InnerText
            End If
            Return s
        End Function

        ''' <summary>
        '''       Constructs a new DPDat instance.
        ''' 	</summary>
        ''' <remarks>
        ''' 	Create a new instance of this class.
        ''' 	</remarks>
        Public Sub New()
            Dim Path As String
            Dim buf As New Misario.Utility.IO.Buffer
            Dim sWorkingDirectory As String

            'Find the path from the working directory setting.
            sWorkingDirectory = INIHelpers.GetPrivateProfileString("working", "", "Environment", "")
            Path = System.IO.Path.Combine(System.IO.Path.Combine(sWorkingDirectory, "DPDAT"), "DP.DAT")
            FileName = Path
            'Initialization vector
            buf.AppendBytes(New Byte() {1})
            buf.AppendBytes(New Byte() {2})
            buf.AppendBytes(New Byte() {13})
            buf.AppendBytes(New Byte() {4})
            buf.AppendBytes(New Byte() {5})
            buf.AppendBytes(New Byte() {6})
            buf.AppendBytes(New Byte() {17})
            buf.AppendBytes(New Byte() {18})
            buf.AppendBytes(New Byte() {9})
            buf.AppendBytes(New Byte() {10})
            buf.AppendBytes(New Byte() {11})
            buf.AppendBytes(New Byte() {12})
            buf.AppendBytes(New Byte() {13})
            buf.AppendBytes(New Byte() {14})
            buf.AppendBytes(New Byte() {15})
            buf.AppendBytes(New Byte() {16})

            _Crypto.IntializationVector = buf
            'Key
            buf = New Misario.Utility.IO.Buffer
            ' The key is built the same way and is also a constant, so reading existing files and
            ' values depends on both the key and the IV staying unchanged.
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})
            buf.AppendBytes(New Byte() {0})

            _Crypto.Key = buf
        End Sub

        ''' <summary>
        '''       Constructs a new DPDat instance.
        ''' 	</summary>
        ''' <param name="sFileName">
        ''' 		The absolute path and file name of the DP.DAT file to be
        ''' 		used.
        ''' 	</param>
        ''' <remarks>
        ''' 	Create a new instance of this class, and specify the DP.DAT
        ''' 	file path.
        ''' 	</remarks>
        Public Sub New(ByVal sFileName As String)
            ' The parameterless constructor runs first, so the cipher gets its key and IV and a
            ' default path before that path is replaced.
            Me.New()
            FileName = sFileName
        End Sub
        ''' <summary>
        ''' This is the backing store for every named setting and the exact set of entries Encrypt
        ''' writes. Decrypt swaps in a new SortedList, and because this is a public field, callers
        ''' can also add entries directly.
        ''' </summary>
        Public Properties As New System.Collections.SortedList
    End Class
End Namespace
