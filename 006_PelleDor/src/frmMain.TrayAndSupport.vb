' Event handlers that tie the main form to the update manager, the tray icon and the About,
' support and update tabs. Manager events drive the tray icon's lifecycle: it is disposed along
' with the diagnostics form when an update starts and recreated if that update is cancelled.
' Clicking the tray icon or a balloon tip picks a tab to show from the current service state or
' the tip's context. Most handlers pass any exception to ExceptionHandler.HandleException, so a
' failing action does not escape the UI event.
Imports Misario.Utility
Imports Misario.Utility.Exceptions
Imports Misario.Updates
Imports Misario.Utility.DB
Imports System.Threading
Imports Misario.Windows
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Drawing.Text
Imports Misario.BITS
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.IO
Imports System.Media
Imports PelleDor.frmOptions
Imports System.Data.SqlClient

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Implements ISingleInstanceForm

    'Required by the Windows Form Designer

    Private Sub pbStatusIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbStatusIcon.Click
        Try
            ' A Shift-click forces an update check; a plain click only plays a sound.
            If Control.ModifierKeys = Keys.Shift Then
                SetStatusMsg("Checking for updates...")
                ' Pumps pending messages so the status text paints before the blocking update
                ' check runs.
                Application.DoEvents()
                If _Manager.DownloadUpdates(True) Then
                    MsgBox("New updates were found and should begin downloading momentarily.", MsgBoxStyle.OkOnly, Me.Text)
                Else
                    MsgBox("No new updates were found at this time.", MsgBoxStyle.OkOnly, Me.Text)
                End If
                ' Restores the normal status display once the check's message box is closed.
                SetStatus()
            Else
                PlaySoundAsync("dol.dat")
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub btnRefreshLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshLicense.Click
        Try

            ' License refresh is requested first, then computer data is refreshed on a thread-pool
            ' thread, so the message box appears without waiting for either to finish.
            _Manager.RefreshLicenseData(True)

            'Call the computer refresh...
            ThreadPool.QueueUserWorkItem(AddressOf RefreshComputerData)

            MsgBox("Updated licensing information has been requested.", MsgBoxStyle.OkOnly, Me.Text)

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#Region " Support Mode "

    Private Sub _Manager_EnrollmentCleared(ByVal sender As Object, ByVal e As UpdateManager.UpdateManagerEventArgs) Handles _Manager.EnrollmentCleared
        ' After enrollment is cleared the form is rebuilt through LoadForm.
        LoadForm()
    End Sub

    Private Sub _SupportModeTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _SupportModeTimer.Elapsed
        ' When the support-mode timer elapses, support mode is switched off, the same action as a
        ' Shift-click on lblSupportMode.
        SupportModeOnOff(False)
    End Sub

#End Region

#Region " Update Balloon Tips "

    Private Sub _Manager_DusUpdateCancelled(ByVal sender As Object, ByVal e As UpdateManager.UpdateManagerEventArgs) Handles _Manager.DusUpdateCancelled
        Try
            CreateTrayIcon()
            SetStatus()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub _Manager_DusUpdateStarting(ByVal sender As Object, ByVal e As UpdateManager.UpdateManagerEventArgs) Handles _Manager.DusUpdateStarting
        ' Undone by the cancellation handler, which rebuilds the tray icon and status; a completed
        ' update has no recreation here.
        DisposeDiagnosticsForm()
        DisposeTrayIcon()
    End Sub

    Private Sub ctxInstalled_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxInstalled.Opening
        Try
            ' Reinstall is hidden by default and shown only for an item whose status is
            ' Installed_but_Not_By_DUS.
            miReinstallNow.Visible = False
            miInstalledReleaseNotes.Visible = False
            ' Only the first selected history item decides which menu items appear; with no
            ' selection both stay hidden.
            If lvUpdateHistory.SelectedItems.Count > 0 Then
                Dim hist As UpdateHistoryItem = DirectCast(lvUpdateHistory.SelectedItems(0).Tag, UpdateHistoryItem)
                miReinstallNow.Visible = hist.Status = enumUpdateStatus.Installed_but_Not_By_DUS
                ' Release notes are offered only when the item has documentation and the machine
                ' is online.
                miInstalledReleaseNotes.Visible = hist.HasDocumentation AndAlso IsOnline()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub miReinstallNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miReinstallNow.Click
        InstallSelectedUpdate(True)
    End Sub


    Private Sub _TrayIcon_BalloonTipClicked(ByVal sender As Object, ByVal e As Misario.Windows.Controls.Animation.AnimatedNotifyIcon.BalloonTipEventArgs) Handles _TrayIcon.BalloonTipClicked
        Try
            'Determine what to do with this arg based on its context...
            If e.Context IsNot Nothing AndAlso TypeOf e.Context Is enumTabs Then
                ' The TypeOf test makes this conversion safe; contexts of any other type are
                ' ignored and the click does nothing.
                Dim enumTab As enumTabs = CInt(e.Context)

                'Jump to the tab;
                ShowMe(enumTab)
            End If

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub _TrayIcon_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _TrayIcon.MouseClick
        Try
            'If no buttons are visible, and the icon is clicked we just show the dialog
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                ' A left click while the form is shown hides it, and Exit Try skips the
                ' state-based tab choice.
                If _IsShown Then
                    HideMe(True)
                    Exit Try
                End If

                'What state are we in..
                Select Case _CurrentState
                    ' New messages have no target tab, so a click in this state shows nothing.
                    Case enumServiceState.NewMessages
                        'We cant do this right now..
                    Case enumServiceState.NewUpdateAvailable, enumServiceState.Installing, enumServiceState.Downloading
                        ' Any update activity, whether pending, downloading or installing, opens
                        ' the Updates tab.
                        ShowMe(enumTabs.Updates)
                    Case enumServiceState.OfflineProblem
                        ShowMe(enumTabs.Enrollment)
                    ' Every other state falls back to the Settings tab.
                    Case Else
                        ShowMe(enumTabs.Settings)
                End Select
            End If

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub


#End Region

#Region " Remote Support "

    Private Sub linkRemoteSupport_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkRemoteSupport.LinkClicked
        Try
            LaunchRemoteSupport()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub linkMinRequirements_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkMinRequirements.LinkClicked
        Try
            LaunchMinRequirements()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

    Private Sub _Manager_UpdateInstalled(ByVal sender As Object, ByVal e As UpdateManager.UpdateManagerInstallEventArgs) Handles _Manager.UpdateInstalled
        UpdateInstalled()
    End Sub

    Private Sub _RefreshComputerWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _RefreshComputerDataWorker.DoWork
        Try
            ' Runs on the worker's background thread; errors are handled here because nothing else
            ' observes them.
            _Manager.RefreshComputerData()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub btnCheckForUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckForUpdates.Click
        Try
            ' Starts downloads directly, unlike the Shift-click on the status icon, which goes
            ' through DownloadUpdates and reports the result.
            _Manager.StartDownloads(True)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#Region " Support Mode "

    Private Sub lblSupportMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSupportMode.Click
        ' Support mode can only be turned off here, and only with Shift held.
        If Control.ModifierKeys = Keys.Shift Then
            SupportModeOnOff(False)
        End If
    End Sub

#End Region

#Region " Hulk Hogan to the rescue "

    Private Sub Label_CharacterClicked(ByVal sender As Object, ByVal e As CharacterDetectingLabel.CharacterClickedEventArgs) Handles LabelProductName.CharacterClicked, LabelDescription.CharacterClicked, lblFaxNumber.CharacterClicked, lblPhoneNumbers.CharacterClicked
        ' Characters clicked on any of the four labels are accumulated in order through AddCode.
        AddCode(e.Character)
    End Sub

    Private Sub tpAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpAbout.Click
        ' Clicking the About tab itself resets the accumulated characters and calls ClearGoodies,
        ' so a sequence must be entered without clicking the tab between characters.
        _Codes.Clear()
        ClearGoodies()
    End Sub

#End Region

    Private Sub btnInstallUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstallUpdates.Click
        InstallAllUpdates()
    End Sub

    Private Sub btnDScore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDScore.Click
        Try
            ' The executable is looked up beside the running assembly rather than in the working
            ' directory.
            Dim DScoreFile As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "DScore.exe")
            If File.Exists(DScoreFile) Then
                ' The path is quoted so directories containing spaces survive, and "Auto" is
                ' passed as its argument.
                Shell("""" & DScoreFile & """ Auto", AppWinStyle.NormalFocus)
            Else
                MsgBox("DScore.exe utility is missing on this machine.", MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Function GetTrayHandle() As IntPtr
        Dim CurrentHandle As IntPtr
        Try
            ' Finds the taskbar window, then its notification-area child; if either call throws,
            ' the error is swallowed and the default IntPtr.Zero is returned.
            Dim handle As IntPtr = FindWindow("Shell_TrayWnd", "")
            CurrentHandle = FindWindowEx(handle, IntPtr.Zero, "TrayNotifyWnd", Nothing)
        Catch
        End Try
        Return CurrentHandle
    End Function

    Public Sub HandleCommand(ByVal cmdArgs() As String) Implements ISingleInstanceForm.HandleCommand
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose, not during finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Finally guarantees the base form is disposed even if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
