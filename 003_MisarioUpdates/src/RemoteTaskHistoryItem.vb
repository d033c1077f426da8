Imports System.IO
Imports Misario.Utility.IO
Imports Misario.Utility.Exceptions
Imports Misario.Web.Services

''' <summary>
''' One remote task run, read from a signed XML file in the local or server RemoteTaskHistory
''' folder; its result, when there is one, is the signed file of the same name under Results.
''' </summary>
<Serializable()> Public Class RemoteTaskHistoryItem

    <Xml.Serialization.XmlAttribute()> Public Property ID As String = ""
    <Xml.Serialization.XmlAttribute()> Public Property TaskFileName As String = ""
    <Xml.Serialization.XmlAttribute()> Public Property TaskDescription As String = ""
    <Xml.Serialization.XmlAttribute()> Public Property [Date] As Date = NullDate()
    <Xml.Serialization.XmlIgnore()> Public Property Type As enumRemoteTaskHistoryType
    <Xml.Serialization.XmlIgnore()> Public Property Result As SpankyWebSvc.CustomerRemoteTaskResult

    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property HasResult As Boolean
        Get
            Return Result IsNot Nothing
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal eType As enumRemoteTaskHistoryType)
        Type = eType
    End Sub

    Public Function LoadByFileName(ByVal sFileName As String) As Boolean
        Try
            Dim item As RemoteTaskHistoryItem = GetSignedObjectFromFile(Of RemoteTaskHistoryItem)(sFileName)
            If item Is Nothing Then Return False
            ID = item.ID
            TaskFileName = item.TaskFileName
            TaskDescription = item.TaskDescription
            [Date] = item.Date
            Dim sResults As String = If(Type = enumRemoteTaskHistoryType.Server, Globals.IniSettings.ServerRemoteTaskHistoryResultsPath, Globals.IniSettings.LocalRemoteTaskHistoryResultsPath)
            Dim sResultFile As String = Path.Combine(sResults, Path.GetFileName(sFileName))
            If IOHelpers.FileExists(sResultFile, SupportMode) Then
                Result = GetSignedObjectFromFile(Of SpankyWebSvc.CustomerRemoteTaskResult)(sResultFile)
            End If
            Return True
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Return False
    End Function
End Class
