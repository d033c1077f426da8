' Runs a process-wide task scheduler: one background thread sleeps on a shared monitor, sorts the
' queued tasks by ScheduleDate, and hands each due task to the thread pool. Add and Remove pulse
' the monitor, so the thread re-evaluates the earliest due time at once. A task also leaves the
' queue when its StatusChanged event reports Cancelled, Completed or Executing. The shared
' constructor starts the thread the first time the class is used. Stop and the CancelAllTasks
' overloads halt that thread and start a new one afterwards.
Imports System.Threading
Imports System.Collections.Generic
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions

Namespace ScheduledTasks
Public Class ScheduledTaskEngine
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The lock that guards _TaskList, and also the monitor the scheduler waits and is pulsed on.
    ''' Every read or change of the list happens inside SyncLock on it.
    ''' </summary>
    Private Shared _SyncObj As Object
    Private Shared _Thread As Thread
    Private Shared _TaskList As List(Of IScheduledTask)
    ''' <summary>
    ''' The scheduler checks this after waking. When it is False, the scheduler leaves its loop and
    ''' the thread ends.
    ''' </summary>
    Private Shared _IsRunning As Boolean
    ' Event declaration
    Public Shared Event TaskStatusChanged As EventHandler

    ''' <summary>
    ''' Attached to each task in Add. Remove takes the lock again, which works even when the event
    ''' is raised on a thread already holding it, because monitors are re-entrant.
    ''' </summary>
    Private Shared Sub OnTaskStatusChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim myTask As IScheduledTask = CType(sender, IScheduledTask)
        If myTask.Status = TaskStatus.Cancelled _
        Or myTask.Status = TaskStatus.Completed _
        Or myTask.Status = TaskStatus.Executing Then
            Remove(myTask)
        End If
    End Sub

    Public Shared ReadOnly Property IsRunning() As Boolean
        Get
            Return _IsRunning
        End Get
    End Property

    ''' <summary>
    ''' Runs once, before the first use of any shared member, so the scheduler thread is already
    ''' running when the first task is added.
    ''' </summary>
    Shared Sub New()
        _SyncObj = New Object
        _IsRunning = False
        _TaskList = New List(Of IScheduledTask)
        Start()
    End Sub

    Public Shared Sub Add(ByVal task As IScheduledTask)
        If task Is Nothing Then
            Throw New ArgumentNullException("task")
        End If
        SyncLock _SyncObj
            _TaskList.Add(task)
            ' Adding the same task twice stores it twice and attaches the handler twice. Each
            ' later Remove takes out one entry and one handler.
            AddHandler task.StatusChanged, AddressOf OnTaskStatusChanged
            ' Wakes the scheduler, so a task due earlier than the one it is waiting for is noticed
            ' now rather than when the current timed wait ends.
            Monitor.Pulse(_SyncObj)
        End SyncLock
    End Sub

    Public Shared Function Remove(ByVal task As IScheduledTask) As Boolean
        If task Is Nothing Then
            Throw New ArgumentNullException("task")
        End If

        SyncLock _SyncObj
            ' Returns False when the task is not queued, for example when the scheduler has
            ' already dequeued it.
            If _TaskList.Contains(task) = True Then
                RemoveHandler task.StatusChanged, AddressOf OnTaskStatusChanged
                _TaskList.Remove(task)
                Monitor.Pulse(_SyncObj)
                Return True
            Else
                Return False
            End If
        End SyncLock
    End Function

    Public Shared Sub Start()
        Try
            ' The flag is set before the thread starts, so the new scheduler does not exit on its
            ' first wake.
            _IsRunning = True
            _Thread = ThreadManager.GetBackgroundThread("ScheduledTaskEngine", AddressOf Scheduler, ThreadPriority.Normal)
            _Thread.Start()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
            'Do nothing
        End Try
    End Sub

    Public Shared Sub [Stop]()
        Try
            ' The flag is cleared before the pulse, so a woken scheduler exits its loop. Abort
            ' ends the thread otherwise, and Scheduler swallows the resulting
            ' ThreadAbortException.
            _IsRunning = False
            SyncLock _SyncObj
                If ThreadManager.IsThreadRunning(_Thread) = True Then
                    Monitor.Pulse(_SyncObj)
                    _Thread.Abort()
                End If
            End SyncLock
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
            'do none
        End Try
    End Sub

    Public Overloads Shared Function GetTasksByName(ByVal sName As String) As List(Of IScheduledTask)
        Dim result As New List(Of IScheduledTask)

        Try
            SyncLock _SyncObj
                For Each Scheduled As IScheduledTask In _TaskList
                    Dim bFound As Boolean = False
                    ' A leading % means "ends with" and a trailing * means "starts with", with
                    ' every % or * removed from the pattern first. Anything else needs an exact
                    ' match. For example, "%Backup" matches "NightlyBackup", and "Report*" matches
                    ' "ReportDaily". A Nothing name throws, is handled, and yields an empty list.
                    If sName.StartsWith("%") AndAlso Scheduled.Name.EndsWith(sName.Replace("%", "")) Then
                        bFound = True
                    ElseIf sName.EndsWith("*") AndAlso Scheduled.Name.StartsWith(sName.Replace("*", "")) Then
                        bFound = True
                    ElseIf Scheduled.Name = sName Then
                        bFound = True
                    End If
                    If bFound = True Then
                        result.Add(Scheduled)
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

        ' Sorts the new list outside the lock. The queue itself is not reordered.
        result.Sort(New IScheduledTaskComparer)
        Return result
    End Function

    ''' <summary>
    ''' Holds the lock for the whole loop, except inside Monitor.Wait, which releases it. That is
    ''' how Add and Remove get in and pulse.
    ''' </summary>
    Private Shared Sub Scheduler()
        Try
            Dim comparer As New IScheduledTaskComparer
            SyncLock _SyncObj
                Do
                    'Get the the next task to be run
                    Do While _TaskList.Count = 0
                        ' An untimed wait: with no tasks, only a pulse from Add, Remove or Stop
                        ' wakes the scheduler.
                        Monitor.Wait(_SyncObj)
                        If _IsRunning = False Then
                            Exit Sub
                        End If
                    Loop
                    ' Re-sorted on every pass, so item 0 is the earliest task. List.Sort is
                    ' unstable, so tasks with equal dates run in no fixed order.
                    _TaskList.Sort(comparer)
                    Dim task As IScheduledTask = _TaskList.Item(0)
                    If task.ScheduleDate <= DataHelpers.DateNow() Then
                        ' Dequeue the task and do it
                        Remove(task)
                        ' Executing on a pool thread means a long task does not hold up the loop,
                        ' which moves straight on to the next earliest task.
                        ThreadPool.QueueUserWorkItem(AddressOf RunTask, task)
                    Else
                        ' We don't have to do anything until 'dueTime',
                        ' so wait until then to pulse us.
                        Dim ts As TimeSpan = task.ScheduleDate - DataHelpers.DateNow()
                        If ts.TotalMilliseconds > 0 Then
                            Monitor.Wait(_SyncObj, ts)
                            If _IsRunning = False Then
                                ' A timed wait that ends with the flag still True carries on with
                                ' the loop. Exit Do leaves the loop and the lock, and the thread
                                ' ends.
                                Exit Do
                            End If
                        End If
                    End If
                Loop
            End SyncLock
        Catch exThread As ThreadAbortException
            'Do nothing
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
            'Do nothing
        End Try
    End Sub

    Private Shared Sub RunTask(ByVal obj As Object)
        Try
            ' Any exception from Execute, or from the cast, is passed to ExceptionHandler instead
            ' of ending the pool thread.
            Dim task As IScheduledTask = CType(obj, IScheduledTask)
            task.Execute()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ' Cancel and remove all tasks
    Public Overloads Shared Sub CancelAllTasks()
        Try
            ' Stopped first, so the scheduler cannot hand tasks to the pool while they are being
            ' cancelled.
            [Stop]()
            Dim taskList As New List(Of IScheduledTask)
            SyncLock _SyncObj
                For Each task As IScheduledTask In _TaskList
                    taskList.Add(task)
                Next
            End SyncLock

            ' Cancel is called outside the lock, because a task reporting Cancelled removes itself
            ' through Remove, which needs the lock. The 100 ms pause per task means ten tasks take
            ' at least a second.
            For Each task As IScheduledTask In taskList
                task.Cancel()
                Thread.Sleep(100)
            Next
            ' Only the cancelled tasks go; a task added meanwhile stays queued.
            SyncLock _SyncObj
                _TaskList.RemoveAll(AddressOf taskList.Contains)
            End SyncLock
            ' A new scheduler thread picks up whatever is still queued.
            Start()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    Public Overloads Shared Sub CancelAllTasks(ByVal sName As String)
        Try
            ' The tasks are selected before Stop. Unlike the parameterless overload, this one does
            ' not remove them from the queue itself; they leave only through OnTaskStatusChanged.
            Dim taskList As List(Of IScheduledTask) = GetTasksByName(sName)

            [Stop]()
            For Each task As IScheduledTask In taskList
                task.Cancel()
                Thread.Sleep(100)
            Next
            Start()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
End Class
End Namespace
