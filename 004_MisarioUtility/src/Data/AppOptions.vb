' Stores application settings as keyed values and saves or loads them as XML files in the user's
' application-data folder. AppOption holds one key and one value of any type. It writes the
' value's runtime type name next to the data so ReadXml can rebuild the same type. AppOptions
' keeps a Dictionary and a List in step: the Dictionary gives lookup by key and the List gives
' insertion order and index access. Load fills the collection from the file and Save writes it
' back, both through ClassSerialization.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.IO
Imports Misario.Utility.Exceptions

Namespace Data

#Region "AppOption"

    <Serializable(), XmlRoot("AppOption")> _
    Public Class AppOption
        Implements IXmlSerializable


#Region "Properties"


        ''' <summary>
        ''' Holds whatever object was last assigned, with no conversion, so the typed getters below
        ''' only succeed when the stored runtime type matches exactly.
        ''' </summary>
        Private _Value As Object = Nothing
        Private _Key As String = ""

#End Region

#Region "Property Methods"

        <XmlAttribute()> _
        Public Property Key() As String
            Get
                Return Me._Key
            End Get

            Set(ByVal value As String)
                Me._Key = value
            End Set
        End Property

        <XmlElement()> _
        Public Property Value() As Object
            Get
                Return Me._Value
            End Get

            Set(ByVal value As Object)
                Me._Value = value
            End Set
        End Property

#Region "Value Properties"

        ''' <summary>
        ''' Reads and writes the colour as an OLE colour Int32; if Value is not an Int32, ValueInt32
        ''' yields 0 and the getter returns FromOle(0), which is black.
        ''' </summary>
        <XmlIgnore()> _
        Public Property ValueOleColor() As Drawing.Color
            Get
                Return Drawing.ColorTranslator.FromOle(Me.ValueInt32)
            End Get

            Set(ByVal Value As Drawing.Color)
                Me.Value = Drawing.ColorTranslator.ToOle(Value)
            End Set
        End Property

        ''' <summary>
        ''' Stores Color.ToArgb, so opaque red is kept as the negative Int32 &amp;HFFFF0000; a
        ''' non-Int32 value reads back as FromArgb(0), which is fully transparent.
        ''' </summary>
        <XmlIgnore()> _
        Public Property ValueColor() As Drawing.Color
            Get
                Return Drawing.Color.FromArgb(Me.ValueInt32)
            End Get

            Set(ByVal Value As Drawing.Color)
                Me.Value = Value.ToArgb
            End Set
        End Property

#End Region

#End Region

#Region "Methods"

        ''' <summary>
        ''' Each typed getter uses an exact TypeOf test instead of conversion, so a stored Int32 of
        ''' 5 makes ValueSng return 0, not 5, and a missing value gives the type's zero or empty
        ''' result.
        ''' </summary>
        Public Function ValueStr() As String

            If Not Me.IsNothing AndAlso TypeOf Me.Value Is String Then
                Return CStr(Me.Value)
            Else
                Return ""
            End If

        End Function

        Public Function ValueInt32() As Int32

            If Not Me.IsNothing AndAlso TypeOf Me.Value Is Int32 Then
                Return CInt(Me.Value)
            Else
                Return 0
            End If

        End Function

        Public Function ValueBool() As Boolean

            If Not Me.IsNothing AndAlso TypeOf Me.Value Is Boolean Then
                Return CBool(Me.Value)
            Else
                Return False
            End If

        End Function

        Public Function ValueSng() As Single

            If Not Me.IsNothing AndAlso TypeOf Me.Value Is Single Then
                Return CSng(Me.Value)
            Else
                Return 0
            End If

        End Function

        Public Function ValueDec() As Decimal

            If Not Me.IsNothing AndAlso TypeOf Me.Value Is Decimal Then
                Return CDec(Me.Value)
            Else
                Return 0
            End If

        End Function

        Public Function IsNothing() As Boolean
            Return Me.Value Is Nothing
        End Function

#End Region


#Region "IXmlSerializable"

        Protected Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
            Return Nothing
        End Function


        ''' <summary>
        ''' Mirrors WriteXml, which writes Key as an attribute and then a Value child carrying a
        ''' type attribute around the serialized payload; a Value element with no content means the
        ''' value was Nothing.
        ''' </summary>
        Protected Sub ReadXml(ByVal reader As Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml

            Me._Key = reader.GetAttribute("Key")

            ' Clears the value first, so an option element without a usable payload reads back as
            ' Nothing rather than keeping an earlier value.
            Me._Value = Nothing

            If reader.IsStartElement AndAlso Not reader.IsEmptyElement Then
                ' Steps inside the option element; the reader now stands on its Value child.
                reader.ReadStartElement()

                If Not reader.IsEmptyElement Then

                    Dim TypeName As String = reader.GetAttribute("type")

                    If TypeName IsNot Nothing AndAlso TypeName.Length > 0 Then

                        ' Resolves the type from its assembly-qualified name; if it cannot be
                        ' resolved, Type is Nothing and the payload is skipped, so the value stays
                        ' Nothing.
                        Dim Type As Type = System.Type.GetType(reader.GetAttribute("type"))

                        If reader.IsStartElement Then
                            ' Enters the Value element so that the deserializer starts on the
                            ' payload element itself.
                            reader.ReadStartElement()
                            If Type IsNot Nothing Then
                                Me._Value = New XmlSerializer(Type).Deserialize(reader)
                            Else
                                reader.Skip()
                            End If
                            ' Closes the Value element; the ReadEndElement after it closes the
                            ' surrounding option element.
                            reader.ReadEndElement()
                        End If

                    End If

                    reader.ReadEndElement()

                Else
                    ' An empty Value element is what WriteXml produces for Nothing: Read passes it
                    ' and ReadEndElement closes the option.
                    reader.Read()
                    reader.ReadEndElement()
                End If


            End If


        End Sub


        Protected Sub WriteXml(ByVal writer As Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
            writer.WriteAttributeString("Key", Me._Key)
            writer.WriteStartElement("Value")
            If Me._Value IsNot Nothing Then
                ' The assembly-qualified name lets Type.GetType in ReadXml find the type again,
                ' including types from other assemblies.
                writer.WriteAttributeString("type", Me._Value.GetType.AssemblyQualifiedName.ToString)
                Dim ser As New System.Xml.Serialization.XmlSerializer(Me._Value.GetType)
                ser.Serialize(writer, Me._Value)
            End If
            writer.WriteEndElement()

        End Sub

#End Region

    End Class

#End Region

#Region "AppOptions"


    <Serializable(), XmlRoot("AppOptions"), XmlInclude(GetType(AppOption))> _
    Public Class AppOptions
        Implements IList(Of AppOption)

#Region "Properties"

        ''' <summary>
        ''' Both containers hold the same AppOption instances, and every mutator updates the two
        ''' together so that key lookup and list order match.
        ''' </summary>
        Private Dictionary As New Dictionary(Of String, AppOption)
        Private List As New List(Of AppOption)
        Private _SyncRoot As New Object

        Public ID As String = ""

#End Region

#Region "Methods"

        ''' <summary>
        ''' On a duplicate key the argument is discarded and the instance already stored is
        ''' returned, so callers should use the return value.
        ''' </summary>
        Public Function Add(ByVal obj As AppOption) As AppOption
            If Not Me.Dictionary.ContainsKey(obj.Key) Then
                Me.Dictionary.Add(obj.Key, obj)
                Me.List.Add(obj)
            Else
                obj = Me.Dictionary(obj.Key)
            End If

            Return obj
        End Function

        ''' <summary>
        ''' Unlike the object overload, an existing key has its Value overwritten, and the same
        ''' instance is returned.
        ''' </summary>
        Public Function Add(ByVal Key As String, ByVal Value As Object) As AppOption

            If Me.Dictionary.ContainsKey(Key) Then

                Me.Item(Key).Value = Value

                Return Me.Item(Key)

            Else

                Dim obj As New AppOption

                obj.Key = Key
                obj.Value = Value

                Me.Dictionary.Add(obj.Key, obj)
                Me.List.Add(obj)

                Return obj

            End If

        End Function

        ''' <summary>
        ''' Looks the instance up by key before removing it from the List, so the List removal
        ''' targets exactly the stored object.
        ''' </summary>
        Public Sub Remove(ByVal Key As String)
            If Me.Dictionary.ContainsKey(Key) Then
                Me.List.Remove(Me.Dictionary(Key))
                Me.Dictionary.Remove(Key)
            End If
        End Sub

#End Region


#Region "Property Methods"

        ''' <summary>
        ''' Reading a missing key creates and stores it with DefaultValue, so a plain lookup
        ''' increases Count and the new entry is written by the next Save.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Key As String, Optional ByVal DefaultValue As Object = Nothing) As AppOption
            Get
                If Me.Dictionary.ContainsKey(Key) Then
                    Return Me.Dictionary(Key)
                Else
                    Return Me.Add(Key, DefaultValue)
                End If
            End Get
        End Property

        Public Function Contains(ByVal key As String) As Boolean
            Return Dictionary.ContainsKey(key)
        End Function

        Public Sub CopyTo(ByVal array() As AppOption, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of AppOption).CopyTo
            List.CopyTo(array, arrayIndex)
        End Sub

        Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of AppOption).Count
            Get
                Return List.Count
            End Get
        End Property


        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of AppOption) Implements System.Collections.Generic.IEnumerable(Of AppOption).GetEnumerator
            Return List.GetEnumerator
        End Function

        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return List.GetEnumerator
        End Function

        Public Sub Clear() Implements System.Collections.Generic.ICollection(Of AppOption).Clear
            Dictionary.Clear()
            List.Clear()

        End Sub

        ''' <summary>
        ''' Tests the List for the item, unlike Contains(key), so a different AppOption with an
        ''' existing key gives False unless Equals matches.
        ''' </summary>
        Public Function Contains(ByVal item As AppOption) As Boolean Implements System.Collections.Generic.ICollection(Of AppOption).Contains
            Return List.Contains(item)
        End Function

        Public Function IndexOf(ByVal item As AppOption) As Integer Implements System.Collections.Generic.IList(Of AppOption).IndexOf
            Return List.IndexOf(item)
        End Function

        ''' <summary>
        ''' A duplicate key makes this a silent no-op, so the List never holds two entries with one
        ''' key.
        ''' </summary>
        Public Sub Insert(ByVal index As Integer, ByVal item As AppOption) Implements System.Collections.Generic.IList(Of AppOption).Insert
            If Not Dictionary.ContainsKey(item.Key) Then
                Dictionary.Add(item.Key, item)
                List.Insert(index, item)
            End If
        End Sub

        Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of AppOption).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Default Public Property Item(ByVal index As Integer) As AppOption Implements System.Collections.Generic.IList(Of AppOption).Item
            Get
                Return List.Item(index)
            End Get
            Set(ByVal value As AppOption)
                ' Replacing an option with a new instance under the same key is allowed; only a
                ' key held by a different entry is rejected.
                Dim [New] As AppOption = value
                Dim Old As AppOption = List.Item(index)

                If Dictionary.ContainsKey([New].Key) AndAlso Dictionary([New].Key) IsNot Old Then
                    Throw New ArgumentException("An entry with the same key already exists.", "value")
                End If
                ' The old key is removed before the new one is added, so a replacement that keeps
                ' the same key does not collide in the Dictionary.
                Dictionary.Remove(Old.Key)
                Dictionary.Add([New].Key, [New])

                List.Item(index) = [New]
            End Set
        End Property

        ''' <summary>
        ''' When the key is not present, the function falls through and returns the default False.
        ''' </summary>
        Public Function Remove(ByVal item As AppOption) As Boolean Implements System.Collections.Generic.ICollection(Of AppOption).Remove
            If Dictionary.ContainsKey(item.Key) Then
                Dictionary.Remove(item.Key)
                List.Remove(item)

                Return True
            End If
        End Function

        ''' <summary>
        ''' Fetches the entry before removing it, because its key is still needed to remove it from
        ''' the Dictionary.
        ''' </summary>
        Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of AppOption).RemoveAt
            Dim obj As AppOption = List.Item(index)
            List.RemoveAt(index)
            Dictionary.Remove(obj.Key)
        End Sub

#End Region

#Region "Load and Save"


        ''' <summary>
        ''' Clears the current contents before reading, so options not found in the file are lost;
        ''' the function returns True on every path, including after an aborted error.
        ''' </summary>
        Public Function Load(Optional ByVal sID As String = "") As Boolean

            On Error GoTo Err

            Me.Clear()

            ' An empty argument keeps the previous ID, so repeated Load calls reuse the same file.
            If Len(sID) > 0 Then
                Me.ID = sID
            End If

            Dim sPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.CompanyName)
            sPath = Path.Combine(sPath, Application.ProductName)
            If Len(Me.ID) > 0 Then
                ' Braces and dashes are removed from the ID for the file name, so an ID "{1A-2B}"
                ' maps to "1A2B.xml" under CompanyName\ProductName in application data.
                sPath = Path.Combine(sPath, Me.ID.Replace("{", "").Replace("}", "").Replace("-", "") & ".xml")
            Else
                sPath = Path.Combine(sPath, "settings.xml")
            End If

            Dim col As AppOptions
            Dim fs As FileStream = Nothing
            ' A missing file is not an error: Load proceeds with an empty collection, so the first
            ' run starts with no options.
            If Not File.Exists(sPath) Then
                col = New AppOptions
            Else
                fs = New FileStream(sPath, FileMode.Open, FileAccess.Read)

                col = ClassSerialization.DeserializeObjectFromXmlStream(Of AppOptions)(fs)
                fs.Close()
                fs.Dispose()
            End If


            Dim obj As AppOption

            ' Runs on the newly read collection col rather than on Me, before its entries are
            ' copied across.
            col.SetDefaults()

            ' Copies through Add(obj), so when the file repeats a key the first entry is kept and
            ' later ones are dropped.
            For Each obj In col
                Me.Add(obj)
            Next

            Return True

Err:

            ' Retry runs the failing statement again, Ignore continues with the next statement,
            ' and Abort disposes any open stream before falling through to the final Return.
            Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
                Case MsgBoxResult.Abort
                    If fs IsNot Nothing Then fs.Dispose()
            End Select

            Return True

        End Function


        ''' <summary>
        ''' Writes the whole collection to the file chosen from ID, using the same naming rule as
        ''' Load; returns False only when error handling ends in Abort.
        ''' </summary>
        Public Function Save(Optional ByVal sID As String = "") As Boolean

            On Error GoTo Err

            If Len(sID) > 0 Then
                Me.ID = sID
            End If

            Dim sPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.CompanyName)
            sPath = Path.Combine(sPath, Application.ProductName)
            ' Creates the folder first, since Load does not create it and the FileStream below
            ' would fail without it.
            If Not Directory.Exists(sPath) Then Directory.CreateDirectory(sPath)
            If Len(Me.ID) > 0 Then
                sPath = Path.Combine(sPath, Me.ID.Replace("{", "").Replace("}", "").Replace("-", "") & ".xml")
            Else
                sPath = Path.Combine(sPath, "settings.xml")
            End If


            ' FileMode.Create truncates an existing file, so the new XML fully replaces the
            ' previous settings.
            Dim fs As New FileStream(sPath, FileMode.Create)
            Dim sw As New StreamWriter(fs)
            sw.Write(ClassSerialization.SerializeObjectToXmlString(Me, Nothing, ""))
            sw.Close()
            sw.Dispose()
            fs.Dispose()

            Return True

Err:

            Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
                Case MsgBoxResult.Abort
                    If fs IsNot Nothing Then fs.Dispose()
                    Return False
            End Select

            Return True

        End Function

        ''' <summary>
        ''' Overridable hook that Load calls on the loaded collection before copying its entries.
        ''' </summary>
        Protected Overridable Sub SetDefaults()
            If Len(Me.ID) Then

            End If
        End Sub

        Public Sub Add1(ByVal item As AppOption) Implements System.Collections.Generic.ICollection(Of AppOption).Add
        End Sub


#End Region

    End Class

#End Region


End Namespace
