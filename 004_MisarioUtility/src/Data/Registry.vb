' Stores string settings as named values under a per-application key in the local machine
' registry, a key built from the application's company and product names. Each public call gets
' the key from GetSettingsRegistryKey, which creates it on first use, does one read, write or
' delete, and closes it again. Errors go to HandleError: a Retry answer re-runs the failing
' statement and an Ignore answer continues with the next one.
Imports Misario.Utility.Exceptions.basErrors

Namespace Data

    Public Class Registry

#Region " Attributes "

        ''' <summary>
        ''' Path.Combine joins the parts with the platform separator, giving
        ''' SOFTWARE\&lt;company&gt;\&lt;product&gt; relative to the machine hive.
        ''' </summary>
        Public Shared RegistryRoot As String = System.IO.Path.Combine(System.IO.Path.Combine("SOFTWARE", System.Windows.Forms.Application.CompanyName), System.Windows.Forms.Application.ProductName)

#End Region

#Region " Methods "

        Public Shared Function GetSetting(ByVal Key As String, Optional ByVal DefaultValue As String = "") As String
            On Error GoTo DBErrorHandler

            Dim rkMisario As Microsoft.Win32.RegistryKey = GetSettingsRegistryKey(False)
            ' When the value is absent, GetValue hands back DefaultValue instead of failing, so
            ' with no default the caller gets an empty string.
            Dim sValue As String = rkMisario.GetValue(Key, DefaultValue).ToString()
            rkMisario.Close()
            Return sValue

DBErrorHandler:
            ' Any answer other than Retry or Ignore falls out of the Select and ends the function
            ' without a Return, so the caller receives Nothing.
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
        End Function

        Public Shared Sub SaveSetting(ByVal Key As String, ByVal Value As String)
            On Error GoTo DBErrorHandler

            Dim rkMisario As Microsoft.Win32.RegistryKey = GetSettingsRegistryKey(True)
            rkMisario.SetValue(Key, Value)
            rkMisario.Close()

            Exit Sub
DBErrorHandler:
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
        End Sub

        Public Shared Sub DeleteSetting(ByVal Key As String)
            On Error GoTo DBErrorHandler

            Dim rkMisario As Microsoft.Win32.RegistryKey = GetSettingsRegistryKey(True)
            ' Passing False makes deleting a value that does not exist do nothing instead of
            ' raising an error.
            rkMisario.DeleteValue(Key, False)
            rkMisario.Close()

            Exit Sub
DBErrorHandler:
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
        End Sub

        Private Shared Function GetSettingsRegistryKey(Optional ByVal writable As Boolean = False) As Microsoft.Win32.RegistryKey
            On Error GoTo DBErrorHandler

            Dim rkMisario As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegistryRoot, writable)
            If IsNothing(rkMisario) Then
                ' CreateSubKey returns a writable handle, so it is closed and the key is reopened
                ' to give the caller exactly the access it asked for.
                rkMisario = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegistryRoot)
                If Not IsNothing(rkMisario) Then rkMisario.Close()
                rkMisario = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegistryRoot, writable)
            End If

            Return rkMisario

DBErrorHandler:
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
        End Function

#End Region

    End Class

End Namespace
