Namespace ScheduledTasks
''' <summary>
''' Being marked serializable means every field, including the Task reference and each stored
''' exception, must itself be serializable when an instance is serialized.
''' </summary>
<Serializable()> _
Public Class ScheduledTaskResults
  ''' <summary>
  ''' Stays False until a caller sets it, regardless of whether any exceptions are recorded.
  ''' </summary>
  Private _Succeeded As Boolean
  ''' <summary>
  ''' Created with the instance, so Exceptions never returns Nothing and HasException can count
  ''' without a null check.
  ''' </summary>
  Private _Exceptions As New System.Collections.Generic.List(Of System.Exception)
  Private _Message As String = ""
  Private _Task As ScheduledTask

  Public Property Succeeded() As Boolean
    Get
      Return _Succeeded
    End Get
    Set(ByVal value As Boolean)
      _Succeeded = value
    End Set
  End Property
  ''' <summary>
  ''' True once any exception has been added, even when the task's status is Completed.
  ''' </summary>
  Public ReadOnly Property HasException As Boolean
    Get
      Return _Exceptions.Count > 0
    End Get
  End Property
  ''' <summary>
  ''' Returns the live list, so callers record failures by adding to it directly.
  ''' </summary>
  Public ReadOnly Property Exceptions() As Generic.List(Of System.Exception)
    Get
      Return _Exceptions
    End Get
  End Property
  Public Property Message() As String
    Get
      Return _Message
    End Get
    Set(ByVal value As String)
      _Message = value
    End Set
  End Property
  Public ReadOnly Property Task As ScheduledTask
    Get
      Return _Task
    End Get
  End Property

  ''' <summary>
  ''' The task is fixed here, since Task has no setter.
  ''' </summary>
  Sub New(ByVal task As ScheduledTask)
    _Task = task
  End Sub
End Class
End Namespace
