' A scheduled task created with a name and due date that keeps the UpdateManager it is given in
' _Manager.
Imports Misario.Updates
Imports Misario.Utility.ScheduledTasks

Public Class ScheduledInstallerReminderTask
    Inherits ScheduledTask

    Private _Manager As UpdateManager

    Protected Overrides Sub OnExecute()

    End Sub

    Public Sub New(sName As String, dtSchedule As Date, mgr As UpdateManager)
        MyBase.New(sName, dtSchedule)
        _Manager = mgr
    End Sub
End Class
