Imports Misario.Utility
Imports Misario.Utility.ScheduledTasks
Public Class StartDownloadsTask
    Inherits ScheduledTask

    Private _Manager As UpdateManager

    Protected Overrides Sub OnExecute()
        ' Unlike the BITS completion task, this always schedules its next run, but only after
        ' StartDownloads returns without throwing.
        _Manager.StartDownloads()
        _Manager.ScheduleNextStartDownloadsTask()
    End Sub

    Public Sub New(ByVal sName As String, ByVal dtSchedule As Date, ByVal mgr As UpdateManager)
        MyBase.New(sName, dtSchedule)

        _Manager = mgr
    End Sub
End Class
