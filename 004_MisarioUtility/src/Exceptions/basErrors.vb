Namespace Exceptions

    ''' <summary>
    ''' On Error helper: hands the current Err to ExceptionHandler and returns the answer that
    ''' tells the caller's handler to Abort, Retry (Resume) or Ignore (Resume Next).
    ''' </summary>
    Public Module basErrors
        Public iRet As MsgBoxResult

        ''' <summary>
        ''' bReport False skips ExceptionHandler; bSilent True logs without showing the error. The
        ''' result is eDefault.
        ''' </summary>
        Public Function HandleError(ByVal err As ErrObject, Optional ByVal bReport As Boolean = True, Optional ByVal bSilent As Boolean = False, Optional ByVal eDefault As MsgBoxResult = MsgBoxResult.Abort, Optional ByVal sAddlInfo As String = "") As MsgBoxResult
            If bReport AndAlso err IsNot Nothing AndAlso err.Number <> 0 Then
                ExceptionHandler.HandleException(err.GetException, sAddlInfo, Not bSilent)
            End If
            Return eDefault
        End Function
    End Module

End Namespace
