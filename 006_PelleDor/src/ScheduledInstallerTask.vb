Imports Misario.Updates
Imports Misario.Utility.ScheduledTasks

Public Class ScheduledInstallerTask
    Inherits ScheduledTask

    Private _Manager As UpdateManager

    ''' <summary>
    ''' Runs when the schedule comes due and installs with the Automatic install type.
    ''' </summary>
    Protected Overrides Sub OnExecute()
        _Manager.InstallUpdates(enumInstallType.Automatic)
    End Sub

    Public Sub New(sName As String, dtSchedule As Date, mgr As UpdateManager)
        MyBase.New(sName, dtSchedule)
        _Manager = mgr
    End Sub
End Class
