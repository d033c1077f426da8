Public Class Locks
    Inherits List(Of Lock)

    ''' <summary>
    ''' Takes the lock for this computer. Returns False only when another computer holds an
    ''' unexpired lock or the save fails. An unreadable lock file counts as no lock and is
    ''' overwritten.
    ''' </summary>
    Public Shared Function SetLock(ByVal sLockID As String, Optional ByVal iLifetimeMinutes As Integer = 0) As Boolean
        Dim oLock As New Lock
        If oLock.LoadByID(sLockID) Then
            ' This computer's own lock is renewed with a fresh Date, and an expired lock from
            ' another computer is taken over.
            If oLock.IsMyLock OrElse oLock.IsExpired Then
                oLock.Delete()
            Else
                Return False
            End If
        End If
        ' A lifetime of zero or below is replaced by the configured default and stored in the
        ' lock.
        If iLifetimeMinutes <= 0 Then iLifetimeMinutes = Globals.IniSettings.LockLifetimeMinutes
        oLock = New Lock(sLockID, iLifetimeMinutes)
        Return oLock.Save()
    End Function

    ''' <summary>
    ''' Returns True when no lock can be read or this computer's lock was deleted; returns False
    ''' when another computer holds it.
    ''' </summary>
    Public Shared Function ReleaseLock(ByVal sLockID As String) As Boolean
        Dim oLock As New Lock
        Dim bResult As Boolean = False
        If oLock.LoadByID(sLockID) Then
            If oLock.IsMyLock Then
                bResult = oLock.Delete()
            End If
        Else
            bResult = True
        End If
        Return bResult
    End Function

    Public Function Load() As Boolean
        Clear()
        Try
            For Each sFile As String In System.IO.Directory.GetFiles(Globals.IniSettings.LocksPath, "*.lock")
                Dim oLock As New Lock
                If oLock.LoadByFileName(sFile) Then
                    Add(oLock)
                End If
            Next
            Return True
        Catch ex As Exception
            Globals.DebugEvent(ex.ToString)
            Return False
        End Try
    End Function

    Public Shared Function GetLocksByComputer() As List(Of Lock)
        Return Locks.GetLocksByComputer(My.Computer.Name)
    End Function

    Public Shared Function GetLocksByComputer(ByVal sComputerName As String) As List(Of Lock)
        Dim lstLocks As New List(Of Lock)
        Dim oLock As Lock
        Try
            For Each sFile As String In System.IO.Directory.GetFiles(Globals.IniSettings.LocksPath, "*.lock")
                oLock = New Lock
                If oLock.LoadByFileName(sFile) AndAlso oLock.IsComputerLock(sComputerName) Then
                    lstLocks.Add(oLock)
                End If
            Next
        Catch ex As Exception
            Globals.DebugEvent(ex.ToString)
        End Try
        Return lstLocks
    End Function

    ''' <summary>
    ''' For example, ID "update" gives "update.lock" in LocksPath. An empty ID, or one that
    ''' GetValidFileName reduces to empty, gives "", and Lock Save and Delete then do nothing.
    ''' </summary>
    Public Shared Function GetLockFileNameByID(ByVal sLockID As String) As String
        Dim s As String = ""
        If Len(sLockID) > 0 Then
            s = Utility.IO.IOHelpers.GetValidFileName(sLockID)
            If Len(s) > 0 Then
                s = System.IO.Path.Combine(Globals.IniSettings.LocksPath, s + ".lock")
            End If
        End If
        Return s
    End Function
End Class
