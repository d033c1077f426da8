' Gives Remote Desktop session facts about the current process. ClientName queries the session's
' client name, IsWTS is true when that name is not empty, and IsConsoleSession combines this with
' SessionID. Nothing is cached, so every property read makes the native calls again.
Imports Misario.Utility.Win32
Imports System.Diagnostics
Imports System.ComponentModel

Namespace Net
    Public Class WTS
        Public Shared ReadOnly Property IsConsoleSession() As Boolean
            Get
                ' A process with no client name counts as a console session, whatever its session
                ' id.
                If IsWTS = False Then
                    Return True
                Else
                    Return SessionID = 0
                End If
            End Get
        End Property

        Public Shared ReadOnly Property SessionID() As UInteger
            Get
                ' ProcessIdToSessionId takes the process id as an unsigned value, hence the
                ' conversion.
                Dim iProcessID As UInteger = CType(Process.GetCurrentProcess.Id, UInteger)
                Dim iSessionID As UInteger = 0
                Unmanaged.ProcessIdToSessionId(iProcessID, iSessionID)
                Return iSessionID
            End Get
        End Property

        Public Shared ReadOnly Property IsWTS() As Boolean
            Get
                Return Len(ClientName) > 0
            End Get
        End Property

        Public Shared ReadOnly Property ClientName() As String
            Get
                Dim sClientName As String = ""
                Try
                    Dim hServer As New IntPtr(Constants.WTS_CURRENT_SERVER_HANDLE)
                    Dim phBuffer As IntPtr
                    Dim pBytesReturned As UInteger

                    Unmanaged.WTSQuerySessionInformation(hServer, Constants.WTS_CURRENT_SESSION, WTS_INFO_CLASS.WTSClientName, phBuffer, pBytesReturned)
                    ' Prepares a 256-character string for lstrcpy to copy the native text into,
                    ' before the buffer is freed.
                    sClientName = LSet(vbNullChar, 256)
                    Unmanaged.lstrcpy(sClientName, phBuffer)
                    Unmanaged.WTSFreeMemory(phBuffer)
                    sClientName = Trim(sClientName)
                    ' The string is cut at the first null, which drops the copied terminator and
                    ' everything after it. For example, a copied "PC7" followed by a null and
                    ' leftover padding ends up as "PC7".
                    Dim i As Integer = InStr(sClientName, vbNullChar, CompareMethod.Binary)
                    If i > 0 Then
                        sClientName = Left(sClientName, i - 1)
                    End If
                Catch ex As Exception
                End Try
                ' Any exception during the query leaves the empty string, which makes IsWTS False
                ' and IsConsoleSession True.
                Return sClientName
            End Get
        End Property

    End Class
End Namespace
