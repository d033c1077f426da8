' Sends web service calls right away when possible and otherwise keeps them as XML files in the
' queue folder for Flush to retry. Flush runs under a named lock and replays each queued call
' through WebSvcCall. It renames files that cannot be loaded to ".dead" and deletes dead files
' that are old enough.
Imports System.IO
Imports Misario.Utility.IO
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions

Public Class WebSvcQueue

    Public Shared Function AddCall(methodName As String, Optional ByVal params() As Object = Nothing) As Boolean
        Dim bResult As Boolean
        Try
            Dim oCall As New WebSvcCall(methodName, params)
            ' A call that fails now is saved for Flush to retry. AddCall then returns False even
            ' when the save works, so True means the call was sent.
            If Not oCall.Execute() Then
                oCall.Save()
            Else
                bResult = True
            End If
        Catch ex As Exception
            Call ExceptionHandler.HandleException(ex)
        End Try
        Return bResult
    End Function
    Public Shared Sub Flush()
        Dim sLockPath As String = Globals.IniSettings.WebServiceCallQueuePath
        Try
            ' The lock name is the last segment of the queue path, so a Flush that cannot take the
            ' lock does nothing.
            If Locks.SetLock(Path.GetFileNameWithoutExtension(sLockPath), 0) Then
                Dim arr() As String = Directory.GetFiles(Globals.IniSettings.WebServiceCallQueuePath, "*.xml")
                For Each sCallFile As String In arr
                    Dim oCall As New WebSvcCall
                    If oCall.LoadByFileName(sCallFile) Then
                        ' Execute deletes the file on success or when the call is over five days
                        ' old; a failed call stays for the next Flush.
                        Call oCall.Execute()
                    Else
                        ' Files that cannot be loaded are renamed to ".dead" so later "*.xml"
                        ' scans skip them. The rename happens only when security checks are
                        ' skipped or access can be ensured.
                        If Globals.IniSettings.SkipFileSecurityChecks OrElse IOHelpers.EnsureFileAccess(sCallFile, SupportMode) Then
                            If IOHelpers.FileExists(sCallFile, SupportMode) Then
                                File.Move(sCallFile, sCallFile + ".dead")
                            End If
                        End If
                    End If
                Next
                arr = Directory.GetFiles(Globals.IniSettings.WebServiceCallQueuePath, "*.dead")
                For Each sCallFile As String In arr
                    ' Only a difference greater than 7 counts: a dead file 8 days from now is
                    ' deleted, while one at 7 days is kept.
                    If Math.Abs(DateDiff(DateInterval.Day, File.GetLastWriteTime(sCallFile), DataHelpers.DateNow)) > 7 Then
                        If Globals.IniSettings.SkipFileSecurityChecks OrElse IOHelpers.EnsureFileAccess(sCallFile, SupportMode) Then
                            If IOHelpers.FileExists(sCallFile, SupportMode) Then
                                File.Delete(sCallFile)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Call ExceptionHandler.HandleException(ex)
        Finally
            Call Locks.ReleaseLock(Path.GetFileNameWithoutExtension(sLockPath))
        End Try
    End Sub

End Class
