' Defines a named task with a schedule date, status and results. Executing gives handlers a
' settable Cancel flag, and StatusChanged signals changes to Status.
Imports System.ComponentModel

Namespace ScheduledTasks

    Public Interface IScheduledTask

        Event Executing As CancelEventHandler
        Event Executed As EventHandler
        Event Cancelled As EventHandler
        Event StatusChanged As EventHandler

        ReadOnly Property Results() As ScheduledTaskResults
        ReadOnly Property Name() As String
        ReadOnly Property ScheduleDate() As DateTime
        ''' <summary>
        ''' Idle and Scheduled share Waiting's value here.
        ''' </summary>
        ReadOnly Property Status() As TaskStatus

        Sub Cancel()
        Sub Execute()

    End Interface

End Namespace
