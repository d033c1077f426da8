' Declares the handler delegate and the event argument that carries an ExceptionInfo to listeners.
' The argument stores the value once, in its constructor, and exposes it read-only.
Namespace Exceptions

    Public Delegate Sub ExceptionHandlingEventHandler(ByVal e As ExceptionHandlingEventArgs)

End Namespace

Namespace Exceptions

    ''' <summary>
    ''' Carries the handled exception to ExceptionHandler.ExceptionHandled listeners.
    ''' </summary>
    Public Class ExceptionHandlingEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Only the constructor sets this field, and Nothing is kept as given.
        ''' </summary>
        Private _Info As ExceptionInfo

        Public ReadOnly Property Info() As ExceptionInfo
            Get
                Return _Info
            End Get
        End Property

        Public Sub New(ByVal info As ExceptionInfo)
            _Info = info
        End Sub
    End Class

End Namespace
