' A WinForms user control that lists this program's BITS download jobs and lets the user act on
' them. LoadControl runs once when called and then every five seconds from a timer. It moves
' itself onto the UI thread and reconciles the job list: matching rows are rebuilt in place, new
' jobs are appended, and rows without a current job are removed. Selecting exactly one job fills a
' second list with its files and shows its first error text. Context-menu items are enabled by job
' state and call the job or the manager. Manager must be set before loading, since the load,
' lookup and button paths dereference it.
Imports System.ComponentModel
Imports Misario.BITS
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Data
Imports Misario.Windows.Forms
Imports System.Timers

Public Class ctlBITSManager
    ''' <summary>
    ''' Lets LoadControl re-post itself to the UI thread through BeginInvoke when it is called from
    ''' the timer thread.
    ''' </summary>
    Private Delegate Sub LoadControlDelegate()

    ''' <summary>
    ''' A System.Timers.Timer is created disabled and raises Elapsed on a thread-pool thread. It is
    ''' first started in LoadControl's Finally, so periodic refresh begins only after the first
    ''' explicit LoadControl call.
    ''' </summary>
    Private WithEvents _TimerRefresh As New System.Timers.Timer(5000)

    Private _Manager As UpdateManager
    Public Property Manager() As UpdateManager
        Get
            Return _Manager
        End Get
        Set(ByVal value As UpdateManager)
            _Manager = value
        End Set
    End Property
    Private Sub SetupControl()

    End Sub
    ''' <summary>
    ''' Re-entry guard: a call arriving while a load is running returns at once. On the BeginInvoke
    ''' path the flag is never set, so the posted call passes the guard normally.
    ''' </summary>
    Private _IsLoading As Boolean = False
    Public Sub LoadControl()
        If Not _IsLoading AndAlso Not Me.IsDisposed Then
            Try
                ' Without a handle, InvokeRequired reports False on any thread and BeginInvoke has
                ' nothing to post to. Creating the handle first makes the thread check meaningful.
                If Not IsHandleCreated Then CreateHandle()
                If lvJobs.InvokeRequired() Then
                    Dim d As New LoadControlDelegate(AddressOf LoadControl)
                    ' BeginInvoke is asynchronous: the timer thread returns immediately, and the
                    ' real refresh runs later on the UI thread.
                    lvJobs.BeginInvoke(d)
                    Exit Sub
                Else
                    _IsLoading = True

                    ' The timer is stopped while loading so that no further Elapsed call arrives
                    ' mid-refresh; it restarts when the list update ends, also after an exception.
                    _TimerRefresh.Stop()

                    lvJobs.BeginUpdate()
                    Try
                        Dim joblist = _Manager.DownloadManager.GetListofJobs(JobType.Download)
                        Dim colJobsFound As New List(Of Guid)
                        Dim colJobsToBeRemoved As New List(Of ListViewItem)

                        ' Each refresh empties the file list and collapses its panel. Only
                        ' lvJobs_SelectedIndexChanged expands the panel again.
                        lvFiles.Items.Clear()

                        splitconMain.Panel2Collapsed = True

                        'first, let's try to update the status of all of the jobs
                        'if the job does not exist in the listview, then we will add it.
                        'any item not found in the job list will be removed from the listview

                        For Each job As IJob In joblist
                            ' Only download jobs accepted by IsDusBitsJob are shown. Other jobs
                            ' are not added to colJobsFound, so any existing row for them is
                            ' removed below.
                            If _Manager.IsDusBitsJob(job) Then
                                Dim lvItem = RefreshJobInList(job)
                                If lvItem Is Nothing Then
                                    'did not exist, add to the list
                                    AddJobToList(job)
                                End If
                                colJobsFound.Add(job.ID)
                            End If
                        Next

                        ' Rows to remove are gathered first and removed in a second loop, because
                        ' removing from Items while enumerating it would break the enumeration.
                        For Each lvItem As ListViewItem In lvJobs.Items
                            Dim jobTag As Guid = lvItem.Tag
                            If Not colJobsFound.Contains(jobTag) Then
                                'this must have been completed; let's flag it for removal
                                colJobsToBeRemoved.Add(lvItem)
                            End If
                        Next

                        For Each lvItem As ListViewItem In colJobsToBeRemoved
                            lvJobs.Items.Remove(lvItem)
                        Next
                        FormsHelpers.AutosizeListViewColumns(lvJobs)

                    Finally
                        lvJobs.EndUpdate()
                        ' Restarting here, in Finally, keeps periodic refresh alive even when
                        ' reading the jobs throws.
                        _TimerRefresh.Start()
                    End Try
                End If

            Catch ex As Exception
                ExceptionHandler.HandleException(ex)
            End Try
            ' Set after the outer Try so the guard is cleared even when an exception went to the
            ' handler.
            _IsLoading = False
        End If
    End Sub
    ''' <summary>
    ''' Scans lvJobs for the row whose Guid tag equals the job ID and replaces it with a freshly
    ''' built row at the same index, restoring its selection. Returns the new row, or Nothing when
    ''' no row matches. LoadControl reads Nothing as a cue to add the job.
    ''' </summary>
    Private Function RefreshJobInList(ByVal job As IJob) As ListViewItem
        Try
            For Each lvItem As ListViewItem In lvJobs.Items
                If TypeOf lvItem.Tag Is Guid Then
                    Dim gID As Guid = lvItem.Tag
                    If job.ID.Equals(gID) Then
                        Dim selected = lvItem.Selected
                        'when it already exists, remove it, and then re-add it
                        Dim idx = lvItem.Index
                        ' Changing Items inside the For Each is tolerated only because the
                        ' function returns immediately afterwards.
                        lvJobs.Items.Remove(lvItem)
                        lvItem = AddJobToList(job, idx)
                        If selected Then lvItem.Selected = True
                        Return lvItem
                    End If
                End If
            Next
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds one row: creation time, name, state, progress, completion time, and description, with
    ''' the job Guid as Tag for later lookups. An index of -1 or one outside 0..Count appends; an
    ''' index equal to Count also lands at the end.
    ''' </summary>
    Private Function AddJobToList(ByVal job As IJob, Optional ByVal index As Integer = -1) As ListViewItem
        Try
            'time to add...
            Dim dtJob = job.CreationTime
            Dim dtCompleted = job.TransferCompletionTime
            Dim lvItem As New ListViewItem(dtJob.ToShortDateString() & " " & dtJob.ToShortTimeString())

            ' Picks the state icon. A state not listed here keeps the item's default ImageIndex of
            ' -1, which shows no image.
            Select Case job.State
                Case JobState.BG_JOB_STATE_QUEUED, JobState.BG_JOB_STATE_CONNECTING, JobState.BG_JOB_STATE_TRANSFERRED, JobState.BG_JOB_STATE_ACKNOWLEDGED
                    lvItem.ImageIndex = 0
                Case JobState.BG_JOB_STATE_TRANSFERRING
                    lvItem.ImageIndex = 3
                Case JobState.BG_JOB_STATE_ERROR, JobState.BG_JOB_STATE_CANCELLED
                    lvItem.ImageIndex = 2
                Case JobState.BG_JOB_STATE_SUSPENDED, JobState.BG_JOB_STATE_TRANSIENT_ERROR
                    lvItem.ImageIndex = 1
            End Select
            lvItem.SubItems.Add(job.DisplayName)
            lvItem.SubItems.Add(job.StateString)
            lvItem.SubItems.Add(GetJobProgressString(job))
            ' A completion time is shown only when it is non-null and on or after 1900. An unset
            ' value such as Date.MinValue shows "N/A".
            If NullHandler.IsNullDate(dtCompleted) OrElse dtCompleted < New Date(1900, 1, 1) Then
                lvItem.SubItems.Add("N/A")
            Else
                lvItem.SubItems.Add(dtCompleted.ToShortDateString() & " " & dtCompleted.ToShortTimeString())
            End If
            lvItem.SubItems.Add(job.Description)
            lvItem.Tag = job.ID
            If index >= 0 AndAlso index <= lvJobs.Items.Count Then
                lvJobs.Items.Insert(index, lvItem)
            Else
                lvJobs.Items.Add(lvItem)
            End If
            Return lvItem
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Division of ULong values with / yields Double, so the megabyte figures keep fractions.
    ''' Example: 5242880 of 20971520 bytes gives "5.0/20.0 MB [25%]".
    ''' </summary>
    Private Function GetProgressString(ByVal cTotalBytes As ULong, ByVal cBytesTransferred As ULong) As String
        Try
            Dim strPercent As String = ""

            ' Returns an empty string when the total is unknown (0) or the transfer has finished
            ' (transferred equals total).
            If cTotalBytes > 0 AndAlso cTotalBytes <> cBytesTransferred Then
                Dim iPercent As Integer = CInt(cBytesTransferred / cTotalBytes * 100)

                strPercent = String.Format("{0:0.0}/{1:0.0} MB [{2}%]", cBytesTransferred / 1024 / 1024, cTotalBytes / 1024 / 1024, iPercent)

            End If
            Return strPercent

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Null-safe wrapper: a missing job or missing progress yields an empty progress column.
    ''' </summary>
    Private Function GetJobProgressString(ByVal job As IJob) As String
        Dim strPercent As String = ""
        If Not job Is Nothing AndAlso Not job.Progress Is Nothing Then
            strPercent = GetProgressString(job.Progress.BytesTotal, job.Progress.BytesTransferred)
        End If
        Return strPercent
    End Function
    Private Function GetFileProgressString(ByVal f As IBITSFile) As String
        Dim strPercent As String = ""
        If Not f Is Nothing AndAlso Not f.Progress Is Nothing Then
            strPercent = GetProgressString(f.Progress.BytesTotal, f.Progress.BytesTransferred)
        End If
        Return strPercent
    End Function

    Private Sub AddFileToList(ByVal file As IBITSFile)
        Try
            Dim lvItem As New ListViewItem(file.RemoteName)
            lvItem.SubItems.Add(GetFileProgressString(file))
            ' The remote name is kept as Tag because miDownloadFile_Click opens it directly.
            lvItem.Tag = file.RemoteName
            lvFiles.Items.Add(lvItem)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Refills lvFiles for one job, then shows the job's error description, if any, in
    ''' SplitContainer1's lower panel. That panel is collapsed when there is no text.
    ''' </summary>
    Private Sub LoadFilesForJob(ByVal job As IJob)
        Try
            lvFiles.BeginUpdate()
            lvFiles.Items.Clear()

            For Each f As IBITSFile In job.Files()
                AddFileToList(f)
            Next
            FormsHelpers.AutosizeListViewColumns(lvFiles)
            lvFiles.EndUpdate()

            'load additional information, if any
            Dim je As IBITSError = Nothing
            Dim strErr As String = ""
            ' Any failure while reading the error is swallowed, leaving strErr empty so the error
            ' panel is collapsed.
            Try
                If job.ErrorCount > 0 Then
                    je = job.GetError()
                End If
                If Not je Is Nothing Then
                    strErr = je.Description
                End If
            Catch
            End Try

            If Len(strErr) > 0 Then
                txtInfo.Text = strErr
                SplitContainer1.Panel2Collapsed = False
            Else
                txtInfo.Text = ""
                SplitContainer1.Panel2Collapsed = True
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' GetSelectedJob returns Nothing for zero or several selected rows, or for a job that no
    ''' longer exists; the file pane is then cleared and hidden.
    ''' </summary>
    Private Sub lvJobs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvJobs.SelectedIndexChanged
        Dim job = GetSelectedJob()
        If Not job Is Nothing Then
            LoadFilesForJob(job)
            splitconMain.Panel2Collapsed = False
        Else
            lvFiles.Items.Clear()
            splitconMain.Panel2Collapsed = True
        End If
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetupControl()
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As EventArgs)
        LoadControl()
    End Sub

    ''' <summary>
    ''' The job menu opens only when exactly one existing job is selected; otherwise the opening is
    ''' cancelled. Resume needs a suspended job and Complete a transferred one, while Cancel and
    ''' Suspend are enabled in every state except their own.
    ''' </summary>
    Private Sub ctxJobs_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles ctxJobs.Opening
        Try
            Dim job = GetSelectedJob()
            If Not job Is Nothing Then
                miCancel.Enabled = job.State <> JobState.BG_JOB_STATE_CANCELLED
                miResume.Enabled = job.State = JobState.BG_JOB_STATE_SUSPENDED
                miComplete.Enabled = job.State = JobState.BG_JOB_STATE_TRANSFERRED
                miSuspend.Enabled = job.State <> JobState.BG_JOB_STATE_SUSPENDED
            Else
                e.Cancel = True
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub miCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCancel.Click
        Try
            Dim job = GetSelectedJob()
            If Not job Is Nothing Then
                job.Cancel()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub miComplete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miComplete.Click
        Try
            Dim job = GetSelectedJob()
            If Not job Is Nothing Then
                ' Completion goes through the manager rather than the job, unlike the other menu
                ' actions.
                _Manager.CompleteUpdateJob(job)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub miResume_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miResume.Click
        Try
            Dim job = GetSelectedJob()
            If Not job Is Nothing Then
                job.ResumeJob()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub miSuspend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSuspend.Click
        Try
            Dim job = GetSelectedJob()
            If Not job Is Nothing Then
                job.Suspend()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves the single selected row's Guid to a live job. A lookup failure, such as a job that
    ''' ended since the last refresh, is swallowed and yields Nothing, so callers do nothing.
    ''' </summary>
    Private Function GetSelectedJob() As IJob
        Dim job As IJob = Nothing
        Try
            If lvJobs.SelectedItems.Count = 1 Then
                Dim gID As Guid = lvJobs.SelectedItems(0).Tag
                Try
                    job = _Manager.DownloadManager.GetJob(gID)
                Catch
                End Try
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Return job
    End Function

    ''' <summary>
    ''' Runs on a pool thread; LoadControl handles the switch to the UI thread.
    ''' </summary>
    Private Sub _TimerRefresh_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _TimerRefresh.Elapsed
        LoadControl()
    End Sub

    Private Sub btnForceStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnForceStart.Click
        Try
            _Manager.StartDownloads(True)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the selected file's remote name with the shell "open" verb. Disposing the Process
    ''' object afterwards only releases its handle; start failures are ignored.
    ''' </summary>
    Private Sub miDownloadFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDownloadFile.Click
        Try
            If lvFiles.SelectedItems.Count = 1 Then
                Dim lvItem = lvFiles.SelectedItems(0)
                If Not lvItem.Tag Is Nothing AndAlso TypeOf (lvItem.Tag) Is String Then
                    Dim strUrl As String = lvItem.Tag
                    If Len(strUrl) > 0 Then
                        Using p As New Process
                            p.StartInfo.FileName = strUrl
                            p.StartInfo.Verb = "open"
                            Try
                                p.Start()
                            Catch
                                'ignore errors here
                            End Try
                        End Using
                    End If
                End If

            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub ctxJobFile_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxJobFile.Opening
        Try
            ' Enabled only when exactly one file row is selected, which miDownloadFile_Click also
            ' requires.
            miDownloadFile.Enabled = lvFiles.SelectedItems.Count = 1
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub
End Class
