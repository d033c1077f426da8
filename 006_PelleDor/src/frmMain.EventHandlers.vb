' Connects the main window's events to its update manager, its scheduled tasks, its menus and its
' controls, along with a few helpers those handlers call. Manager events reload form data and
' rebuild the installer and reminder tasks. Each scheduled task's Executed or Cancelled handler
' detaches the finished task and usually schedules the next one, so each kind of task forms a
' chain that keeps renewing itself. Work that arrives off the UI thread, such as the install
' reminder and the disposal of the tray icon or the diagnostics form, is marshalled back with
' Invoke or BeginInvoke before it touches controls. Shared fields such as _HoveredItem,
' _IsLoading, _IsInstalling and _IsInstallPromptOpen coordinate the handlers across the partial
' class.
#Region "Imports Statements"

Imports Misario.Utility
Imports Misario.Utility.Exceptions
Imports System.Timers
Imports Misario.Windows
Imports System.Threading
Imports System.Linq
Imports Misario.Updates
Imports System.ComponentModel
Imports Misario.Utility.ScheduledTasks
Imports Misario.Utility.Data
Imports Misario.Windows.Controls.Animation
Imports Misario.Utility.Graphics
Imports Misario.Utility.Configuration
Imports System.IO.Ports

Imports System.Collections.Generic

Imports System.Security.AccessControl

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Implements ISingleInstanceForm


#Region "Methods"

    ''' <summary>
    ''' Opens a mail handler for the support address. The wait cursor is only visible while the
    ''' shell launch runs.
    ''' </summary>
    Private Sub LaunchMisarioEmail()
        'will assume control of mouse and cancel any other mouse actions.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        'could simply do a browser.navigate command, but chose this process instead because it has resulted in more reliable launches in the past.
        Dim NewProcess As New Process
        ' A mailto: URI as FileName with the "open" verb is passed to the shell, so the mail
        ' program registered for mailto handles it rather than an executable.
        NewProcess.StartInfo.FileName = "mailto:info@vendor.example"
        NewProcess.StartInfo.Verb = "open"

        ' Any failure to start, for example when no mailto handler is registered, is ignored, so
        ' the cursor below is still restored.
        Try
            NewProcess.Start()
            'no cleanup code for this process needed
        Catch
        End Try

        'set mouse back to pointer
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Disposes the notification-area icon on the UI thread. When called from another thread it
    ''' re-enters itself through a synchronous Invoke, so the caller waits until disposal is
    ''' finished. In that case the 150-step sleep runs twice, once on each thread.
    ''' </summary>
    Private Sub DisposeTrayIcon()
        Try
            Thread.Sleep(150)  'give any icon repaints time (shows ghost icon trouble)
            If _TrayIcon IsNot Nothing Then
                If Me.InvokeRequired Then
                    Dim d As New DisposeTrayIconDelegate(AddressOf DisposeTrayIcon)
                    Me.Invoke(d)
                    Exit Sub
                End If
                ' The field is set to Nothing after disposal, so a second call, or the Invoke
                ' re-entry, finds Nothing and does nothing.
                _TrayIcon.Dispose()
                _TrayIcon = Nothing
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Closes and disposes the diagnostics form and then restarts _SupportModeTimer. Off the UI
    ''' thread it only posts itself with BeginInvoke and returns at once, so the timer restart
    ''' happens only in the UI-thread pass.
    ''' </summary>
    Private Sub DisposeDiagnosticsForm()
        Try
            Thread.Sleep(150)  'give any icon repaints time (shows ghost icon trouble)

            If _Diag IsNot Nothing Then
                If _Diag.InvokeRequired Then
                    Dim d As New DisposeDiagnosticsFormDelegate(AddressOf DisposeDiagnosticsForm)
                    ' BeginInvoke does not wait. The close and dispose run once the UI thread is
                    ' free, which is after any FormClosing handler that is still running has
                    ' returned.
                    Me.BeginInvoke(d)
                    Exit Sub
                End If
                _Diag.Close()
                _Diag.Dispose()
                _Diag = Nothing
            End If
            ' This runs even when _Diag was already Nothing, so every UI-thread call restarts the
            ' support mode timer.
            _SupportModeTimer.Start()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The Object parameter gives this overload the WaitCallback shape needed by
    ''' ThreadPool.QueueUserWorkItem. The state value is ignored.
    ''' </summary>
    Private Sub DisposeDiagnosticsForm(ByVal state As Object)
        Me.DisposeDiagnosticsForm()
    End Sub

    ''' <summary>
    ''' The Object parameter gives this method a callback shape; state is ignored and the call goes
    ''' straight to the manager.
    ''' </summary>
    Private Sub RefreshComputerData(ByVal state As Object)
        _Manager.RefreshComputerData()
    End Sub

    ''' <summary>
    ''' Replaces the logo animation with a single frame that has a duration value of 6000. Compare
    ''' the 41 used for each frame of the ellipsoid animation.
    ''' </summary>
    Private Sub LoadOtherLogoImage()
        Try
            Dim aryImages As New List(Of AnimationFrameImage)
            aryImages.Add(New AnimationFrameImage(GraphicsHelpers.GetBitmapResource("logo1.jpg", GetType(frmMain)), 6000))
            pbMisarioLogo.SetAnimation(aryImages)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Loads 23 numbered frames plus a sound resource into the logo picture box, after calling
    ''' ClearGoodies.
    ''' </summary>
    Private Sub LoadEllipsoidImages()
        Try
            ClearGoodies()
            Dim aryImages As New List(Of AnimationFrameImage)

            For iCount As Integer = 1 To 23
                ' Format(iCount, "00") zero-pads the number, so iCount = 7 gives "gf07.jpg" and
                ' iCount = 23 gives "gf23.jpg". If any frame fails to load, the loop stops before
                ' SetAnimation, so the current animation stays.
                Dim objImage As Bitmap = GraphicsHelpers.GetBitmapResource("gf" & Format(iCount, "00") & ".jpg", GetType(frmMain))
                aryImages.Add(New AnimationFrameImage(objImage, 41))
            Next

            pbMisarioLogo.SetAnimation(aryImages)
            Sound.SoundHelpers.PlaySoundResource("gs.dat", False, GetType(frmMain))

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when nothing is waiting, or when the user chose Install and
    ''' ValidateManualInstall passed. It returns False on cancel, on any other response, on failed
    ''' validation, on an exception, or while the form has no window handle, and the caller
    ''' reschedules the reminder on False.
    ''' </summary>
    Private Function HandleInstallReminder() As Boolean
        ' Starts as False, so every path that does not set it explicitly ends up reporting False
        ' to the caller.
        Dim ReturnVal As Boolean = False

        Try
            ' InvokeRequired reports False while the form has no window handle, so without a
            ' handle the call cannot reach the UI thread and the reminder is left pending.
            If (Not Me.IsHandleCreated) Then Return False
            If Me.InvokeRequired Then
                Dim d As New HandleInstallReminderDelegate(AddressOf HandleInstallReminder)
                ' Invoke runs this function again on the UI thread and returns its Boolean boxed
                ' as Object, which CType unboxes. The Finally on this thread still runs after the
                ' return.
                Return CType(Me.Invoke(d), Boolean)
            End If

            'handle any updates awaiting manual install
            Dim lstUpdates As List(Of UpdateHistoryItem) = _Manager.GetUpdatesReadyToInstall()

            ' The Finally clears this flag on every exit, including the early returns above, so it
            ' is True only while the prompt code is running.
            _IsInstallPromptOpen = True

            If lstUpdates.Count > 0 Then
                Dim frmReminder As New frmInstallReminder
                Dim frmOwner As Form = Me
                ' When the diagnostics form is open, it becomes the dialog's owner, so the
                ' reminder sits on top of that form and not on top of the hidden main form.
                If _Diag IsNot Nothing Then frmOwner = _Diag
                frmReminder.UpdateList = lstUpdates
                Dim dlgResult As DialogResult = frmReminder.ShowDialog(frmOwner)
                If dlgResult = Windows.Forms.DialogResult.OK Then
                    Select Case frmReminder.Response
                        Case frmInstallReminder.enumResponse.InstallNow
                            If ValidateManualInstall() Then
                                _Manager.InstallUpdates(enumInstallType.Manual)
                                ReturnVal = True
                            End If
                    End Select
                End If
                ' Disposal happens only after ShowDialog returns normally. A modal form is not
                ' disposed automatically when it closes.
                frmReminder.Dispose()
            Else
                ReturnVal = True
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        Finally
            _IsInstallPromptOpen = False
        End Try
        Return ReturnVal
    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Every cache refresh from the manager reloads the entire form.
    ''' </summary>
    Private Sub _Manager_CacheRefreshed(ByVal sender As Object, ByVal e As UpdateManager.UpdateManagerEventArgs) Handles _Manager.CacheRefreshed
        LoadForm()
    End Sub


    Private Sub _Manager_UpdateDownloaded(ByVal sender As Object, ByVal e As UpdateManager.UpdateManagerEventArgs) Handles _Manager.UpdateDownloaded
        Try
            ' This is skipped while a load is in progress. Otherwise the history is refreshed
            ' first, then both scheduled tasks are rebuilt, and the status is set last so it
            ' reflects the new tasks.
            If Not _IsLoading Then
                LoadHistory()
                ScheduleInstallerTask()
                ScheduleInstallerReminderTask()
                SetStatus()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub _Manager_EnrollmentCompleted(ByVal sender As Object, ByVal e As UpdateManager.UpdateManagerEventArgs) Handles _Manager.EnrollmentCompleted
        Try
            ' Completing enrollment restarts the console startup sequence, passing True.
            Startup(True)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub _Manager_UpdateInstalling(ByVal sender As Object, ByVal e As UpdateManager.UpdateManagerInstallEventArgs) Handles _Manager.UpdateInstalling
        UpdateInstalling(e.UpdateDescription)
    End Sub

    ''' <summary>
    ''' Tears down animations, the tray icon, the download timer, the customer info control, the
    ''' manager and the task engine in that order. Failures are only written through DebugEvent, so
    ''' closing is not interrupted.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ClearGoodies()
            If _TrayIcon IsNot Nothing Then _TrayIcon.Dispose()
            _DownloadTimer.Stop()
            _CustomerInfoCtl.Manager = Nothing
            _CustomerInfoCtl.Dispose()
            If _Ellipsoid IsNot Nothing Then
                _Ellipsoid.Stop()
                _Ellipsoid = Nothing
            End If
            _Manager.Stop()
            ScheduledTaskEngine.Stop()
        Catch ex As Exception
            DebugEvent(ex.ToString)
        End Try
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' OrElse short-circuits, so SaveForm runs only when Apply is enabled, meaning there are
        ' unsaved edits. The form hides when there was nothing to save or when the save succeeded;
        ' a failed save keeps it open.
        If (Not btnApply.Enabled OrElse SaveForm) Then
            HideMe(True)
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Reloading the settings throws away unsaved edits. Apply is disabled only if the reload
        ' succeeded, but the form is hidden either way.
        If (LoadSettings()) Then
            btnApply.Enabled = False
        End If
        HideMe(True)
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        If SaveForm() Then btnApply.Enabled = False
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only the Alt+F4 combination is marked handled; all other keys pass through unchanged.
        If e.Alt AndAlso e.KeyCode = Keys.F4 Then
            e.Handled = True
        End If
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Installer scheduling happens only with settings present, not blacklisted, and
            ' automatic install. Manual installs leave the next-install text untouched.
            If _DatabaseSettings IsNot Nothing Then     'sometimes no database on install, just wait for service
                If Not _Blacklisted Then
                    If _DatabaseSettings.InstallType = enumAutoManualInstall.Automatic Then
                        If _DatabaseSettings.AutoPeriod = enumAutoPeriod.AtLogon Then
                            'schedule a one-time installer task aprox n minutes after the Console is started.
                            Dim LoadDate As DateTime = DateNow().AddMinutes(2)

                            ' Example: a load at 10:00:00 gives a one-time task at 10:02:00. It is
                            ' attached before it is added, so its handlers are wired before the
                            ' engine can run or cancel it.
                            _CurrentInstallerTask = New ScheduledInstallerTask("Automatic Install Task", LoadDate, _Manager)
                            AttachInstallerTask(_CurrentInstallerTask)
                            ScheduledTaskEngine.Add(_CurrentInstallerTask)

                            ' Shows the task time as the long date, " at ", then the long time,
                            ' taken from the task's own ScheduleDate.
                            txtNextAutoInstallDate.Text = _CurrentInstallerTask.ScheduleDate.ToLongDateString & " at " & _CurrentInstallerTask.ScheduleDate.ToLongTimeString
                        Else
                            UpdateNextAutoInstallDateText()
                        End If
                    End If
                End If
            End If

            ' Logs the seconds counted by _sw at this startup step, then starts _sw again.
            DebugEvent("8) " & _sw.ElapsedTime(Misario.Utility.StopWatch.enumElapsedTimePeriod.Seconds).ToString & "s")
            _sw.Start()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub mnuSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSettings.Click
        ShowMe(enumTabs.Settings)
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ' OrElse means that in support mode the confirmation box is never shown and the form
        ' closes at once.
        If SupportMode OrElse MsgBox("If you close the " & _AppName & ", you will not receive important updates to your Bluefin software.  Are you sure you want to exit?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _AppName) = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Relaunches the executable with /RESTART through the shell's "runas" verb, which asks for
    ''' elevation. The current process exits only after the new one has started.
    ''' </summary>
    Private Sub mnuExitAndRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExitAndRestart.Click
        Try
            Dim si As New ProcessStartInfo
            ' UseShellExecute must be True for a Verb such as "runas" to take effect.
            si.UseShellExecute = True
            si.WorkingDirectory = Environment.CurrentDirectory
            si.FileName = Application.ExecutablePath
            si.Arguments = "/RESTART"
            si.Verb = "runas"

            Try
                'this takes effect, but stays around
                DisposeTrayIcon()
                System.Diagnostics.Process.Start(si)
            Catch
                ' If Start throws, for example because the elevation prompt was declined, the app
                ' keeps running. The state is forced to Unknown and SetStatusIndicators receives
                ' the previous state, so the indicators are redrawn.
                Dim oldState As enumServiceState = _CurrentState
                _CurrentState = enumServiceState.Unknown
                SetStatusIndicators(oldState)
                Exit Sub
            End Try
            Application.Exit()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub _SettingsEvents_Changed(ByVal sender As Object, ByVal e As Settings.SettingsEventArgs) Handles _DatabaseSettings.Changed
        ' Change events raised while IsLoading is True are ignored; otherwise local change
        ' handling runs.
        If Not IsLoading Then SettingsChangedLocal()
    End Sub

    Private Sub btnSetAdministrationPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetAdministrationPassword.Click
        SetAdminPassword()
    End Sub


    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        ShowMe(enumTabs.About)
    End Sub

    Private Sub mnuUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUpdates.Click
        ShowMe(enumTabs.Updates)
    End Sub

    ''' <summary>
    ''' This handler has no Handles clause, so it runs only for menu items attached to it with
    ''' AddHandler. The item's Tag must hold an UpdateHistoryItem, or the cast throws and the Catch
    ''' handles it.
    ''' </summary>
    Private Sub InstallUpdateMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim update As UpdateHistoryItem = CType(CType(sender, ToolStripMenuItem).Tag, UpdateHistoryItem)
            InstallSingleUpdate(update)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub InstallAllUpdatesMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        InstallAllUpdates()
    End Sub

    Private Sub _Manager_SettingsChanged(ByVal sender As Object, ByVal e As UpdateManager.UpdateManagerEventArgs) Handles _Manager.SettingsChanged
        ' While the form is loading, manager setting changes are ignored; otherwise the settings
        ' are reloaded and the change is logged.
        If Not _IsLoading Then
            LoadSettings()
            DebugEvent("Settings Changed")
        End If
    End Sub

    ''' <summary>
    ''' Elapsed on a System.Timers.Timer is raised on a thread-pool thread unless a
    ''' SynchronizingObject is set.
    ''' </summary>
    Private Sub _DownloadTimer_Elapsed(ByVal sender As System.Object, ByVal e As ElapsedEventArgs) Handles _DownloadTimer.Elapsed
        UpdateDownloadStatus()
    End Sub

    Private Sub miInstalledReleaseNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
         miInstalledReleaseNotes.Click
        Try
            Dim update As UpdateHistoryItem = Nothing
            ' Only the first selected row is used. With no selection nothing happens.
            If lvUpdateHistory.SelectedItems.Count > 0 Then
                update = CType(lvUpdateHistory.SelectedItems(0).Tag, UpdateHistoryItem)
                ViewReleaseNotes(update)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub miReadyReleaseNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        miReadyReleaseNotes.Click
        Try
            Dim update As UpdateHistoryItem = Nothing
            If lvReadyToInstall.SelectedItems.Count > 0 Then
                update = CType(lvReadyToInstall.SelectedItems(0).Tag, UpdateHistoryItem)
                ViewReleaseNotes(update)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub


    Private Sub miInstallSingleUpdateNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
      miInstallSingleUpdateNow.Click
        ' Passes False to InstallSelectedUpdate; the same path serves the single-update menu item.
        InstallSelectedUpdate(False)
    End Sub

    ''' <summary>
    ''' Rebuilds the menu's state every time it opens. The single-install item is hidden until a row
    ''' is selected, and the whole menu is cancelled when neither install item can be used.
    ''' </summary>
    Private Sub ctxReadyToInstall_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles ctxReadyToInstall.Opening
        Try
            miInstallSingleUpdateNow.Enabled = False
            miInstallSingleUpdateNow.Visible = False
            miInstallAllUpdatesNow.Enabled = (lvReadyToInstall.Items.Count > 0)
            miInstallAllUpdatesNow.Visible = (lvReadyToInstall.Items.Count > 0)
            miReadyReleaseNotes.Visible = False

            If lvReadyToInstall.SelectedItems.Count > 0 Then
                Dim update As UpdateHistoryItem = CType(lvReadyToInstall.SelectedItems(0).Tag, UpdateHistoryItem)
                ' The single-install item is shown for any selected row, but it is enabled only
                ' when that update allows a manual install now. Release notes appear only when the
                ' update has documentation and the machine is online.
                miInstallSingleUpdateNow.Enabled = update.AllowManualInstallNow
                miInstallSingleUpdateNow.Visible = True
                miReadyReleaseNotes.Visible = update.HasDocumentation AndAlso IsOnline()
            End If
            ' When one enabled update is the whole list, "install all" would do the same thing, so
            ' it is hidden. Example: 1 row selected and allowed gives only the single item; 3 rows
            ' gives both items.
            If miInstallSingleUpdateNow.Enabled AndAlso lvReadyToInstall.Items.Count = 1 Then
                miInstallAllUpdatesNow.Enabled = False
                miInstallAllUpdatesNow.Visible = False
            End If

            ' Example: an empty list, or a selected row that is not allowed together with an empty
            ' "all" state, cancels the menu even when the release notes item is visible.
            If Not miInstallSingleUpdateNow.Enabled AndAlso Not miInstallAllUpdatesNow.Enabled Then
                e.Cancel = True
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the BackgroundWorker's thread, with the update passed as the worker argument.
    ''' </summary>
    Private Sub _InstallWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _InstallWorker.DoWork
        Try
            Dim up As UpdateHistoryItem = CType(e.Argument, UpdateHistoryItem)
            DisablePendingUpdatesUI()
            ' Support mode installs are tagged Manual_Support; all others are Manual.
            If SupportMode Then
                _Manager.InstallUpdate(up, enumInstallType.Manual_Support)
            Else
                _Manager.InstallUpdate(up, enumInstallType.Manual)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        ' This call sits outside the Try, so the pending-updates UI is re-enabled even when
        ' DisablePendingUpdatesUI or the install throws.
        EnablePendingUpdatesUI()
    End Sub

    Private Sub ScheduledInstallerTask_Cancelled(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Assigning the Object sender to a typed local uses implicit conversion, which needs
            ' Option Strict Off. A sender of any other type throws, and the Catch handles it.
            Dim task As ScheduledInstallerTask = sender
            DetachInstallerTask(task)
            ' A cancelled installer task is not replaced; only a task that ran leads to a new one.
            _CurrentInstallerTask = Nothing
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub ScheduledInstallerTask_Executed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim task As ScheduledInstallerTask = sender
            DetachInstallerTask(task)
            ' After a run, every installer task is cleared before one new task is scheduled, so at
            ' most this one new task is added here.
            ClearInstallerTasks()
            ScheduleInstallerTask()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub ScheduledInstallerReminderTask_Cancelled(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim task As ScheduledInstallerReminderTask = sender
            DetachInstallerReminderTask(task)
            _CurrentInstallerReminderTask = Nothing
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub ScheduledInstallerReminderTask_Executed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim task As ScheduledInstallerReminderTask = sender
            DetachInstallerReminderTask(task)
            ClearInstallerTasks()
            ' The reminder is rescheduled only when HandleInstallReminder returns False. While an
            ' install is running, no prompt is shown and no new reminder is scheduled here.
            If Not _IsInstalling Then
                'if something currently installing, don't remind of installs
                Dim dlgReturn As Boolean = HandleInstallReminder()
                If Not dlgReturn Then ScheduleInstallerReminderTask()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub ConsoleRefreshTask_Cancelled(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim task As ConsoleRefreshTask = sender
            DetachConsoleRefreshTask(task)
            ' A cancelled refresh task is replaced at once, so the refresh chain continues even
            ' after cancellation.
            ScheduleConsoleRefreshTask()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub ConsoleRefreshTask_Executed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim task As ConsoleRefreshTask = sender
            DetachConsoleRefreshTask(task)
            ' The form is reloaded before the next refresh is scheduled, so a failing LoadForm
            ' jumps to the Catch and no successor is scheduled.
            LoadForm()
            ScheduleConsoleRefreshTask()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub LicenseRefreshTask_Cancelled(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim task As LicenseRefreshTask = sender
            DetachLicenseRefreshTask(task)
            ' Cancelled and executed license tasks are rescheduled the same way, each passing -1.
            ScheduleLicenseRefreshTask(-1)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub LicenseRefreshTask_Executed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim task As LicenseRefreshTask = sender
            DetachLicenseRefreshTask(task)
            ScheduleLicenseRefreshTask(-1)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub CheckMessagesTask_Cancelled(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim task As CheckMessagesTask = sender
            DetachCheckMessagesTask(task)
            'in case schedule changed
            ScheduleCheckMessagesTask()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub CheckMessagesTask_Executed(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim task As CheckMessagesTask = sender
            DetachCheckMessagesTask(task)
            'reschedule
            ScheduleCheckMessagesTask()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub lvUpdateHistory_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
        lvUpdateHistory.MouseMove
        Try
            ' GetItemAt returns Nothing over empty space. _HoveredItem is shared with the other
            ' list view, so moving between the two lists also counts as a change.
            Dim hoveredListViewItem As ListViewItem = lvUpdateHistory.GetItemAt(e.X, e.Y)
            ' The tooltip is reset only when the hovered item changes, not on every mouse move
            ' over the same row.
            If hoveredListViewItem IsNot _HoveredItem Then
                'Mouse previously hovered over a different item.

                'Update the variable that remembers which item we hover over.
                _HoveredItem = hoveredListViewItem


                'Check to see if the mouse hovers over any item in the ListView.
                If hoveredListViewItem Is Nothing Then
                    ToolTip1.SetToolTip(lvUpdateHistory, "")
                Else
                    'Find the current item. The tooltip is stored in the list view
                    'item’s Tag property.
                    Dim hoveredUpdate As UpdateHistoryItem = CType(hoveredListViewItem.Tag, UpdateHistoryItem)
                    ' Trim of Nothing gives an empty string in VB, so a blurb that is Nothing or
                    ' only whitespace clears the tooltip. Exceptions here are dropped without
                    ' handling.
                    If Len(Trim(hoveredUpdate.DusBlurb)) > 0 Then
                        ToolTip1.SetToolTip(lvUpdateHistory, hoveredUpdate.DusBlurb)
                    Else
                        ToolTip1.SetToolTip(lvUpdateHistory, "")
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lvReadyToInstall_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
        lvReadyToInstall.MouseMove
        Try
            Dim hoveredListViewItem As ListViewItem = lvReadyToInstall.GetItemAt(e.X, e.Y)
            ' This mirrors the history list handler and shares the same _HoveredItem field with
            ' it.
            If hoveredListViewItem IsNot _HoveredItem Then
                'Mouse previously hovered over a different item.

                'Update the variable that remembers which item we hover over.
                _HoveredItem = hoveredListViewItem


                'Check to see if the mouse hovers over any item in the ListView.
                If hoveredListViewItem Is Nothing Then
                    ToolTip1.SetToolTip(lvReadyToInstall, "")
                Else
                    'Find the current item. The tooltip is stored in the list view
                    'item’s Tag property.
                    Dim hoveredUpdate As UpdateHistoryItem = CType(hoveredListViewItem.Tag, UpdateHistoryItem)
                    If Len(Trim(hoveredUpdate.DusBlurb)) > 0 Then
                        ToolTip1.SetToolTip(lvReadyToInstall, hoveredUpdate.DusBlurb)
                    Else
                        ToolTip1.SetToolTip(lvReadyToInstall, "")
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub miInstallAllUpdatesNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        miInstallAllUpdatesNow.Click
        InstallAllUpdates()
    End Sub

    Private Sub _TimerTaskBarNotifications_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _
        _TimerTaskBarNotifications.Elapsed
        Try
            ' At most one message is shown per tick. Example: three queued notifications take
            ' three ticks. Entries with empty messages are still dequeued and dropped.
            If _TaskBarNotificationQueue.Count > 0 Then
                Dim tben As TaskBarNotification = _TaskBarNotificationQueue.Dequeue
                If Len(tben.Message) > 0 Then
                    ShowTrayMessage(tben.Message, tben.Context)
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub linkWebsite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkWebsite.LinkClicked
        LaunchMisarioWebsite()
    End Sub

    Private Sub linkEmail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkEmail.LinkClicked
        LaunchMisarioEmail()
    End Sub

    Private Sub pbMisarioLogo_AnimationLoopComplete(ByVal sender As Object, ByVal e As CancelEventArgs) Handles pbMisarioLogo.AnimationLoopComplete
        ' The loop-complete event is cancelled, and LoadLogoImage then supplies the next
        ' animation.
        e.Cancel = True
        Me.LoadLogoImage()
    End Sub

    Private Sub pbMisarioLogo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbMisarioLogo.DoubleClick
        Me.LaunchMisarioWebsite()
    End Sub
    Private Sub pbMisarioLogo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbMisarioLogo.MouseDown

        ' ModifierKeys is compared for equality, so each branch needs exactly its set of keys.
        ' Ctrl+Shift+Alt with the right button matches only the first branch. The button is read
        ' from Control.MouseButtons, the live state, not from e.Button.
        If Control.ModifierKeys = (Keys.Control Or Keys.Shift Or Keys.Alt) AndAlso Control.MouseButtons = Windows.Forms.MouseButtons.Right Then
            Me.LoadEllipsoidImages()
        ElseIf Control.ModifierKeys = (Keys.Control Or Keys.Shift) AndAlso Control.MouseButtons = Windows.Forms.MouseButtons.Right Then
            Me.SupportModeOnOff(True)
        ElseIf Control.ModifierKeys = (Keys.Control Or Keys.Shift) AndAlso Control.MouseButtons = Windows.Forms.MouseButtons.Middle Then
            Me.LaunchSupportDiagnostics()
        End If
    End Sub

    Private Sub btnSupportTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSupportTest.Click
        ' Shift alone turns support mode off. Any other modifier state, including Shift combined
        ' with other keys, opens diagnostics.
        If Control.ModifierKeys = Keys.Shift Then
            Me.SupportModeOnOff(False)
        Else
            Me.LaunchSupportDiagnostics()
        End If
    End Sub

    ''' <summary>
    ''' The pool thread runs the Object overload of DisposeDiagnosticsForm, which sleeps and then
    ''' posts the real close and dispose back to the UI thread after this event has returned.
    ''' </summary>
    Private Sub _Diag_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _Diag.FormClosing
        'get off form gui thread!
        ThreadPool.QueueUserWorkItem(AddressOf DisposeDiagnosticsForm)
    End Sub

    Private Sub mnuDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDiagnostics.Click
        ' Uses the same Shift-only rule as btnSupportTest: Shift alone disables support mode,
        ' otherwise diagnostics open.
        If Control.ModifierKeys = Keys.Shift Then
            Me.SupportModeOnOff(False)
        Else
            Me.LaunchSupportDiagnostics()
        End If
    End Sub

    Private Sub pbStatusIcon_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbStatusIcon.MouseDown

        Try
            ' And evaluates both sides. This requires the right button with exactly Ctrl held. The
            ' new inverter is stored in _Ellipsoid, the field that FormClosing stops.
            If e.Button = Windows.Forms.MouseButtons.Right And System.Windows.Forms.Control.ModifierKeys = Keys.Control Then
                ClearGoodies()
                _Ellipsoid = New ControlInverter(Me)
                _Ellipsoid.Start()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

End Class
