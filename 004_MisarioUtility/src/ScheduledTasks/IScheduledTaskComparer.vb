' Orders scheduled tasks by ScheduleDate, earliest first. When either task is Nothing, it returns
' 0, so such entries count as equal to anything.
Imports System.Collections.Generic

Namespace ScheduledTasks
Public Class IScheduledTaskComparer
    Implements IComparer(Of IScheduledTask)

    Public Function Compare(ByVal x As IScheduledTask, ByVal y As IScheduledTask) As Integer Implements IComparer(Of IScheduledTask).Compare

        Dim ret As Integer
        If x IsNot Nothing AndAlso y IsNot Nothing Then
            ret = x.ScheduleDate.CompareTo(y.ScheduleDate)
        End If
        Return ret

    End Function
End Class
End Namespace
