' Starts the application and reports errors. Main builds frmMain, registers it with
' SingleInstance, shows it and runs the message loop; an exception escaping startup goes to
' HandleError. The Exception overload writes the error text, plus any extra information, to the
' Windows event log under a source named from the assembly name and version, then passes the
' exception to ExceptionHandler. The ErrObject overloads forward to basErrors.HandleError, passing
' Abort.
Imports Misario.Updates
Imports Misario.Utility.Exceptions
Imports Microsoft.VisualBasic.ApplicationServices

Module modMain

    Private _UseEventLogging As Boolean = True

    Public Function HandleError(ByVal err As ErrObject) As MsgBoxResult
        Return basErrors.HandleError(err, True, False, MsgBoxResult.Abort, "")
    End Function

    Public Function HandleError(ByVal err As ErrObject, ByVal bSilent As Boolean) As MsgBoxResult
        Return basErrors.HandleError(err, True, bSilent, MsgBoxResult.Abort, "")
    End Function

    Public Sub HandleError(ByVal ex As Exception, Optional ByVal sAddlInfo As String = "")
        ' Lets a failing event-log write fall through, so ExceptionHandler is still reached.
        On Error Resume Next

        Dim e As String = ex.ToString

        ' Static, so the source name is built on the first call and reused.
        Static sCustomMsg As String = ""
        If Len(sCustomMsg) = 0 Then
            sCustomMsg = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & " v" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
        End If
        If Len(sAddlInfo) > 0 Then
            e &= ControlChars.NewLine & sAddlInfo
        End If
        If _UseEventLogging Then
            ' Errors are logged with event ID 9, informational messages with ID 1.
            System.Diagnostics.EventLog.WriteEntry(sCustomMsg, e, _
                System.Diagnostics.EventLogEntryType.Error, 9)
        End If

        ExceptionHandler.HandleException(ex)
    End Sub

    Public Sub HandleInfo(ByVal sInfo As String)
        On Error Resume Next

        Static sCustomMsg As String = ""
        If Len(sCustomMsg) = 0 Then
            sCustomMsg = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & " v" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
        End If

        If _UseEventLogging Then
            System.Diagnostics.EventLog.WriteEntry(sCustomMsg, sInfo, _
                System.Diagnostics.EventLogEntryType.Information, 1)
        End If
    End Sub

    Sub Main(ByVal args() As String)
        Try
            Dim frm As New frmMain
            SingleInstance.SetMainForm(frm)
            frm.Show()
            Call Application.Run(frm)
        Catch ex As Exception
            HandleError(ex, "")
        End Try
    End Sub

End Module
