Namespace ScheduledTasks

    Public Enum TaskStatus
        ''' <summary>
        ''' Waiting is 0, so a new task status starts as Waiting.
        ''' </summary>
        Waiting
        Executing
        Cancelled
        Completed
    End Enum
End Namespace
