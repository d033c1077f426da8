Namespace IdleTasks

    ''' <summary>
    ''' The exceptions collected while an idle task ran.
    ''' </summary>
    Public Class IdleTaskResults
        Private _Task As IdleTask
        Private _Exceptions As New List(Of Exception)

        Public ReadOnly Property Task() As IdleTask
            Get
                Return _Task
            End Get
        End Property

        Public ReadOnly Property Exceptions() As List(Of Exception)
            Get
                Return _Exceptions
            End Get
        End Property

        Public Sub New(ByVal task As IdleTask)
            _Task = task
        End Sub
    End Class

End Namespace
