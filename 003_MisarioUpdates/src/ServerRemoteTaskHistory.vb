''' <summary>
''' Maps each server-side history item's ID to the item, read from the *.xml files in
''' ServerRemoteTaskHistoryPath. Load clears the dictionary first and skips any file that fails
''' LoadByFileName. A duplicate ID makes Add throw; that exception is logged and Load returns False.
''' </summary>
Public Class ServerRemoteTaskHistory
    Inherits System.Collections.Generic.Dictionary(Of String, RemoteTaskHistoryItem)
    Public Function Load() As Boolean
        Me.Clear()
        Try
            Dim files() As String = System.IO.Directory.GetFiles(Globals.IniSettings.ServerRemoteTaskHistoryPath, "*.xml")
            For Each file As String In files
                Dim item As New Misario.Updates.RemoteTaskHistoryItem(Misario.Updates.enumRemoteTaskHistoryType.Server)
                If item.LoadByFileName(file) = True Then
                    Me.Add(item.ID, item)
                End If
            Next
            Return True
        Catch ex As System.Exception
            Misario.Updates.Globals.DebugEvent(ex.ToString)
        End Try
    End Function
End Class
