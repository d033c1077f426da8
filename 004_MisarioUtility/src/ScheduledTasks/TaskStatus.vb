' Lists task states; Idle and Scheduled alias Waiting, value 0.
Namespace ScheduledTasks

    Public Enum TaskStatus
        Waiting
        Executing
        Cancelled
        Completed
        Idle = Waiting
        Scheduled = Waiting
    End Enum
End Namespace
