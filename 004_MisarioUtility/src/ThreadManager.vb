' Creates named threads with a set priority and background flag, starts them, tests whether they
' run, and queues thread-pool work, reporting each step through shared events. Every Get*Thread
' overload funnels into one of the two three-argument versions, which build the Thread, raise
' ThreadCreated and return it unstarted. StartThread then starts the thread and raises
' ThreadStarted. When no name is passed, GetThreadName builds one from the delegate's method, and
' the priority defaults to Normal. The events are Shared, so one handler hears about every thread
' made here, on the calling thread.
Imports System.Threading

Public Class ThreadManager
  Public Delegate Sub ThreadCreatedEventHandler(ByVal Name As String, _
                                                ByVal Priority As ThreadPriority, _
                                               ByVal IsBackgroundThread As Boolean)
  Public Delegate Sub ThreadStartedEventHandler(ByVal Name As String, _
                                                ByVal Priority As ThreadPriority, _
                                               ByVal IsBackgroundThread As Boolean)
  Public Delegate Sub ThreadPoolItemAddedEventHandler(ByVal Name As String)
  Public Shared Event ThreadCreated As ThreadCreatedEventHandler
  Public Shared Event ThreadStarted As ThreadStartedEventHandler
  Public Shared Event ThreadPoolItemAdded As ThreadPoolItemAddedEventHandler
  Protected Shared Sub OnThreadCreated(ByVal Name As String, ByVal Priority As ThreadPriority, ByVal IsBackgroundThread As Boolean)
    If Not IsNothing(ThreadCreatedEvent) Then
      RaiseEvent ThreadCreated(Name, Priority, IsBackgroundThread)
    End If
  End Sub
  Protected Shared Sub OnThreadStarted(ByVal Name As String, ByVal Priority As ThreadPriority, ByVal IsBackgroundThread As Boolean)
    If Not IsNothing(ThreadStartedEvent) Then
      RaiseEvent ThreadStarted(Name, Priority, IsBackgroundThread)
    End If
  End Sub
  Protected Shared Sub OnThreadPoolItemAdded(ByVal Name As String)
    If Not IsNothing(ThreadPoolItemAddedEvent) Then
      RaiseEvent ThreadPoolItemAdded(Name)
    End If
  End Sub
  ''' <summary>
  ''' Builds the name from the delegate's method, e.g. a delegate to Run on class Worker in
  ''' namespace App gives "App.Worker::Run()". Two delegates to the same method therefore get the
  ''' same name.
  ''' </summary>
  Private Shared Function GetThreadName(ByVal method As [Delegate]) As String
    If IsNothing(method) Then Throw New ArgumentNullException("method")
    Return method.Method.DeclaringType.FullName & "::" & method.Method.Name & "()"
  End Function
  Public Shared Function GetBackgroundThread(ByVal method As ThreadStart) As Thread
    If IsNothing(method) Then Throw New ArgumentNullException("method")
    Return GetBackgroundThread(GetThreadName(method), method)
  End Function
  Public Shared Function GetBackgroundThread(ByVal method As ThreadStart, ByVal priority As ThreadPriority) As Thread
    If IsNothing(method) Then Throw New ArgumentNullException("method")
    Return GetBackgroundThread(GetThreadName(method), method, priority)
  End Function
  Public Shared Function GetBackgroundThread(ByVal name As String, ByVal method As ThreadStart) As Thread
    Return GetBackgroundThread(name, method, ThreadPriority.Normal)
  End Function
  Public Shared Function GetBackgroundThread(ByVal name As String, ByVal method As ThreadStart, _
                                             ByVal priority As ThreadPriority) As Thread
    If IsNothing(method) Then Throw New ArgumentNullException("method")
    ' The thread is returned unstarted, so the caller must pass it to StartThread or call Start
    ' itself. ThreadCreated fires now; ThreadStarted fires only through StartThread.
    Dim thrd As New Thread(method)
    thrd.Priority = priority : thrd.IsBackground = True : thrd.Name = name
    OnThreadCreated(name, priority, True)
    Return thrd
  End Function
  Public Shared Function GetNonBackgroundThread(ByVal method As ThreadStart) As Thread
    If IsNothing(method) Then Throw New ArgumentNullException("method")
    Return GetNonBackgroundThread(GetThreadName(method), method)
  End Function
  Public Shared Function GetNonBackgroundThread(ByVal method As ThreadStart, ByVal priority As ThreadPriority) As Thread
    If IsNothing(method) Then Throw New ArgumentNullException("method")
    Return GetNonBackgroundThread(GetThreadName(method), method, priority)
  End Function
  Public Shared Function GetNonBackgroundThread(ByVal name As String, ByVal method As ThreadStart) As Thread
    Return GetNonBackgroundThread(name, method, ThreadPriority.Normal)
  End Function
  Public Shared Function GetNonBackgroundThread(ByVal name As String, ByVal method As ThreadStart, _
                                                ByVal priority As ThreadPriority) As Thread
    If IsNothing(method) Then Throw New ArgumentNullException("method")
    Dim thrd As New Thread(method)
    thrd.Priority = priority : thrd.IsBackground = False : thrd.Name = name
    OnThreadCreated(name, priority, False)
    Return thrd
  End Function
  Public Shared Sub StartThread(ByVal thrd As Thread)
    If Not IsNothing(thrd) Then
      ' Start comes before ThreadStarted is raised, so the new thread may already be running, or
      ' finished, when handlers see the event. Passing Nothing does nothing and raises no event.
      thrd.Start()
      OnThreadStarted(thrd.Name, thrd.Priority, thrd.IsBackground)
    End If
  End Sub
  Public Shared Function IsThreadRunning(ByVal thrd As Thread) As Boolean
    If IsNothing(thrd) Then Return False
    ' A thread counts as running when none of the Unstarted (8), Stopped (16) or Aborted (256)
    ' bits is set. For example, a background thread blocked in Sleep has state Background Or
    ' WaitSleepJoin (4 Or 32 = 36), and 36 And 280 = 0, so it gives True. A finished thread has
    ' Stopped set and gives False.
    Return ((thrd.ThreadState And (ThreadState.Unstarted Or ThreadState.Stopped Or ThreadState.Aborted)) = 0)
  End Function
  Public Shared Sub AddToThreadPool(method As WaitCallback)
    ' Queues the callback directly without raising ThreadPoolItemAdded.
    ThreadPool.QueueUserWorkItem(method)
  End Sub
  Public Shared Sub AddToThreadPool(method As WaitCallback, state As Object)
    ' A Nothing callback is ignored silently. Otherwise the event reports the name GetThreadName
    ' derives at the moment the item is queued, not when it runs.
    If Not IsNothing(method) Then
      ThreadPool.QueueUserWorkItem(method, state)
      OnThreadPoolItemAdded(GetThreadName(method))
    End If
  End Sub
End Class
