' A scheduled task that, once due, calls RefreshLicenseData(False) on the UpdateManager passed to
' its constructor.
Imports Misario.Updates
Imports Misario.Utility.ScheduledTasks

Public Class LicenseRefreshTask
    Inherits ScheduledTask

    Private _Manager As UpdateManager

    Protected Overrides Sub OnExecute()
        _Manager.RefreshLicenseData(False)
    End Sub

    Public Sub New(sName As String, dtSchedule As Date, mgr As UpdateManager)
        MyBase.New(sName, dtSchedule)
        _Manager = mgr
    End Sub
End Class
