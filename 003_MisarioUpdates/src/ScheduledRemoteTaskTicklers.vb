''' <summary>
''' Holds the tickler files found in the configured RemoteTaskTicklerPath. Load clears the list,
''' then keeps each *.xml file whose LoadByFileName returns True, and returns True. Any exception is
''' logged and makes Load return False, while items added so far stay in the list.
''' </summary>
Public Class ScheduledRemoteTaskTicklers
    Inherits System.Collections.Generic.List(Of ScheduledRemoteTaskTickler)

    Public Function Load() As Boolean
        Me.Clear()
        Try

            Dim files() As String = System.IO.Directory.GetFiles(Globals.IniSettings.RemoteTaskTicklerPath, "*.xml")
            For Each file As String In files
                Dim tickler As New Misario.Updates.ScheduledRemoteTaskTickler
                If tickler.LoadByFileName(file) = True Then
                    Me.Add(tickler)
                End If
            Next
            Return True

        Catch ex As System.Exception

            Misario.Updates.Globals.DebugEvent(ex.ToString)

        End Try

    End Function


End Class
