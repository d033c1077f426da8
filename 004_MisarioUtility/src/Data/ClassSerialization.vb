' Wraps XmlSerializer to convert objects to and from XML files, strings, streams and XmlDocuments.
' Most of the writers go through SerializeObjectToXmlStream: the file writer passes it a
' FileStream, while the string and document writers use the MemoryStream overload, rewind it and
' read it back. The readers build a serializer for T and read from a StringReader, a FileStream,
' an XmlNodeReader or the given stream. Errors inside the Try blocks are swallowed, so a failure
' shows up as an empty string, an empty document, an empty file or the default of T rather than an
' exception.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization


Namespace Data

    Public Class ClassSerialization

        Public Shared Sub SerializeObjectToXmlFile(ByVal sFilePath As String, ByVal obj As Object, Optional ByVal objType As Type = Nothing, Optional ByVal sRootElement As String = "")
            Dim fs As FileStream = Nothing

            Try
                ' File.Create truncates an existing file, so a failed or skipped serialization,
                ' for example with obj set to Nothing, leaves an empty file behind.
                fs = File.Create(sFilePath)
                SerializeObjectToXmlStream(fs, obj, objType, sRootElement)
                fs.Flush()
            Catch ex As Exception

            Finally
                If Not fs Is Nothing Then
                    fs.Close()
                    fs.Dispose()
                End If
            End Try
        End Sub

        Public Shared Function SerializeObjectToXmlString(ByVal obj As Object, Optional ByVal objType As Type = Nothing, Optional ByVal sRootElement As String = "") As String
            Dim stm As Stream = Nothing
            Dim res As String = ""

            Try
                ' After writing, the MemoryStream is positioned at its end, which is why the Seek
                ' below rewinds it before reading.
                stm = SerializeObjectToXmlStream(obj, objType, sRootElement)
                If (Not IsNothing(stm) AndAlso stm.CanRead) Then
                    Dim utf8 As New UTF8Encoding()
                    Dim br As BinaryReader = New BinaryReader(stm)
                    stm.Seek(0, SeekOrigin.Begin)
                    ' Serialize writes UTF-8 with a byte-order mark, which decodes to a leading
                    ' U+FEFF character; TrimStart removes it so the string starts at the XML
                    ' declaration.
                    res = New String(utf8.GetChars(br.ReadBytes(CInt(stm.Length)))).TrimStart(ChrW(&HFEFF))
                End If
            Catch ex As Exception

            Finally
                If (Not IsNothing(stm)) Then
                    stm.Close()
                    stm.Dispose()
                End If
            End Try

            Return res
        End Function

        Public Shared Sub SerializeObjectToXmlStream(ByVal s As System.IO.Stream, ByVal obj As Object, Optional ByVal objType As Type = Nothing, Optional ByVal sRootElement As String = "")

            Try

                If Not IsNothing(obj) Then
                    ' Without an explicit type, the runtime type of obj is used; when obj is
                    ' Nothing, nothing is written at all.
                    If (IsNothing(objType)) Then objType = obj.GetType()

                    Dim ser As XmlSerializer
                    ' Len returns 0 for both Nothing and "", so either one keeps the type's own
                    ' root name; any other value overrides the root element name.
                    If (Len(sRootElement) > 0) Then
                        ser = New XmlSerializer(objType, New XmlRootAttribute(sRootElement))
                    Else
                        ser = New XmlSerializer(objType)
                    End If

                    ser.Serialize(s, obj)
                End If
            Catch ex As Exception

            End Try
        End Sub

        Public Shared Function SerializeObjectToXmlStream(ByVal obj As Object, Optional ByVal objType As Type = Nothing, Optional ByVal sRootElement As String = "") As Stream
            Dim stmData As New MemoryStream()

            Try
                SerializeObjectToXmlStream(stmData, obj, objType, sRootElement)

            Catch ex As Exception
            End Try

            ' The stream is returned even if serialization failed, in which case it may be empty;
            ' the caller owns it and must dispose it.
            Return stmData
        End Function

        Public Shared Function SerializeObjectToXmlDocument(ByVal obj As Object, Optional ByVal objType As Type = Nothing, Optional ByVal sRootElement As String = "") As XmlDocument
            Dim stm As Stream = Nothing
            Dim xml As New XmlDocument

            Try
                stm = SerializeObjectToXmlStream(obj, objType, sRootElement)
                If (Not IsNothing(stm) AndAlso stm.CanRead) Then
                    stm.Seek(0, SeekOrigin.Begin)
                    ' An empty stream makes Load throw, and that is swallowed, so an obj of
                    ' Nothing gives an empty XmlDocument.
                    xml.Load(stm)
                End If
            Catch ex As Exception

            Finally
                If Not IsNothing(stm) Then
                    stm.Close()
                    stm.Dispose()
                End If
            End Try

            Return xml
        End Function


        Public Shared Function DeserializeObjectFromXmlString(Of T)(ByVal strXML As String) As T
            Dim res As T = Nothing
            Dim sr As StringReader = Nothing

            Try
                Dim ser As XmlSerializer = New XmlSerializer(GetType(T))
                sr = New StringReader(strXML)
                ' The Object result is converted to T implicitly; a failed conversion is swallowed
                ' like a parse error, and the default of T is returned.
                res = ser.Deserialize(sr)
            Catch ex As Exception

            Finally
                If Not IsNothing(sr) Then sr.Dispose()
            End Try

            Return res
        End Function

        Public Shared Function DeserializeObjectFromXmlFile(Of T)(ByVal sFilePath As String) As T
            Dim res As T = Nothing
            Dim fs As FileStream = Nothing

            Try
                ' A missing file returns the default of T without opening anything.
                If File.Exists(sFilePath) Then
                    fs = New FileStream(sFilePath, FileMode.Open, FileAccess.Read)
                    res = DeserializeObjectFromXmlStream(Of T)(fs)
                End If
            Catch ex As Exception

            Finally
                If Not IsNothing(fs) Then
                    fs.Close()
                    fs.Dispose()
                End If
            End Try

            Return res
        End Function

        Public Shared Function DeserializeObjectFromXmlDocument(Of T)(ByVal xml As XmlDocument) As T
            Dim res As T = Nothing
            ' The reader starts at the document element, so the XML declaration and anything
            ' before the root element are not read.
            Dim rdr As New XmlNodeReader(xml.DocumentElement())

            Try
                Dim ser As XmlSerializer = New XmlSerializer(GetType(T))
                res = ser.Deserialize(rdr)
            Catch ex As Exception

            Finally
                If Not IsNothing(rdr) AndAlso rdr.ReadState <> ReadState.Closed Then rdr.Close()
            End Try

            Return res
        End Function

        Public Shared Function DeserializeObjectFromXmlStream(Of T)(ByVal s As Stream) As T
            Dim res As T = Nothing
            Dim sr As StringReader = Nothing

            Try
                Dim ser As XmlSerializer = New XmlSerializer(GetType(T))
                res = ser.Deserialize(s)
            Catch ex As Exception

            Finally
                If Not IsNothing(sr) Then sr.Dispose()
            End Try

            Return res
        End Function

    End Class

End Namespace
