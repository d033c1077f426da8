Namespace Exceptions

    ''' <summary>
    ''' Unlike the usual event pattern, handlers get no sender argument.
    ''' </summary>
    Public Delegate Sub ExceptionHandlingEventHandler(ByVal e As ExceptionHandlingEventArgs)

End Namespace
