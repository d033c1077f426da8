' Defines a named task with results and a background flag. Executing uses CancelEventHandler, so
' handlers get a Cancel flag they can set.
Imports System.ComponentModel

Namespace IdleTasks

    Public Interface IIdleTask

        Event Executing As CancelEventHandler
        Event Executed As EventHandler
        Event ExecuteCancelled As EventHandler

        ReadOnly Property Results() As IdleTaskResults
        ReadOnly Property IsBackgroundTask() As Boolean
        ReadOnly Property Name() As String

        Sub Execute()

    End Interface

End Namespace
