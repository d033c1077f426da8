' Loads, refreshes and saves the main window's state: update history lists, the Updates menu,
' settings, customer info, download progress and the status line. LoadForm runs the load in a
' fixed order: LoadHistory fills the lists and sets _ReadyToInstallCount, then LoadSettings
' fetches settings and sets _IsOnline, which EnableDisableSettingsUI applies to the settings
' controls. SetStatus then reads these shared fields (_Blacklisted, _IsInstalling, _IsDownloading,
' _ReadyToInstallCount, _NewMessageCount and _InstallSettingsCtl.Enabled) to pick one status.
' UpdateDownloadStatus polls BITS download jobs, sets _IsDownloading and adjusts its own timer,
' and SaveForm rechecks connectivity before writing settings back. Several methods move themselves
' onto the UI thread before touching controls, and every method catches exceptions and passes them
' to ExceptionHandler instead of throwing.
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Net.Security
Imports System.Runtime.InteropServices
Imports System.Threading

Imports Misario.Updates

Imports Misario.Utility
Imports Misario.Utility.Data
Imports Misario.Utility.Encryption
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Network
Imports Misario.Utility.Processes
Imports Misario.Utility.Registry
Imports Misario.Utility.Security
Imports Misario.Utility.ScheduledTasks
Imports Misario.Utility.ServiceControls
Imports Misario.Utility.Sound
Imports Misario.Utility.XML

Imports Misario.Windows
Imports Misario.Windows.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Implements ISingleInstanceForm


    ''' <summary>
    ''' Polls the download manager and shows combined progress of update jobs that are transferring.
    ''' For example, files of 600 and 400 bytes with 300 and 100 bytes done give total 1000 and
    ''' transferred 400, so the bar shows 400 of 1000 and the tray text shows 40%. It then calls
    ''' SetStatus, so the status line follows the new _IsDownloading value.
    ''' </summary>
    Private Sub UpdateDownloadStatus()

        Try
            ' Creating the handle first lets InvokeRequired give a real answer, because WinForms
            ' reports False for InvokeRequired when no handle exists yet, even on a worker thread.
            If Not Me.IsHandleCreated Then _
                Me.CreateHandle()

            If Me.InvokeRequired Then
                Dim d As New UpdateDownloadStatusDelegate(AddressOf UpdateDownloadStatus)
                ' BeginInvoke queues the same method on the UI thread and returns at once; the
                ' queued call does the real work, so the caller does not wait for it.
                Me.BeginInvoke(d)
                Exit Sub
            End If

            ' Both fields are reset before the scan, so if no job is transferring, a product name
            ' or downloading flag from an earlier poll does not linger.
            _DownloadingProductName = Nothing
            _IsDownloading = False

            If Not _Manager Is Nothing AndAlso Not _Manager.DownloadManager Is Nothing Then

                Dim jobs As Misario.BITS.IJobCollection = _Manager.DownloadManager.GetListofJobs(Misario.BITS.JobType.Download)

                Dim total, transferred As Double
                Dim jobid As String = ""

                If Not jobs Is Nothing Then
                    ' When several update jobs transfer at once, their bytes are added together,
                    ' but _DownloadingProductName ends up holding the name of the last matching
                    ' job.
                    For Each job As Misario.BITS.IJob In jobs
                        'Only display the progress of active Misario update download tasks
                        If _Manager.IsDusUpdateJob(job) AndAlso job.State = Misario.BITS.JobState.Transferring Then
                            _DownloadingProductName = _Manager.GetDusUpdateJobProductName(job)

                            If Not job.Files() Is Nothing Then
                                For Each myfile As Misario.BITS.IBITSFile In job.Files
                                    If Not myfile Is Nothing Then
                                        ' jobid is overwritten for each file, so it ends up as the
                                        ' ID of the last job that had a non-null file.
                                        jobid = job.ID.ToString
                                        total = total + myfile.Progress.BytesTotal
                                        transferred = transferred + myfile.Progress.BytesTransferred
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If

                ' total > 0 excludes the case with no active jobs, total <> transferred treats a
                ' finished transfer as not downloading, and the Int64 bounds keep the CLng
                ' conversions below from overflowing.
                If total > 0 AndAlso total <> transferred AndAlso _
                   total <= Int64.MaxValue AndAlso transferred <= Int64.MaxValue Then
                    _IsDownloading = True

                    If Not _DownloadProgress Is Nothing Then
                        _DownloadProgress.SetProgress(CLng(total), CLng(transferred), jobid)
                        _DownloadProgress.Visible = True
                        _DownloadTimer.Interval = 2000 'Set faster polling (once every 2 seconds)
                    End If
                    ' CInt rounds to the nearest whole number, with halves going to the even
                    ' number, so 402 of 1000 bytes gives 40 and 405 of 1000 gives 40 as well.
                    _PercentComplete = CInt((transferred / total) * 100)

                    _TrayIcon.Text = _AppName & vbCrLf & "Downloading updates (" & _PercentComplete.ToString & "%)..."
                Else
                    If Not _DownloadProgress Is Nothing Then
                        _DownloadProgress.Visible = False
                        ' DEFAULT_DOWNLOAD_TIMER_SECS is in seconds, and the timer interval is in
                        ' milliseconds, hence the factor of 1000.
                        _DownloadTimer.Interval = DEFAULT_DOWNLOAD_TIMER_SECS * 1000 'Set normal polling (once every 15 seconds)
                    End If
                End If
            End If

            ' SetStatus runs even when no download manager exists, so the status still reflects
            ' the cleared _IsDownloading flag.
            SetStatus()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the control's own load result, or False (the Boolean default) when an exception is
    ''' caught.
    ''' </summary>
    Private Function LoadCustomerInfo() As Boolean

        Try
            Return _CustomerInfoCtl.LoadControl()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when settings were retrieved. A blacklisted install, a null settings
    ''' object or an exception all give False. Connectivity is tested before EnableDisableSettingsUI
    ''' because that method reads _IsOnline.
    ''' </summary>
    Private Function LoadSettings() As Boolean

        Try
            If _Blacklisted = True Then Exit Function

            Globals.DebugEvent("GetSettings")
            _DatabaseSettings = _Manager.GetSettings

            Globals.DebugEvent("TestAuthenticatedWebSvcConnectivity")

            _IsOnline = _Manager.TestAuthenticatedWebSvcConnectivity(False)
            Globals.DebugEvent("EnableDisableSettingsUI")
            EnableDisableSettingsUI()

            If Not _DatabaseSettings Is Nothing Then
                'Load the install settings
                Globals.DebugEvent("_InstallSettingsCtl.LoadControl")
                _InstallSettingsCtl.LoadControl(_DatabaseSettings)

                ' Seeds the pending hash with the stored one, so that a later SaveForm writes the
                ' same hash back unless _NewAdminPasswordHash is changed in between.
                _NewAdminPasswordHash = _DatabaseSettings.AdminPasswordHash

                'Make note if the settings have been updated (so that we can automatically update the scheduled task)
                If Not NullHandler.IsNullDate(_SettingsLastUpdated) Then
                    If _DatabaseSettings.DateUpdated <> _SettingsLastUpdated Then
                        Globals.DebugEvent("ClearInstallerTasks")
                        ClearInstallerTasks()
                    End If
                End If

                Globals.DebugEvent("ScheduleInstallerTask")
                ScheduleInstallerTask()
                Globals.DebugEvent("ScheduleInstallerReminderTask")
                ScheduleInstallerReminderTask()

                ' Recorded after scheduling, so the next LoadSettings can compare against it and
                ' detect a change.
                _SettingsLastUpdated = _DatabaseSettings.DateUpdated
                Return True
            End If

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Cancels in-memory tasks only while their status is Scheduled, but drops the references in
    ''' every case. It then loads each tickler file and deletes it if Load succeeds, so the files
    ''' are removed even when no in-memory task existed.
    ''' </summary>
    Private Sub ClearInstallerTasks()
        Try
            'Stop (or eliminate) an existing scheduled tasks
            If Not _CurrentInstallerReminderTask Is Nothing Then
                If _CurrentInstallerReminderTask.Status = TaskStatus.Scheduled Then _
                    _CurrentInstallerReminderTask.Cancel()
                _CurrentInstallerReminderTask = Nothing
            End If

            If Not _CurrentInstallerTask Is Nothing Then
                If _CurrentInstallerTask.Status = TaskStatus.Scheduled Then _
                    _CurrentInstallerTask.Cancel()
                _CurrentInstallerTask = Nothing
            End If

            'Also delete the scheduled task files (this is important to do
            'in case the scheduled tasks got out of sync with these files)
            Dim scheduledReminderTask As New ScheduledInstallerReminderTaskTickler
            Dim scheduledTask As New ScheduledInstallerTaskTickler
            If scheduledReminderTask.Load Then _
                scheduledReminderTask.Delete()
            If scheduledTask.Load Then _
                scheduledTask.Delete()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Public Sub LoadForm()
        ' A Static local keeps its value across calls on this form. It starts True and is set to
        ' False after the first pass that reaches that line; here it only gates an extra stopwatch
        ' restart and a debug timing entry.
        Static PerformAdministrationOnFormShown As Boolean = True

        Try
            If Not Me.IsHandleCreated Then _
                Me.CreateHandle()

            If Me.InvokeRequired Then
                Dim d As New LoadFormDelegate(AddressOf LoadForm)
                Me.BeginInvoke(d)
                Exit Sub
            End If

            ' Re-entry guard: a LoadForm that arrives while another load is still running on the
            ' UI thread returns without doing anything, and the Finally block clears the flag on
            ' every exit.
            If _IsLoading = True Then Exit Sub

            _IsLoading = True

            'Load the account-specific content (NOTE: The order of these method calls is significant)
            Globals.DebugEvent("LoadHistory")

            ' LoadHistory must run before SetStatus so that _ReadyToInstallCount is current, and
            ' LoadSettings must run before SetStatus so that _IsOnline and the settings control's
            ' Enabled state are current.
            LoadHistory()

            Globals.DebugEvent("3) " & _sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")

            '---PRIORITY---

            'Show Customer Name/Address and Support contact info for the user first
            Globals.DebugEvent("LoadSettings")
            _sw.Start()
            LoadSettings()
            Globals.DebugEvent("4) " & _sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")

            'Get the data for the messages and the updates (most important to the user)
            Globals.DebugEvent("LoadCustomerInfo")
            _sw.Start()

            LoadCustomerInfo()
            Globals.DebugEvent("5) " & _sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")

            If PerformAdministrationOnFormShown Then
                _sw.Start()
                Globals.DebugEvent("6) " & _sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")
            End If

            Globals.DebugEvent("SetStatus")
            'Give status a chance to be visible before starting admin
            _sw.Start()
            SetStatus()
            Globals.DebugEvent("7) " & _sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")

            _sw.Start()

            ' Cleared only after the steps above completed without an exception, because any
            ' exception jumps past this line to the Catch block.
            PerformAdministrationOnFormShown = False

            'Flush application's memory (see Utility.MemoryManager)
            MemoryManager.FlushMemory(False)

        Catch ex As Exception
            Globals.DebugEvent("LoadForm|Exception: " & ex.ToString())
            ExceptionHandler.HandleException(ex)
        Finally
            _IsLoading = False
        End Try

    End Sub

    ''' <summary>
    ''' Fetches the update history, splits it into installed and ready-to-install items, and fills
    ''' both list views grouped by product. It also rebuilds the Updates menu, allows only the
    ''' earliest-released ready item per product to be installed now, and updates the tab text and
    ''' notifications. It returns True on success and False (the default) after an exception.
    ''' </summary>
    Private Function LoadHistory() As Boolean

        Try
            If Not Me.IsHandleCreated Then _
                Me.CreateHandle()

            If Me.InvokeRequired Then
                Dim d As New LoadHistoryDelegate(AddressOf LoadHistory)
                ' Invoke is used here instead of BeginInvoke because the caller needs the Boolean
                ' result, so the worker thread waits for the UI thread to finish.
                Return Me.Invoke(d)
            End If

            'Use StopWatch to track the amount of time it takes to load the history
            Dim sw As New StopWatch

            'Retrieve the update history from the server (or initially from the DB)
            Globals.DebugEvent("GetUpdateHistory")
            _CurrentHistory = _Manager.GetUpdateHistory()
            Globals.DebugEvent("3a) " & sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")
            sw.Start()

            Globals.DebugEvent("GetUpdatesReadyToInstall")
            Dim updatesReadyToInstall As List(Of Misario.Updates.UpdateHistoryItem) = _Manager.GetUpdatesReadyToInstall(_CurrentHistory)
            Globals.DebugEvent("3b) " & sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")
            sw.Start()

            Globals.DebugEvent("GetUpdatesInstalled")
            Dim updatesInstalled As List(Of Misario.Updates.UpdateHistoryItem) = _Manager.GetUpdatesInstalled(_CurrentHistory)
            Globals.DebugEvent("3c) " & sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")
            sw.Start()

            'Sorth the results
            Globals.DebugEvent("SortHistory")
            ' Reverse flips whatever order ByDateInstalledComparer produces, so the installed list
            ' is shown in the opposite order to that comparer.
            updatesInstalled.Sort(New Misario.Updates.UpdateHistoryItem.ByDateInstalledComparer)
            updatesInstalled.Reverse()
            updatesReadyToInstall.Sort(New Misario.Updates.UpdateHistoryItem.ByDateReleasedComparer)
            Globals.DebugEvent("3d) " & sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")
            sw.Start()

            'Populate the UI (for the installed updates first)
            Globals.DebugEvent("PopulateHistoryLists")
            ' Maps a product name to its ListViewGroup so each product gets one group per list
            ' view; it is cleared between the two lists so that the ready list builds its own
            ' groups.
            Dim lvgroups As New Dictionary(Of String, ListViewGroup)
            lvUpdateHistory.BeginUpdate()
            lvUpdateHistory.Groups.Clear()
            lvUpdateHistory.Items.Clear()
            For Each item As Misario.Updates.UpdateHistoryItem In updatesInstalled
                Dim lvi As New ListViewItem(item.Version)

                'Col 0: Version
                'Col 1: Date Ready
                'Col 2: Date Received
                'Col 3: Date Installed [Status]

                'Col 1: Ready
                If NullHandler.IsNullDate(item.DateReleased) Then
                    lvi.SubItems.Add("N/A")
                Else
                    lvi.SubItems.Add(item.DateReleased.ToShortDateString)
                End If

                'Col 2: Received
                If NullHandler.IsNullDate(item.DateReceived) Then
                    lvi.SubItems.Add("N/A")
                Else
                    lvi.SubItems.Add(item.DateReceived.ToShortDateString)
                End If

                'Col 3: Installed and [Status]
                If item.Status = enumUpdateStatus.Installed_and_Incomplete Then
                    lvi.SubItems.Add("Incomplete")
                Else
                    If NullHandler.IsNullDate(item.DateInstalled) Then
                        lvi.SubItems.Add("N/A")
                    Else
                        lvi.SubItems.Add(item.DateInstalled.ToShortDateString & " " & item.DateInstalled.ToShortTimeString)
                    End If
                End If

                Dim strKey As String = item.Product
                ' Len treats Nothing and "" alike as 0, so items with no product name share one
                ' "<Unknown>" group.
                If Len(strKey) = 0 Then strKey = "<Unknown>"
                Dim lvg As ListViewGroup
                If lvgroups.ContainsKey(strKey) Then
                    lvg = lvgroups.Item(strKey)
                Else
                    ' Groups.Add(key, header) uses the product name as both key and header and
                    ' returns the new group, which is cached for later items.
                    lvg = lvUpdateHistory.Groups.Add(strKey, strKey)
                    lvgroups.Add(strKey, lvg)
                End If
                lvi.Group = lvg

                'Associate this UpdateHistoryItem with the current list item
                lvi.Tag = item
                lvUpdateHistory.Items.Add(lvi)

            Next
            lvgroups.Clear()

            Misario.Windows.Forms.FormsHelpers.AutosizeListViewColumns(lvUpdateHistory)
            lvUpdateHistory.EndUpdate()
            Globals.DebugEvent("3e) " & sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")
            sw.Start()

            'Repeat the UI populate step above for the updates that are ready to install now
            Dim readyToInstallNow As New Dictionary(Of String, UpdateHistoryItem)
            lvReadyToInstall.BeginUpdate()
            lvReadyToInstall.Items.Clear()
            lvReadyToInstall.Groups.Clear()
            ' Handlers are detached before the items are cleared. Items with a Tag are per-update
            ' entries. Untagged ToolStripMenuItems are the "Install all updates" entry; the
            ' separator is neither, so it is skipped.
            For Each item As ToolStripItem In mnuUpdates.DropDownItems
                'Clear out the various events that formly raised issues
                If item.Tag IsNot Nothing Then 'Tag indicates item references a UpdateHistoryItem object
                    RemoveHandler item.Click, AddressOf InstallUpdateMenuItem_Click
                ElseIf TypeOf (item) Is ToolStripMenuItem Then 'Other, generic menu items (the only other ones with content are ToolStripMenuItems)
                    RemoveHandler item.Click, AddressOf InstallAllUpdatesMenuItem_Click
                End If
            Next
            mnuUpdates.DropDownItems.Clear()
            For Each item As Misario.Updates.UpdateHistoryItem In updatesReadyToInstall
                Dim lvi As New ListViewItem(item.Version)

                'Col 0: Version
                'Col 1: Date Released
                'Col 2: Date Received

                'Col 1: Released (as sent through an Update Installer msg)
                If NullHandler.IsNullDate(item.DateReleased) Then
                    lvi.SubItems.Add("N/A")
                Else
                    lvi.SubItems.Add(item.DateReleased.ToShortDateString)
                End If

                'Col 2: Received (through Misario's web service)
                If NullHandler.IsNullDate(item.DateReceived) Then
                    lvi.SubItems.Add("N/A")
                Else
                    lvi.SubItems.Add(item.DateReceived.ToShortDateString)
                End If

                Dim strKey As String = item.Product
                If Len(strKey) = 0 Then strKey = "<Unknown>"
                Dim lvg As ListViewGroup
                If lvgroups.ContainsKey(strKey) Then
                    lvg = lvgroups.Item(strKey)
                Else
                    lvg = lvReadyToInstall.Groups.Add(strKey, strKey)
                    lvgroups.Add(strKey, lvg)
                End If
                lvi.Group = lvg

                'Associate this UpdateHistoryItem with the current list item
                lvi.Tag = item
                lvReadyToInstall.Items.Add(lvi)

                'Also populate the update menu
                Dim mi As New ToolStripMenuItem("Install " & item.Product & " Version " & item.Version, Nothing, AddressOf InstallUpdateMenuItem_Click)
                mi.Tag = item
                mnuUpdates.DropDownItems.Add(mi)

                'Figure out which product updates need to be installed now
                If readyToInstallNow.ContainsKey(item.ProductID) Then
                    If readyToInstallNow.Item(item.ProductID).DateReleased > item.DateReleased Then
                        readyToInstallNow.Remove(item.ProductID)
                        readyToInstallNow.Add(item.ProductID, item)
                    End If
                Else
                    readyToInstallNow.Add(item.ProductID, item)
                End If
            Next
            Misario.Windows.Forms.FormsHelpers.AutosizeListViewColumns(lvReadyToInstall)
            lvReadyToInstall.EndUpdate()
            Globals.DebugEvent("3f) " & sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")
            sw.Start()

            'Figure out if the oldest version in the readyToInstall list is enabled for install (to keep them sequential)
            For Each readyInstall As Misario.Updates.UpdateHistoryItem In readyToInstallNow.Values
                ' These are the same objects held in the Tags of the list rows and menu items, so
                ' the flag is visible through them too.
                readyInstall.AllowManualInstallNow = True
            Next

            'Enable or disable the menu item based on whether it's listed as the next one to install
            For Each mi As ToolStripMenuItem In mnuUpdates.DropDownItems 'These are the items listed in the toolbar
                Dim updateItem As Misario.Updates.UpdateHistoryItem = mi.Tag 'The item in the list corresponds to the product expected to be installed next (per the server)
                mi.Enabled = readyToInstallNow.ContainsKey(updateItem.ProductID) AndAlso _
                             readyToInstallNow.Item(updateItem.ProductID).ID = updateItem.ID
            Next

            'Show the "Ready to Install Updates" pane if there are any ready updates, and update the tab
            _ReadyToInstallCount = lvReadyToInstall.Items.Count
            ' The ready pane is collapsed whenever there is nothing to install.
            splitconHistory.Panel1Collapsed = (lvReadyToInstall.Items.Count = 0)
            If _ReadyToInstallCount > 0 Then
                tpUpdates.Text = "Updates" & " (" & _ReadyToInstallCount.ToString() & ")"

                'Only show alerts if we haven't already shown this once
                If Not _ReadyToInstallNotificationShown Then
                    Globals.DebugEvent("AddTaskBarNotification")
                    ' A failure to play the sound is swallowed, so the notification is still
                    ' queued.
                    Try
                        'Update the taskbar notification
                        SoundHelpers.PlaySystemSound(enumSystemSounds.Asterisk, False)
                    Catch 'Handled

                    End Try

                    ' The count picks singular or plural text; both messages open the Updates tab.
                    If _ReadyToInstallCount = 1 Then
                        _TaskBarNotificationQueue.Enqueue(New frmMain.TaskBarNotification("1 new update is ready to install.", enumTabs.Updates))
                    Else
                        _TaskBarNotificationQueue.Enqueue(New frmMain.TaskBarNotification(_ReadyToInstallCount.ToString() & " new updates are ready to install.", enumTabs.Updates))
                    End If
                    _ReadyToInstallNotificationShown = True
                End If
            Else
                tpUpdates.Text = "Updates"
            End If
            ' The menu title mirrors the tab text, including the count.
            mnuUpdates.Text = tpUpdates.Text

            ' Both inserts go to index 0, so the final order is "Install all updates", then the
            ' separator, then the per-update items. These extra entries appear only when at least
            ' two updates are listed.
            If mnuUpdates.DropDownItems.Count > 1 Then
                mnuUpdates.DropDownItems.Insert(0, New ToolStripSeparator)
                mnuUpdates.DropDownItems.Insert(0, New ToolStripMenuItem("Install all updates", Nothing, AddressOf InstallAllUpdatesMenuItem_Click))
            End If

            lvgroups.Clear()

            Globals.DebugEvent("3g) " & sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")

            Return True

        Catch ex As Exception
            ' After logging, control falls out of the function, which returns False.
            Globals.DebugEvent("LoadHistory|Exception: " & ex.ToString())
            ExceptionHandler.HandleException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Chooses one of four icons from two flags: unread messages get a closed icon and read ones an
    ''' open icon, each in a high-priority or normal form.
    ''' </summary>
    Private Sub SetMessageIcon(ByVal lvi As ListViewItem, ByVal msg As Misario.Updates.Message)

        Try
            If Not msg.IsRead Then
                If msg.HighPriority Then
                    lvi.ImageIndex = enumMessageImages.ClosedHigh
                Else
                    lvi.ImageIndex = enumMessageImages.ClosedNormal
                End If
            Else
                If msg.HighPriority Then
                    lvi.ImageIndex = enumMessageImages.OpenHigh
                Else
                    lvi.ImageIndex = enumMessageImages.OpenNormal
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Applies _IsOnline to the settings control and two buttons. When called from another thread
    ''' it only queues the change, so the controls update later on the UI thread. SetStatus uses
    ''' _InstallSettingsCtl.Enabled to decide whether to show an offline state.
    ''' </summary>
    Private Sub EnableDisableSettingsUI()


        Try
            If Not Me.IsHandleCreated Then _
                Me.CreateHandle()

            If Me.InvokeRequired Then
                Dim d As New EnableDisableSettingsUIDelegate(AddressOf EnableDisableSettingsUI)
                Me.BeginInvoke(d)
                Exit Sub
            End If

            'Enable or disable input for the settings UI elements (dependent on the connection to the Web Service)
            _InstallSettingsCtl.Enabled = _IsOnline
            btnSetAdministrationPassword.Enabled = _IsOnline
            btnOK.Enabled = _IsOnline

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rechecks connectivity and refreshes the UI. If the state is connecting or offline, it
    ''' reloads the settings and disables Apply without saving. Otherwise it may ask for the current
    ''' admin password and then writes the settings. It returns the SetSettings result, or False
    ''' when blacklisted, offline, when the password is refused, or on an exception.
    ''' </summary>
    Private Function SaveForm() As Boolean
        Try
            Dim pwAccepted As Boolean = True
            Dim saveOK As Boolean = False
            If _Blacklisted = True Then Exit Function

            _IsOnline = _Manager.TestAuthenticatedWebSvcConnectivity(False)

            EnableDisableSettingsUI()

            'Refresh the status window as needed
            SetStatus()

            If _CurrentState = enumServiceState.Connecting OrElse _
               _CurrentState = enumServiceState.Offline OrElse _
               _CurrentState = enumServiceState.OfflineProblem Then
                'Prevent any saving of settings until the server is online
                LoadSettings()
                btnApply.Enabled = False
            Else
                'We know we're online, and probably don't need the password, but just in case something gets
                'hosed here, we may as well ask for the PW just in case we need to look at the existing PW hash
                'from the DB before overwriting it.
                If Len(_DatabaseSettings.AdminPasswordHash) > 0 Then
                    Dim frm As New frmPasswordPrompt
                    frm.Prompt = "Please enter your current Admin Password."
                    frm.PasswordHashToMatch = _DatabaseSettings.AdminPasswordHash
                    frm.User = "administrator"
                    ' Any result other than OK, such as Cancel or closing the dialog, blocks the
                    ' save.
                    If frm.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
                        pwAccepted = False
                        MsgBox("Your changes will not be saved until a valid password is entered.", MsgBoxStyle.Exclamation, _AppName)
                    End If
                    ' Forms shown with ShowDialog are not disposed when closed, so the dialog is
                    ' disposed explicitly here.
                    frm.Dispose()
                End If

                If pwAccepted Then
                    ' Writes the pending hash, which LoadSettings seeded from the stored value, in
                    ' place of the stored hash just before saving.
                    _DatabaseSettings.AdminPasswordHash = _NewAdminPasswordHash
                    'Save and exit
                    saveOK = _Manager.SetSettings(_DatabaseSettings)
                End If
            End If

            Return saveOK
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Picks exactly one status by priority: blacklisted, installing, downloading, then offline
    ''' diagnostics, ready updates, new messages, and finally normal. For example, with 2 updates
    ''' ready and 3 unread messages it shows "2 new updates are ready to install"; message counts
    ''' appear only when no updates are ready.
    ''' </summary>
    Private Sub SetStatus()
        Dim strOfflineReason As String = ""
        Try

            If _Blacklisted = True Then
                SetStatusIndicators(enumServiceState.Blacklisted)
                SetStatusMsg("Disabled")
                Exit Sub
            End If

            If _IsInstalling Then
                SetStatusIndicators(enumServiceState.Installing)
            ElseIf _IsDownloading Then
                SetStatusIndicators(enumServiceState.Downloading)
                If Len(_DownloadingProductName) > 0 Then
                    SetStatusMsg("Downloading " & _DownloadingProductName & " update...")
                Else
                    SetStatusMsg("Downloading updates...")
                End If
            ElseIf Not _InstallSettingsCtl.Enabled Then
                If Not _Manager.ConfigurationFileExists Then
                    SetStatusIndicators(enumServiceState.OfflineProblem)
                    SetStatusMsg("Offline [inaccessible configuration file]")
                ElseIf Not _Manager.IsEnrolled Then
                    SetStatusIndicators(enumServiceState.OfflineProblem)
                    SetStatusMsg("Offline [not enrolled]")
                Else
                    Dim dtStopTime As DateTime
                    ' dtStopTime is read after the call and shown as the time the server is down
                    ' until.
                    If Globals.IsServerDownTime(strOfflineReason, dtStopTime) Then
                        SetStatusIndicators(enumServiceState.Offline)
                        SetStatusMsg("Server Down Until " & dtStopTime.ToShortDateString & " " & dtStopTime.ToShortTimeString)
                    ElseIf Not _Manager.IsCustomerDataAvailable Then
                        SetStatusIndicators(enumServiceState.OfflineProblem)
                        ' Separates a missing internet connection from a data or service problem
                        ' when customer data is unavailable.
                        If _Manager.IsInternetAvailable(False) Then
                            SetStatusMsg("Offline [data and/or connection problem]")
                        Else
                            SetStatusMsg("Offline [internet connection unavailable]")
                        End If
                    ElseIf Not _Manager.IsEnrollmentValid Then
                        SetStatusIndicators(enumServiceState.OfflineProblem)
                        SetStatusMsg("Offline [invalid enrollment]")
                    Else
                        SetStatusIndicators(enumServiceState.Offline)
                        SetStatusMsg("Waiting for new updates [offline]")
                    End If
                End If
            ElseIf _ReadyToInstallCount = 1 Then
                SetStatusIndicators(enumServiceState.NewUpdateAvailable)
                SetStatusMsg("1 new update is ready to install")
            ElseIf _ReadyToInstallCount > 1 Then
                SetStatusIndicators(enumServiceState.NewUpdateAvailable)
                SetStatusMsg(_ReadyToInstallCount.ToString() & " new updates are ready to install")
            ElseIf _NewMessageCount = 1 Then
                SetStatusIndicators(enumServiceState.NewMessages)
                SetStatusMsg("1 new message from Misario")
            ElseIf _NewMessageCount > 1 Then
                SetStatusIndicators(enumServiceState.NewMessages)
                SetStatusMsg(_NewMessageCount.ToString() & " new messages from Misario")
            Else
                SetStatusIndicators(enumServiceState.Normal)
                SetStatusMsg("Waiting for new updates")
            End If

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

End Class
