' Defines two scheduled tasks. Each is built from a name and a schedule time, which go to the
' ScheduledTask base, and an UpdateManager, which it keeps in a private field.
Imports Misario.Updates
Imports Misario.Utility.ScheduledTasks

Public Class ConsoleRefreshTask 
    Inherits ScheduledTask

    Private _Manager As UpdateManager

    Protected Overrides Sub OnExecute()

    End Sub

    Public Sub New(ByVal sName As String, ByVal dtSchedule As DateTime, _
                   ByVal mgr As UpdateManager)
        ' The base class takes the name and time, and the manager is stored only in this class.
        MyBase.New(sName, dtSchedule)
        _Manager = mgr
    End Sub

End Class

Public Class CheckMessagesTask 
    Inherits ScheduledTask

    Private _Manager As UpdateManager

    Protected Overrides Sub OnExecute()

    End Sub

    Public Sub New(ByVal sName As String, ByVal dtSchedule As DateTime, _
                   ByVal mgr As UpdateManager)
        MyBase.New(sName, dtSchedule)
        _Manager = mgr
    End Sub

End Class
