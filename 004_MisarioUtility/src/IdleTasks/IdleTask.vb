' Base for units of work run through IIdleTask. Execute raises Executing with a cancellable
' argument. It then either runs the subclass's OnExecute and raises Executed, or raises
' ExecuteCancelled if a handler set Cancel. Exceptions from handlers or from OnExecute are caught
' and added to Results rather than thrown, so callers check Results.Exceptions afterwards.
Imports System
Imports System.ComponentModel

Namespace IdleTasks
Public MustInherit Class IdleTask : Implements IIdleTask
    Protected _IsBackgroundTask As Boolean
    ''' <summary>
    ''' Created with Me so the results belong to this task from construction.
    ''' </summary>
    Protected _Results As IdleTaskResults = New IdleTaskResults(Me)
    Protected _Name As String = "IdleTask"

#Region "Properties"

    Public Overridable ReadOnly Property Name() As String Implements IIdleTask.Name
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property Results() As IdleTaskResults Implements IIdleTask.Results
        Get
            Return _Results
        End Get
    End Property

    Public ReadOnly Property IsBackgroundTask() As Boolean Implements IIdleTask.IsBackgroundTask
        Get
            Return _IsBackgroundTask
        End Get
    End Property

#End Region

#Region "Events"

    Public Event Executing As CancelEventHandler Implements IIdleTask.Executing

    Protected Overridable Sub OnExecuting(ByVal e As CancelEventArgs)
        Try
            ' ExecutingEvent is the delegate field Visual Basic generates for the event. The check
            ' skips raising the event when no handler is attached.
            If IsNothing(ExecutingEvent) = False Then
                RaiseEvent Executing(Me, e)
            End If
        Catch ex As Exception
            _Results.Exceptions.Add(ex)
        End Try
    End Sub

    Public Event ExecuteCancelled As EventHandler Implements IIdleTask.ExecuteCancelled

    Protected Overridable Sub OnExecuteCancelled()
        Try
            If IsNothing(ExecuteCancelledEvent) = False Then
                RaiseEvent ExecuteCancelled(Me, New EventArgs())
            End If
        Catch ex As Exception
            _Results.Exceptions.Add(ex)
        End Try
    End Sub

    Public Event Executed As EventHandler Implements IIdleTask.Executed

    Protected Overridable Sub OnExecuted()
        Try
            If IsNothing(ExecutedEvent) = False Then
                RaiseEvent Executed(Me, New EventArgs())
            End If
        Catch ex As Exception
            _Results.Exceptions.Add(ex)
        End Try
    End Sub

#End Region

#Region "Methods"

    Public Sub Execute() Implements IIdleTask.Execute
        Try
            Dim e As New CancelEventArgs()
            OnExecuting(e)
            ' All handlers share one CancelEventArgs, so any one of them setting Cancel stops
            ' OnExecute. An exception inside OnExecute skips OnExecuted and is recorded instead.
            If e.Cancel = False Then
                OnExecute()
                OnExecuted()
            Else
                OnExecuteCancelled()
            End If
        Catch ex As Exception
            _Results.Exceptions.Add(ex)
        End Try
    End Sub

    Protected MustOverride Sub OnExecute()

#End Region

#Region "New"

    Public Sub New(ByVal sName As String)
        _Name = sName
    End Sub

    ''' <summary>
    ''' Chains to the name constructor. The background flag is only stored and exposed through
    ''' IsBackgroundTask.
    ''' </summary>
    Public Sub New(ByVal sName As String, ByVal bIsBackgroundTask As Boolean)
        Me.New(sName)
        Me._IsBackgroundTask = bIsBackgroundTask
    End Sub

#End Region

End Class
End Namespace
