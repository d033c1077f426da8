' A user control lists lock files in a list view and keeps that list in step with the locks
' folder. Loading runs on a background worker, which builds a new Locks collection, stores it in
' the shared field and asks the list to redraw. The redraw moves itself onto the UI thread. After
' the first redraw, a file watcher on the locks folder restarts a one-shot timer on every change,
' so a burst of file events causes only one reload. A context menu deletes the single selected
' lock or forces a reload.
Imports System.Timers
Imports System.IO
Imports Misario.Utility.Exceptions.ExceptionHandler
Imports Misario.Windows.Forms

Public Class ctlLocks

#Region "Properties"
    Private WithEvents _Watcher As FileSystemWatcher
    ''' <summary>
    ''' The interval is 750 milliseconds, and SetupControl turns off AutoReset.
    ''' </summary>
    Private WithEvents _WatchTimer As New Timer(750)
    Private WithEvents _LoadWorker As New System.ComponentModel.BackgroundWorker
    Private Delegate Sub RefreshLocksDelegate()
    Private _Locks As Locks
#End Region

#Region "Control Functions"
    Public Sub New()
        InitializeComponent()
        SetupControl()
    End Sub

    Private Sub SetupControl()
        ' With AutoReset off, Elapsed fires once per start instead of repeating.
        _WatchTimer.AutoReset = False
    End Sub

    Private Sub StartWatchTimer()
        ' Stopping and then starting resets the countdown. For example, events at 0, 300 and 600
        ' ms give a single reload at about 1350 ms.
        _WatchTimer.Stop()
        _WatchTimer.Start()
    End Sub

    Public Sub LoadControlAsync()
        Try
            ' RunWorkerAsync throws if the worker is still busy, and HandleException then reports
            ' it. So a request that arrives during a load is not queued.
            _LoadWorker.RunWorkerAsync()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub RefreshLocks()
        Try

            ' DoWork calls this method from the worker thread. BeginInvoke queues the same method
            ' on the UI thread and returns without waiting.
            If lvLocks.InvokeRequired Then
                Dim d As New RefreshLocksDelegate(AddressOf RefreshLocks)
                lvLocks.BeginInvoke(d)
            Else

                ' Without a handle nothing is drawn. OnHandleCreated redraws later if locks were
                ' already loaded.
                If Not IsHandleCreated Then Return

                ' BeginUpdate and EndUpdate stop repainting while the list is rebuilt.
                lvLocks.BeginUpdate()

                lvLocks.Items.Clear()

                '-- Add Locks to List
                For Each l As Lock In _Locks
                    AddLockToList(l)
                Next l

                FormsHelpers.AutosizeListViewColumns(lvLocks)

                lvLocks.EndUpdate()

                ' The watcher is created once, on the UI thread, after the first draw. Its events
                ' are what drive later reloads.
                If _Watcher Is Nothing Then
                    _Watcher = New FileSystemWatcher(Globals.IniSettings.LocksPath, "*.lock")
                    _Watcher.IncludeSubdirectories = False
                    _Watcher.NotifyFilter = NotifyFilters.CreationTime Or NotifyFilters.FileName Or NotifyFilters.LastWrite Or NotifyFilters.Size
                    _Watcher.EnableRaisingEvents = True
                End If

            End If


        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Function AddLockToList(ByVal lockItem As Lock, Optional ByVal index As Integer = -1) As ListViewItem
        Try

            ' Each row shows the ID, the date and time, the computer name and the expiry flag. Tag
            ' keeps the Lock so the Delete item can reach it.
            Dim lvi As New ListViewItem(lockItem.ID)
            lvi.SubItems.Add(lockItem.Date.ToShortDateString & " " & lockItem.Date.ToShortTimeString)
            lvi.SubItems.Add(lockItem.ComputerName)
            lvi.SubItems.Add(CStr(IIf(lockItem.IsExpired, "Yes", "No")))
            lvi.Tag = lockItem

            ' The default index of -1 appends the row, which is what RefreshLocks uses.
            If index > -1 Then
                lvLocks.Items.Insert(index, lvi)
            Else
                lvLocks.Items.Add(lvi)
            End If

            Return lvi

        Catch ex As Exception
            HandleException(ex)
        End Try
        ' Reached only after an exception has been reported.
        Return Nothing
    End Function
#End Region

#Region "Context Menu"
    Private Sub miDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDelete.Click
        Try
            If lvLocks.SelectedItems.Count = 1 Then
                Dim l As Lock = CType(lvLocks.SelectedItems(0).Tag, Lock)
                ' The list is not changed here; it changes only on a later reload.
                l.Delete()
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
#End Region

#Region "Event Handlers"
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        ' This covers a load that finished before the handle existed.
        If _Locks IsNot Nothing Then RefreshLocks()
    End Sub

    Private Sub _Watcher_Changed(sender As Object, e As System.IO.FileSystemEventArgs) Handles _Watcher.Changed
        StartWatchTimer()
    End Sub

    Private Sub _Watcher_Created(sender As Object, e As System.IO.FileSystemEventArgs) Handles _Watcher.Created
        StartWatchTimer()
    End Sub

    Private Sub _Watcher_Deleted(sender As Object, e As System.IO.FileSystemEventArgs) Handles _Watcher.Deleted
        StartWatchTimer()
    End Sub

    Private Sub _Watcher_Renamed(sender As Object, e As System.IO.RenamedEventArgs) Handles _Watcher.Renamed
        StartWatchTimer()
    End Sub

    Private Sub _WatchTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _WatchTimer.Elapsed
        ' All four watcher events end up here through the timer.
        LoadControlAsync()
    End Sub

    Private Sub ctxLocks_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxLocks.Opening
        ' This matches the single-selection check in miDelete_Click.
        miDelete.Enabled = lvLocks.SelectedItems.Count = 1
    End Sub

    Private Sub miRefresh_Click(sender As Object, e As System.EventArgs) Handles miRefresh.Click
        LoadControlAsync()
    End Sub

    Private Sub _LoadWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _LoadWorker.DoWork
        Try
            ' Loading into a local means _Locks never points at a half-filled collection. If Load
            ' throws, the previous collection stays.
            Dim loadedLocks As New Locks
            loadedLocks.Load()
            _Locks = loadedLocks

            ' This call runs on the worker thread, so RefreshLocks takes its invoke path.
            RefreshLocks()

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


#End Region

End Class
