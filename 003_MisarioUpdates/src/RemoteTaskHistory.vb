''' <summary>
''' The remote task runs of this computer and of the site, local ones first.
''' </summary>
Public Class RemoteTaskHistory
    Inherits List(Of RemoteTaskHistoryItem)

    Public Function Load() As Boolean
        Clear()
        Try
            LoadFolder(Globals.IniSettings.LocalRemoteTaskHistoryPath, enumRemoteTaskHistoryType.Local)
            LoadFolder(Globals.IniSettings.ServerRemoteTaskHistoryPath, enumRemoteTaskHistoryType.Server)
            Return True
        Catch ex As Exception
            Globals.DebugEvent(ex.ToString)
        End Try
        Return False
    End Function

    Private Sub LoadFolder(ByVal sPath As String, ByVal eType As enumRemoteTaskHistoryType)
        For Each sFile As String In System.IO.Directory.GetFiles(sPath, "*.xml")
            Dim item As New RemoteTaskHistoryItem(eType)
            If item.LoadByFileName(sFile) Then Add(item)
        Next
    End Sub
End Class
