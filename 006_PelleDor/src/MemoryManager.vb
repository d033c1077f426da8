''' <summary>
''' Frees memory on demand: FlushMemory runs a full garbage collection and waits for finalizers.
''' Then, when paging is forced on an NT-family system, it calls SetProcessWorkingSetSize with -1
''' for both sizes so Windows trims the process working set; otherwise it collects once more.
''' </summary>
Public Class MemoryManager
    ' # Shrink the working set for an application.

#If Not Win64 Then
    ''' <summary>
    ''' The two sizes are pointer-sized in Win32, so the Win64 constant picks Int64 parameters.
    ''' </summary>
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal process As IntPtr, _
        ByVal minimumWorkingSetSize As Integer, _
        ByVal maximumWorkingSetSize As Integer) As Integer
#Else
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal process As IntPtr, _
    ByVal minimumWorkingSetSize As Int64, _
    ByVal maximumWorkingSetSize As Int64) As Int64
#End If

    Public Shared Sub FlushMemory(Optional ByVal ForcePaging As Boolean = False)
        Try
            GC.Collect()
            GC.WaitForPendingFinalizers()
            If Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso ForcePaging Then
                Try
                    'Like task manager CalmMemory option, using minamum values as -1,-1
                    SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, -1, -1)
                Catch ex As Exception
                    'ignore exceptions
                End Try
            Else
                GC.Collect()
            End If
        Catch ex As Exception
            'ignore all exceptions
        End Try
    End Sub
End Class
