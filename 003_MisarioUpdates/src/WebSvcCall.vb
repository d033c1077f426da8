' Keeps one web service call, a method name plus its arguments, stamped with the computer name and
' creation time, so it can be written to an XML file and replayed later. Execute calls the named
' method on a WebSvcProxy by reflection. It removes the queue file once the call succeeds or is
' too old to matter. Save, LoadByFileName and Delete all act on the path from FileName, which is
' either the file the call was loaded from or one built from the method, computer and timestamp.
' ReadXml and WriteXml define the file layout, storing each argument with its assembly-qualified
' type so it can be read back as that type.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports Misario.Web.Services.SpankyWebSvc
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.IO
Imports Misario.Utility.IO
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions

<Serializable()>
<XmlRoot("WebSvcCall")>
Public Class WebSvcCall
    Implements IXmlSerializable

    Private _MethodName As String = ""
    ''' <summary>
    ''' Defaults to the local machine name and is part of the generated file name.
    ''' </summary>
    Private _ComputerName As String = My.Computer.Name
    Private _Params As Object() = {}
    ''' <summary>
    ''' Set at construction. It drives both the age check in Execute and the timestamp in the
    ''' generated file name.
    ''' </summary>
    Private _DateTime As DateTime = DataHelpers.DateNow
    ''' <summary>
    ''' Empty until LoadByFileName sets it; while it is empty, FileName builds a path from the
    ''' fields instead.
    ''' </summary>
    Private _FileName As String = ""
    <XmlIgnore()>
    Public ReadOnly Property FileName() As String
        Get
            Dim sFileName As String = ""
            If Len(_FileName) > 0 Then
                sFileName = _FileName
            Else
                ' For MethodName "Ping" and ComputerName "PC1" this gives "Ping_PC1_" plus a
                ' 14-digit timestamp, then ".xml" under the queue folder, if GetValidFileName
                ' leaves the text as it is. Two calls with the same method and computer in the
                ' same second share one name, so the later Save replaces the earlier file.
                sFileName = IOHelpers.GetValidFileName(_MethodName & "_" & _ComputerName & "_" & Format(_DateTime, "yyyyMMddHHmmss"))
                ' If GetValidFileName yields an empty string, FileName stays empty and Save and
                ' Delete do nothing.
                If Len(sFileName) > 0 Then
                    sFileName = Path.Combine(Globals.IniSettings.WebServiceCallQueuePath, sFileName & ".xml")
                End If
            End If
            Return sFileName
        End Get
    End Property
    <XmlAttribute()>
    Public Property [DateTime]() As DateTime
        Get
            Return _DateTime
        End Get
        Set(ByVal value As DateTime)
            _DateTime = value
        End Set
    End Property
    <XmlAttribute()>
    Public Property MethodName() As String
        Get
            Return _MethodName
        End Get
        Set(ByVal value As String)
            _MethodName = value
        End Set
    End Property
    <XmlAttribute()>
    Public Property [ComputerName]() As String
        Get
            Return _ComputerName
        End Get
        Set(ByVal value As String)
            _ComputerName = value
        End Set
    End Property
    <XmlElement()>
    Public Property Params() As Object()
        Get
            Return _Params
        End Get
        Set(ByVal value As Object())
            _Params = value
        End Set
    End Property
    Public Function Execute() As Boolean
        Dim bResult As Boolean
        Dim oType As Type = GetType(WebSvcProxy)
        Try
            ' Only calls stamped within five days of now, in either direction, are sent. A call
            ' dated six days ago gives 6, so it skips the proxy, yet its file is still deleted and
            ' Execute returns True, which takes it out of the queue.
            If Math.Abs(DateDiff(DateInterval.Day, _DateTime, DataHelpers.DateNow)) < 5 Then
                Dim proxy As New WebSvcProxy()
                ' DeclaredOnly limits the lookup to public instance methods declared on
                ' WebSvcProxy itself. The method's return value is cast to Boolean, and False
                ' returns early so the queue file is kept for a later retry.
                If Not CBool(oType.InvokeMember(_MethodName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.DeclaredOnly Or BindingFlags.InvokeMethod, Nothing, proxy, _Params)) Then
                    Return False
                End If
            End If
            Call Delete()
            bResult = True
        Catch ex As Exception
            ' On any exception the file is kept and Execute returns False, because bResult was
            ' never set.
            Call ExceptionHandler.HandleException(ex)
        End Try
        Return bResult
    End Function
    Public Function LoadByFileName(ByVal sFileName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            ' Returns False for an empty name, a missing file or content that cannot be read, and
            ' leaves the current fields unchanged in each case.
            If Len(sFileName) > 0 Then
                If IOHelpers.FileExists(sFileName, SupportMode) Then
                    Dim loaded As WebSvcCall = GetSignedObjectFromFile(Of WebSvcCall)(sFileName)
                    If loaded IsNot Nothing Then
                        _MethodName = loaded.MethodName
                        _ComputerName = loaded.ComputerName
                        _Params = loaded.Params
                        _DateTime = loaded.DateTime
                        ' Remembering the source path makes Delete and Save act on this exact file
                        ' rather than on a name rebuilt from the fields.
                        _FileName = sFileName
                        bResult = True
                    End If
                End If
            End If
        Catch ex As Exception
            Call ExceptionHandler.HandleException(ex)
        End Try
        Return bResult
    End Function
    Public Function Save() As Boolean
        Dim sFileName As String = FileName
        Dim bResult As Boolean = False
        Try
            If Len(sFileName) > 0 Then
                ' Removing an existing file first lets a call with the same name overwrite it.
                If IOHelpers.FileExists(sFileName, SupportMode) Then
                    Call Delete()
                End If
                Call SaveSignedObjectToFile(Me, sFileName)
                ' Success is judged by whether the file is present after the write.
                bResult = IOHelpers.FileExists(sFileName, SupportMode)
            End If
        Catch ex As Exception
            Call ExceptionHandler.HandleException(ex)
            ' Removes any file the failed write may have left, so a half-written call is not
            ' queued.
            Call Delete()
        End Try
        Return bResult
    End Function
    Public Function Delete() As Boolean
        Dim sFileName As String = FileName
        ' Returns True when there is nothing to delete. Only an exception from the existence check
        ' or from File.Delete gives False.
        Dim bResult As Boolean = True
        Try
            If Len(sFileName) > 0 Then
                If IOHelpers.FileExists(sFileName, SupportMode) Then
                    File.Delete(sFileName)
                End If
            End If
        Catch
            bResult = False
        End Try
        Return bResult
    End Function
    Protected Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        ' Returning Nothing is the usual IXmlSerializable practice; the layout is fixed by ReadXml
        ' and WriteXml.
        Return Nothing
    End Function
    ''' <summary>
    ''' Reads the layout that WriteXml writes. Exceptions are handled here and then rethrown;
    ''' fields read before a failure keep their new values.
    ''' </summary>
    Protected Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        Try
            Dim doc As New XmlDocument
            Dim oParams As New List(Of Object)
            doc.Load(reader)
            ' "//" finds the WebSvcCall element anywhere in the loaded fragment. A missing
            ' attribute leaves its field at the current value.
            Dim root As XmlNode = doc.SelectSingleNode("//WebSvcCall")
            Dim attr As XmlNode
            If Not root Is Nothing Then
                attr = root.Attributes.GetNamedItem("MethodName")
                If Not attr Is Nothing Then
                    _MethodName = attr.Value
                End If
                attr = root.Attributes.GetNamedItem("ComputerName")
                If Not attr Is Nothing Then
                    _ComputerName = attr.Value
                End If
                attr = root.Attributes.GetNamedItem("DateTime")
                If Not attr Is Nothing Then
                    ' Parsed with FromUTCTimeString to match the ToUTCTimeString format that
                    ' WriteXml writes.
                    _DateTime = DataHelpers.FromUTCTimeString(attr.Value)
                End If
                ' Each Param becomes an object of the type named in its type attribute, using its
                ' first child as the serialized value. A Param with no type, a type that cannot be
                ' resolved or no child is dropped, so the array can be shorter than the one
                ' written, though the order is kept.
                Dim nodes As XmlNodeList = root.SelectNodes("//Param")
                If Not nodes Is Nothing Then
                    For Each node As XmlNode In nodes
                        attr = node.Attributes.GetNamedItem("type")
                        If Not attr Is Nothing AndAlso Len(attr.Value) > 0 Then
                            Dim oType As Type = Type.GetType(attr.Value)
                            If Not oType Is Nothing AndAlso node.ChildNodes.Count > 0 Then
                                Dim nodeReader As New XmlNodeReader(node.ChildNodes(0))
                                Dim serializer As New XmlSerializer(oType)
                                Dim oParam As Object = serializer.Deserialize(nodeReader)
                                nodeReader.Close()
                                oParams.Add(oParam)
                            End If
                        End If
                    Next
                End If
            End If
            ' Runs even when no root is found, in which case Params becomes an empty array.
            _Params = oParams.ToArray
        Catch ex As Exception
            Call ExceptionHandler.HandleException(ex)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The serializer that calls this has already opened the WebSvcCall root element, so only
    ''' attributes and child content are written here.
    ''' </summary>
    Protected Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        Try
            writer.WriteAttributeString("MethodName", _MethodName)
            writer.WriteAttributeString("ComputerName", _ComputerName)
            writer.WriteAttributeString("DateTime", DataHelpers.ToUTCTimeString(_DateTime))
            writer.WriteStartElement("Params")
            If Not _Params Is Nothing Then
                For Each oParam As Object In _Params
                    writer.WriteStartElement("Param")
                    ' The assembly-qualified name is what ReadXml passes to Type.GetType to
                    ' recover the argument's type.
                    writer.WriteAttributeString("type", oParam.GetType.AssemblyQualifiedName)
                    Dim serializer As New XmlSerializer(oParam.GetType)
                    ' Each argument is serialized with its own XmlSerializer inside its Param
                    ' element, becoming the child that ReadXml deserializes.
                    serializer.Serialize(writer, oParam)
                    writer.WriteEndElement()
                Next
            End If
            writer.WriteEndElement()
        Catch ex As Exception
            Call ExceptionHandler.HandleException(ex)
            ' Rethrowing lets the caller of the serializer see the failure; in Save this leads to
            ' deleting the file.
            Throw
        End Try
    End Sub

    Public Sub New()
    End Sub
    Public Sub New(ByVal methodName As String)
        MyClass.New()
        _MethodName = methodName
    End Sub
    ''' <summary>
    ''' params may be Nothing, as AddCall passes by default. WriteXml then writes an empty Params
    ''' element, and InvokeMember receives no arguments.
    ''' </summary>
    Public Sub New(ByVal methodName As String, ByVal params() As Object)
        MyClass.New(methodName)
        _Params = params
    End Sub

End Class
