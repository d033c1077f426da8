Imports Misario.Utility.Exceptions

''' <summary>
''' The schedule of one downloaded remote task, a signed XML file in RemoteTaskTicklerPath.
''' </summary>
<Serializable()> Public Class ScheduledRemoteTaskTickler

    <Xml.Serialization.XmlAttribute()> Public Property RemoteTaskID As String = ""
    <Xml.Serialization.XmlAttribute()> Public Property ScheduleDate As Date = NullDate()
    <Xml.Serialization.XmlIgnore()> Public Property FileName As String = ""

    Public Sub New()
    End Sub

    Public Function LoadByFileName(ByVal sFileName As String) As Boolean
        Try
            Dim t As ScheduledRemoteTaskTickler = GetSignedObjectFromFile(Of ScheduledRemoteTaskTickler)(sFileName)
            If t Is Nothing Then Return False
            RemoteTaskID = t.RemoteTaskID
            ScheduleDate = t.ScheduleDate
            FileName = sFileName
            Return True
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Return False
    End Function
End Class
