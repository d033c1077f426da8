Public Class RefreshComputerDataTask
    Inherits Misario.Utility.ScheduledTasks.ScheduledTask

#Region "Private Members"
    Private _Manager As UpdateManager
#End Region

#Region "Public Methods"
    Protected Overrides Sub OnExecute()
        _Manager.RefreshComputerData()
        ' The next refresh is scheduled only after RefreshComputerData returns; if that call
        ' throws, no next task is scheduled.
        _Manager.ScheduleNextRefreshComputerDataTask()
    End Sub
#End Region

    Public Sub New(ByVal sName As String, ByVal dtSchedule As Date, ByVal mgr As UpdateManager)
        MyBase.New(sName, dtSchedule)
        _Manager = mgr
    End Sub

End Class
