' Adds XML serialization to a generic dictionary, writing each entry as an item element that holds
' a key element and a value element. WriteXml and ReadXml convert each key and value with a
' separate XmlSerializer for K and for T, so both types must themselves be XML-serializable.
' GetSchemaType is the method named by the XmlSchemaProvider attribute. It builds the schema the
' serializer reports by importing the schemas for K and T and describing a repeated key/value
' sequence. Concrete subclasses fix K and T, since the constructor is protected.
#Region " Imports "

Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema

#End Region

Namespace Data

    <System.CLSCompliant(True)> _
    <XmlSchemaProvider("GetSchemaType"), XmlRoot(Namespace:="https://updates.vendor.example/ortho/dictionary", IsNullable:=True, ElementName:="SerializableDictionary")> _
    Public MustInherit Class SerializableDictionaryBase(Of K, T)
        Inherits Dictionary(Of K, T)
        Implements IXmlSerializable

#Region " Attributes "

        ''' <summary>
        ''' Holds the same namespace given in the XmlRoot attribute; GetSchemaType and WriteXml both
        ''' use it to qualify the dictionary's type name.
        ''' </summary>
        Private Shared [Namespace] As String = "https://updates.vendor.example/ortho/dictionary"

#End Region

#Region " Constructors "

        Protected Sub New()
        End Sub

#End Region

#Region "IXmlSerializable Members"

        Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            ' Returning Nothing is expected here because the schema comes from the
            ' XmlSchemaProvider method.
            Return Nothing
        End Function

        Public Shared Function GetSchemaType(ByVal xss As XmlSchemaSet) As XmlQualifiedName
            Dim xrIm As New System.Xml.Serialization.XmlReflectionImporter()
            Dim xss2 As New System.Xml.Serialization.XmlSchemas()
            Dim xse2 As New System.Xml.Serialization.XmlSchemaExporter(xss2)
            ' Importing and exporting the mappings for K and T fills xss2 with the schemas those
            ' types serialize to and supplies their XSD type names.
            Dim keyTypeMapping = xrIm.ImportTypeMapping(GetType(K))
            Dim valueTypeMapping = xrIm.ImportTypeMapping(GetType(T))
            xse2.ExportTypeMapping(keyTypeMapping)
            xse2.ExportTypeMapping(valueTypeMapping)

            ' Schema选择当前命名空间下第一个
            Dim ss As XmlSchema = Nothing
            ' 寻找此命名空间（Namespace）定义的元素
            For Each schema As XmlSchema In xss2
                ' If exporting K or T already produced a schema in this namespace, the dictionary
                ' type is added to that schema instead of a second one.
                If [Namespace] = schema.TargetNamespace Then
                    ss = schema
                    Exit For
                End If
            Next

            ' 如果不存在，生成此Namespace定义的 Schema 对象
            If ss Is Nothing Then
                ss = New XmlSchema()
                ss.TargetNamespace = [Namespace]
            End If

            For Each schema As XmlSchema In xss2
                ' 确保只处理非本 Namespace 的元素
                ' 在这些元素之上定义一个类似 xmls:q7=... 的前缀
                If Not [Namespace] = schema.TargetNamespace Then
                    ' Each schema from another namespace is handed to the caller's set and
                    ' imported by ss, so the key and value types can be resolved across
                    ' namespaces.
                    xss.Add(schema)
                    Dim import As New System.Xml.Schema.XmlSchemaImport()
                    import.Namespace = schema.TargetNamespace
                    ss.Includes.Add(import)
                End If
            Next

            Dim st As New XmlSchemaComplexType()
            Dim sq As New XmlSchemaSequence()

            ' 增加子节点项
            sq.Items.Add(XmlElement("key", New XmlQualifiedName(keyTypeMapping.XsdTypeName, keyTypeMapping.XsdTypeNamespace)))
            sq.Items.Add(XmlElement("value", New XmlQualifiedName(valueTypeMapping.XsdTypeName, valueTypeMapping.XsdTypeNamespace)))
            ' Decimal.MaxValue is how XmlSchemaParticle expresses maxOccurs="unbounded", so the
            ' key/value pair can repeat once per entry.
            sq.MaxOccurs = Decimal.MaxValue
            st.Particle = sq
            ' For example, K = String and T = Int32 gives Dictionary_Of_Int32_KeyedBy_String, with
            ' the value type named first.
            st.Name = "Dictionary_Of_" & GetType(T).Name & "_KeyedBy_" & GetType(K).Name
            ss.Items.Add(st)

            xss.Add(ss)

            Return New XmlQualifiedName(st.Name, [Namespace])
        End Function
        Private Shared Function XmlElement(ByVal name As String, ByVal type As XmlQualifiedName) As XmlSchemaElement
            Dim el As New XmlSchemaElement()
            el.Name = name
            el.SchemaTypeName = type
            Return el
        End Function
        Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
            reader.MoveToContent()

            Dim keySerializer As New XmlSerializer(GetType(K))
            Dim valueSerializer As New XmlSerializer(GetType(T))

            ' IsEmptyElement has to be read before Read moves past the start tag. An empty wrapper
            ' has no end tag, so the method returns right after consuming it.
            Dim wasEmpty As Boolean = reader.IsEmptyElement
            reader.Read()

            If wasEmpty Then Exit Sub

            ' MoveToContent at the end of each pass skips whitespace, so NodeType shows either the
            ' next item or the wrapper's end tag.
            While Not (reader.NodeType = XmlNodeType.EndElement)

                reader.ReadStartElement("item")

                reader.ReadStartElement("key")
                Dim key As K = CType(keySerializer.Deserialize(reader), K)
                reader.ReadEndElement()

                reader.ReadStartElement("value")
                Dim value As T = CType(valueSerializer.Deserialize(reader), T)
                reader.ReadEndElement()

                ' Dictionary.Add throws on a duplicate key, so input that repeats a key stops the
                ' read at that entry.
                MyBase.Add(key, value)

                reader.ReadEndElement()
                reader.MoveToContent()

            End While

            ' Consuming the wrapper's end tag leaves the reader just past this dictionary for the
            ' caller.
            reader.ReadEndElement()
        End Sub
        Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
            Dim keySerializer As New XmlSerializer(GetType(K))
            Dim valueSerializer As New XmlSerializer(GetType(T))

            Dim sQualifiedName = GetQualifiedName([Namespace], writer)
            ' The xsi:type attribute names the concrete subclass. GetQualifiedName may also write
            ' an xmlns declaration, so both calls must come before the first child element is
            ' started.
            writer.WriteAttributeString("xsi", "type", "http://www.w3.org/2001/XMLSchema-instance", sQualifiedName)

            For Each key As K In Me.Keys

                writer.WriteStartElement("item")
                writer.WriteStartElement("key")
                keySerializer.Serialize(writer, key)
                writer.WriteEndElement()
                writer.WriteStartElement("value")
                Dim value As T = MyBase.Item(key)
                valueSerializer.Serialize(writer, value)
                writer.WriteEndElement()
                writer.WriteEndElement()

            Next
        End Sub
        Private Function GetQualifiedName(ByVal ns As String, ByVal w As XmlWriter) As String
            Dim strTypeName = Me.GetType().Name

            ' Without a namespace, the bare type name is used.
            If ns Is Nothing Or ns.Length = 0 Then
                Return strTypeName
            End If

            ' A prefix already in scope is reused. Otherwise the XML namespace gets its reserved
            ' prefix and any other namespace is declared here as tns.
            Dim prefix = w.LookupPrefix(ns)
            If prefix Is Nothing Then

                If ns = "http://www.w3.org/XML/1998/namespace" Then
                    prefix = "xml"
                Else
                    prefix = "tns"
                    w.WriteAttributeString("xmlns", prefix, Nothing, ns)
                End If
            Else
                ' An empty prefix means ns is the default namespace, so the name is written
                ' unprefixed.
                If prefix.Length = 0 Then
                    Return strTypeName
                End If
            End If

            ' For example, a subclass named StringMap with a newly declared prefix yields
            ' tns:StringMap.
            Return prefix & ":" & strTypeName
        End Function

#End Region

    End Class

End Namespace
