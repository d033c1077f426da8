Imports Misario.Utility
Imports Misario.Utility.ScheduledTasks
Public Class CompleteBITSJobsTask
    Inherits ScheduledTask

    Private _Manager As UpdateManager

    ''' <summary>
    ''' When CompleteJobs returns False, the task schedules another run of itself through the
    ''' manager; when it returns True, nothing further is scheduled here.
    ''' </summary>
    Protected Overrides Sub OnExecute()
        If Not _Manager.CompleteJobs() Then
            _Manager.ScheduleNextCompleteBitsJobsTask()
        End If
    End Sub

    Public Sub New(ByVal sName As String, ByVal dtSchedule As Date, ByVal mgr As UpdateManager)
        MyBase.New(sName, dtSchedule)
        _Manager = mgr
    End Sub

End Class
