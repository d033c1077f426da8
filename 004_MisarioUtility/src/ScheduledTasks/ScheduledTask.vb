' Base for a task that runs through Execute. Execute raises Executing, where handlers may cancel,
' then calls the subclass's OnExecute and raises Executed, or calls Cancel instead. Each step
' moves _Status through SetStatus, which raises StatusChanged only when the status really changes.
' Exceptions from handlers and from OnExecute are not rethrown. They are gathered in
' _Results.Exceptions, so callers inspect Results after Execute returns.
Imports System.Threading
Imports System.ComponentModel

Namespace ScheduledTasks
<Serializable()> _
Public MustInherit Class ScheduledTask
  Implements IScheduledTask


#Region "Member Variables"
  'does the task run in a background thread
  Protected _IsBackgroundTask As Boolean
  ''' <summary>
  ''' Created with Me as part of construction, so Results already holds an object before the
  ''' constructor body runs.
  ''' </summary>
  Protected _Results As New ScheduledTaskResults(Me)
  Protected _Name As String = "ScheduledTask"
  Protected _ScheduleDate As DateTime
  ''' <summary>
  ''' Starts as Waiting. Because SetStatus compares before assigning, the first Execute still raises
  ''' StatusChanged when the task moves to Executing.
  ''' </summary>
  Protected _Status As TaskStatus = TaskStatus.Waiting
#End Region

#Region "Events"
  Public Event Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Implements IScheduledTask.Executing
  Public Event Executed(ByVal sender As Object, ByVal e As System.EventArgs) Implements IScheduledTask.Executed
  Public Event Cancelled(ByVal sender As Object, ByVal e As System.EventArgs) Implements IScheduledTask.Cancelled
  Public Event StatusChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IScheduledTask.StatusChanged
#End Region

#Region "Properties"
  Public Overridable ReadOnly Property Status As TaskStatus Implements IScheduledTask.Status
    Get
      Return _Status
    End Get
  End Property
  Public Overridable ReadOnly Property ScheduleDate As DateTime Implements IScheduledTask.ScheduleDate
    Get
      Return _ScheduleDate
    End Get
  End Property
  Public Overridable ReadOnly Property Name As String Implements IScheduledTask.Name
    Get
      Return _Name
    End Get
  End Property
#End Region

#Region "Methods"
  Public ReadOnly Property Results As ScheduledTaskResults Implements IScheduledTask.Results
    Get
      Return _Results
    End Get
  End Property
  Protected Overridable Sub OnStatusChanged()
    Try
      If Not IsNothing(StatusChangedEvent) Then
        RaiseEvent StatusChanged(Me, System.EventArgs.Empty)
      End If
    Catch ex As Exception
      _Results.Exceptions.Add(ex)
    End Try
  End Sub
  ''' <summary>
  ''' Status is set to Executing before handlers run, so a task that a handler cancels reports
  ''' Executing and then Cancelled. A handler exception is recorded and swallowed, and Execute then
  ''' acts on whatever e.Cancel held at that point.
  ''' </summary>
  Protected Overridable Sub OnExecuting(ByVal e As System.ComponentModel.CancelEventArgs)
    Try
      SetStatus(TaskStatus.Executing)
      If Not IsNothing(ExecutingEvent) Then
        RaiseEvent Executing(Me, e)
      End If
    Catch ex As Exception
      _Results.Exceptions.Add(ex)
    End Try
  End Sub
  Protected Overridable Sub OnCancelled()
    Try
      SetStatus(TaskStatus.Cancelled)
      If Not IsNothing(CancelledEvent) Then
        RaiseEvent Cancelled(Me, New System.EventArgs)
      End If
    Catch ex As Exception
      _Results.Exceptions.Add(ex)
    End Try
  End Sub
  Protected Overridable Sub OnExecuted()
    Try
      SetStatus(TaskStatus.Completed)
      If Not IsNothing(ExecutedEvent) Then
        RaiseEvent Executed(Me, New System.EventArgs)
      End If
    Catch ex As Exception
      _Results.Exceptions.Add(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Sets the status of the task, raising StatusChanged event if appropriate
  ''' </summary>
  ''' <param name="status"></param>
  ''' <remarks></remarks>
  Protected Sub SetStatus(ByVal status As TaskStatus)
    ' Comparing first means a repeated status, e.g. Completed set twice, raises StatusChanged only
    ' once.
    If _Status <> status Then
      _Status = status 'set new status
      OnStatusChanged()
    End If
  End Sub
  ''' <summary>
  ''' Subclasses put the work here. Execute calls it between the Executing and Executed events, and
  ''' only when no handler cancelled.
  ''' </summary>
  Protected MustOverride Sub OnExecute()
  ''' <summary>
  ''' Starts and executes the task, Raising Executing, Executed, or Cancelled events
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Execute() Implements IScheduledTask.Execute
    Try
      Dim e As New CancelEventArgs
      OnExecuting(e)
      If e.Cancel = False Then
        ' Executed is raised only when OnExecute returns normally. If OnExecute throws, the catch
        ' below records the exception and marks the task Completed without raising Executed.
        OnExecute()
        OnExecuted()
      Else
        ' A cancelled task never runs OnExecute and ends in Cancelled, not Completed.
        Cancel()
      End If
    Catch ex As Exception
      _Results.Exceptions.Add(ex)
      SetStatus(TaskStatus.Completed)
    End Try
  End Sub
  ''' <summary>
  ''' Request cancellation of this task
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Cancel() Implements IScheduledTask.Cancel
    OnCancelled()
  End Sub
  ''' <summary>
  ''' Create a new task
  ''' </summary>
  ''' <param name="sName">Name of the Task</param>
  ''' <param name="dtSchedule">Date/Time to Execute Task</param>
  ''' <remarks></remarks>
  Sub New(ByVal sName As String, ByVal dtSchedule As Date)
    _Name = sName
    _ScheduleDate = dtSchedule
  End Sub
#End Region

End Class
End Namespace
