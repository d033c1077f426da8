' Drives the main window and tray icon of an update client. Workers and the update manager report
' progress through these methods, and each one moves onto the UI thread with BeginInvoke or Invoke
' before it touches any control. SetStatusIndicators turns a service state into tray and
' status-box icons, animations and tooltip text. It stores that state in _CurrentState, which
' IsOnline later reads. ShowMe and HideMe switch between a sizable taskbar window and a hidden
' tray-only tool window, tracking _IsShown. Installs first pass ValidateManualInstall, then go to
' the manager or to _InstallWorker, and UpdateInstalling and UpdateInstalled bracket each install
' through _IsInstalling.
#Region "Imports Statements"

Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Deployment.Application
Imports System.DirectoryServices
Imports System.Drawing
Imports System.IO
Imports System.Linq

'Misario Namespaces
Imports Misario.BITS
Imports Misario.Utility
Imports Misario.Utility.Crypto
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Net.Http
Imports Misario.Utility.Net.Sockets
Imports Misario.Updates
Imports Misario.Windows.Controls
Imports Misario.Windows.Forms
Imports Misario.Windows.Controls.Animation
Imports Microsoft.Win32
Imports Misario.Utility.Cleanup

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Implements ISingleInstanceForm

#Region "Properties & Fields"

#End Region

#Region "Methods"

#Region "Tray Icon Changes"

    ''' <summary>
    ''' A window handle is forced first because InvokeRequired reports False when no handle exists,
    ''' which would let a worker thread touch controls directly. Off the UI thread the method queues
    ''' itself with BeginInvoke and returns at once, so the caller does not wait for the icons to
    ''' change.
    ''' </summary>
    Private Sub SetStatusIndicators(ByVal status As enumServiceState)
        Try
            'make sure we have a handle
            If Not IsHandleCreated Then CreateHandle()
            If Me.InvokeRequired Then
                Dim d As New SetStatusIndicatorsDelegate(AddressOf SetStatusIndicators)
                Me.BeginInvoke(d, New Object() {status})
                Exit Sub
            End If

            ' A repeated call with the same state does nothing. This also means the download
            ' percentage in the tooltip is refreshed only when the state changes into Downloading,
            ' not on later calls while it stays there.
            If _CurrentState <> status Then
                'make sure this is different
                _CurrentState = status
                ' The tray icon is recreated if it was never made or is hidden, so every branch
                ' below can assume _TrayIcon is set.
                If _TrayIcon Is Nothing OrElse Not _TrayIcon.Visible Then CreateTrayIcon()
                Dim iconsS As List(Of AnimationFrameIcon)
                Dim ti As String = _AppName
                Select Case status
                    Case enumServiceState.Connecting
                        'starting or connecting
                        _TrayIcon.SetIcon(_DisabledIconSmall)
                        pbStatusIcon.SetIcon(_DisabledIconLarge)
                        _TrayIcon.Text = ti & vbNewLine & "Starting..."
                    Case enumServiceState.Downloading
                        'downloading
                        Dim iconsL As New List(Of AnimationFrameImage)
                        iconsS = New List(Of AnimationFrameIcon)
                        ' Downloading builds a ping-pong animation from the N large yellow frames.
                        ' Frame 0 is held 1000 ms, frames 1 to N-2 play forward at 50 ms, then
                        ' frames N-1 down to 0 play back at 50 ms. For N = 4 the sequence is
                        ' 0,1,2,3,2,1,0 before looping. The count comes from the large list, so
                        ' the small list needs at least as many frames.
                        Dim numIcons As Integer = _YellowIconsLarge.Count
                        iconsS.Add(New AnimationFrameIcon(_YellowIconsSmall(0), 1000))
                        iconsL.Add(New AnimationFrameImage(_YellowIconsLarge(0), 1000))
                        For i As Integer = 1 To numIcons - 2
                            iconsS.Add(New AnimationFrameIcon(_YellowIconsSmall(i), 50))
                            iconsL.Add(New AnimationFrameImage(_YellowIconsLarge(i), 50))
                        Next
                        For i As Integer = numIcons - 1 To 0 Step -1
                            iconsS.Add(New AnimationFrameIcon(_YellowIconsSmall(i), 50))
                            iconsL.Add(New AnimationFrameImage(_YellowIconsLarge(i), 50))
                        Next
                        _TrayIcon.SetAnimation(iconsS)
                        pbStatusIcon.SetAnimation(iconsL)
                        _TrayIcon.Text = ti & vbNewLine & "Downloading updates (" & _PercentComplete.ToString & "%)..."

                    Case enumServiceState.Installing
                        'installing
                        Dim iconsL As New List(Of AnimationFrameImage)
                        iconsS = New List(Of AnimationFrameIcon)
                        ' Installing plays the blue frames backward from N-1 to 0, then forward
                        ' from 0 to N-2, all at 50 ms. For N = 4 that is 3,2,1,0,0,1,2, so frame 0
                        ' shows twice in a row and the loop wraps from 2 back to 3 smoothly.
                        Dim numIcons As Integer = _BlueIconsLarge.Count
                        For i As Integer = numIcons - 1 To 0 Step -1
                            iconsS.Add(New AnimationFrameIcon(_BlueIconsSmall(i), 50))
                            iconsL.Add(New AnimationFrameImage(_BlueIconsLarge(i), 50))

                        Next
                        For i As Integer = 0 To numIcons - 2
                            iconsS.Add(New AnimationFrameIcon(_BlueIconsSmall(i), 50))
                            iconsL.Add(New AnimationFrameImage(_BlueIconsLarge(i), 50))

                        Next
                        _TrayIcon.SetAnimation(iconsS)
                        pbStatusIcon.SetAnimation(iconsL)
                        _TrayIcon.Text = ti & vbNewLine & "Installing..."
                    Case enumServiceState.Offline
                        'offline
                        _TrayIcon.SetIcon(_OfflineIconSmall)
                        pbStatusIcon.SetIcon(_OfflineIconLarge)
                        _TrayIcon.Text = ti & vbNewLine & "Offline"

                    Case enumServiceState.Blacklisted
                        'disabled
                        _TrayIcon.SetIcon(_DisabledIconSmall)
                        pbStatusIcon.SetIcon(_DisabledIconLarge)
                        _TrayIcon.Text = ti & vbNewLine & "Disabled"

                    Case enumServiceState.OfflineProblem
                        'attention
                        Dim iconsL As New List(Of AnimationFrameImage)
                        iconsS = New List(Of AnimationFrameIcon)
                        ' Attention alternates two red frames every 250 ms. This case and the
                        ' green one index frames 0 and 1 directly, so each of those lists needs at
                        ' least two entries.
                        iconsS.Add(New AnimationFrameIcon(_RedIconsSmall(0), 250))
                        iconsS.Add(New AnimationFrameIcon(_RedIconsSmall(1), 250))
                        iconsL.Add(New AnimationFrameImage(_RedIconsLarge(0), 250))
                        iconsL.Add(New AnimationFrameImage(_RedIconsLarge(1), 250))
                        _TrayIcon.SetAnimation(iconsS)
                        pbStatusIcon.SetAnimation(iconsL)
                        _TrayIcon.Text = ti & vbNewLine & "Attention needed"

                    Case enumServiceState.NewUpdateAvailable
                        'update ready
                        Dim iconsL As New List(Of AnimationFrameImage)
                        iconsS = New List(Of AnimationFrameIcon)
                        ' Update-ready is a slow blink: the first green frame is held 2 seconds
                        ' and the second 1 second.
                        iconsS.Add(New AnimationFrameIcon(_GreenIconsSmall(0), 2000))
                        iconsS.Add(New AnimationFrameIcon(_GreenIconsSmall(1), 1000))
                        iconsL.Add(New AnimationFrameImage(_GreenIconsLarge(0), 2000))
                        iconsL.Add(New AnimationFrameImage(_GreenIconsLarge(1), 1000))
                        _TrayIcon.SetAnimation(iconsS)
                        pbStatusIcon.SetAnimation(iconsL)
                        ' The singular wording is used only for exactly one; zero or any other
                        ' count gets the plural sentence.
                        If _ReadyToInstallCount = 1 Then
                            _TrayIcon.Text = ti & vbNewLine & "1 new update is ready to install"
                        Else
                            _TrayIcon.Text = ti & vbNewLine & _ReadyToInstallCount.ToString & " new updates are ready to install"
                        End If

                    Case enumServiceState.NewMessages
                        _TrayIcon.SetIcon(_NewMessageIconSmall)
                        pbStatusIcon.SetIcon(_NewMessageIconLarge)
                        ' Same count wording as the ready-to-install text: only a count of exactly
                        ' 1 reads as a single message.
                        If _NewMessageCount = 1 Then
                            _TrayIcon.Text = ti & vbNewLine & "1 new message from Misario"
                        Else

                            _TrayIcon.Text = ti & vbNewLine & _NewMessageCount.ToString & " new messages from Misario"


                        End If

                    Case enumServiceState.Normal 'normal
                        _TrayIcon.SetIcon(_NormalIconSmall)
                        pbStatusIcon.SetIcon(_NormalIconLarge)
                        _TrayIcon.Text = ti & vbNewLine & "Waiting for new updates"
                End Select

            End If
        Catch ex As Exception
            ' Errors go to the shared handler instead of being rethrown, so a failed icon change
            ' never propagates back to whatever reported the state.
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same handle-then-marshal pattern as SetStatusIndicators, but changes only the
    ''' status label. There is no check for repeated text.
    ''' </summary>
    Private Sub SetStatusMsg(ByVal msg As String)
        Try
            'make sure we have a handle
            If Not IsHandleCreated Then CreateHandle()
            If Me.InvokeRequired Then
                Dim d As New SetStatusMsgDelegate(AddressOf SetStatusMsg)
                Me.BeginInvoke(d, New Object() {msg})
                Exit Sub
            End If
            lblStatus.Text = msg
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

#Region "Form Visibility"
    ''' <summary>
    ''' Brings the window up on the given tab. The enum value is cast straight to a tab index, so
    ''' the order of enumTabs must match the page order of tabMain. After showing, it queries the
    ''' manager and may raise a blocking message box, so a UI-thread caller waits until the user
    ''' dismisses it.
    ''' </summary>
    Friend Sub ShowMe(ByVal tab As enumTabs)
        Try
            'make sure we have a handle!
            If Not IsHandleCreated Then CreateHandle()

            If Me.InvokeRequired Then
                Dim d As New ShowMeDelegate(AddressOf ShowMe)
                Me.BeginInvoke(d, New Object() {tab})
                Exit Sub
            End If
            Me.SuspendLayout()
            tabMain.SelectedIndex = CInt(tab)
            Me.Show()
            ' A minimized window is restored to Normal. Otherwise it is only raised, so a
            ' maximized window keeps its size.
            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = FormWindowState.Normal
            Else
                Me.BringToFront()
            End If
            Me.Activate()

            ' Reverses HideMe's tool-window border and taskbar removal.
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            Me.ShowInTaskbar = True
            Me.ResumeLayout()
            _IsShown = True
            ' The zoom from the tray area to the window is purely visual, so any failure is
            ' swallowed. The effect is skipped when no tray window handle is found.
            Try
                Dim sysTrayPos As Rectangle
                Dim formPos As Rectangle
                Dim hSysTray As IntPtr = GetTrayHandle()
                If Not hSysTray.Equals(IntPtr.Zero) Then
                    GetWindowRect(hSysTray, sysTrayPos)
                    GetWindowRect(Me.Handle, formPos)
                    DrawAnimatedRects(Me.Handle, IDANI_CAPTION, sysTrayPos, formPos)
                End If
            Catch ex As Exception
                'ignore
            Finally
            End Try
            ' The status from GetStatus(True) selects one message per problem state. Any state not
            ' listed, including a healthy one, shows nothing.
            Select Case _Manager.GetStatus(True)
                Case enumUpdateManagerStatus.ConfigurationFileInaccessible
                    MsgBox("The " & _AppName & " cannot access a required configuration file at the path " & _Manager.ConfigurationFilePath & ".  Please ensure the path and file both exist and are accessible from this computer.  The application must be restarted once this issue is corrected.", MsgBoxStyle.Critical, _AppName)
                Case enumUpdateManagerStatus.NotEnrolled
                    MsgBox("The " & _AppName & " has not been properly enrolled or your enrollment information cannot be verified.", MsgBoxStyle.Exclamation, _AppName)
                Case enumUpdateManagerStatus.InvalidSecurityToken
                    MsgBox("The " & _AppName & " has not been properly enrolled or your installation contains an invalid security token.  Please contact Support for assistance.", MsgBoxStyle.Exclamation, _AppName)
                Case enumUpdateManagerStatus.NotEnrolledNoInternet
                    MsgBox("The " & _AppName & " has not been properly enrolled, your installation contains an invalid security token, or your enrollment information cannot be verified.  To fix this issue, the " & _AppName & " must connect to the internet, but is currently having difficulty doing so on this computer.  Please verify that you have an active and working internet connection.", MsgBoxStyle.Exclamation, _AppName)
                Case enumUpdateManagerStatus.CustomerDataUnavailable
                    MsgBox("The " & _AppName & " is not able to retrieve data critical for proper function.  Please contact support for assistance with this issue.", MsgBoxStyle.Exclamation, _AppName)
                Case enumUpdateManagerStatus.CustomerDataUnavailableNoInternet
                    MsgBox("The " & _AppName & " must connect to the internet, but is currently having difficulty doing so on this computer.  Please verify that you have an active and working internet connection.", MsgBoxStyle.Exclamation, _AppName)
                Case enumUpdateManagerStatus.InvalidEnrollment
                    MsgBox("The " & _AppName & " has detected invalid enrollment information on this system.  Please contact support for assistance with this issue.", MsgBoxStyle.Critical, _AppName)
            End Select

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reverses ShowMe: it animates the window down toward the tray, turns it into a tool window
    ''' kept off the taskbar, and hides it. The Static flag limits the balloon tip to one showing
    ''' per process. A call with bShowTip False leaves the flag unset, so a later call can still
    ''' show the tip.
    ''' </summary>
    Friend Sub HideMe(Optional ByVal bShowTip As Boolean = True)
        Try
            Static bTrayTipShown As Boolean = False
            Try
                Dim sysTrayPos As Rectangle
                Dim formPos As Rectangle
                Dim hSysTray As IntPtr = GetTrayHandle()
                If Not hSysTray.Equals(IntPtr.Zero) Then
                    GetWindowRect(hSysTray, sysTrayPos)
                    GetWindowRect(Me.Handle, formPos)
                    DrawAnimatedRects(Me.Handle, IDANI_CAPTION, formPos, sysTrayPos)
                End If
            Catch

            End Try
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            Me.ShowInTaskbar = False
            Me.Hide()
            If Not bTrayTipShown Then
                If bShowTip Then
                    ShowTrayMessage("The application has been minimized to your system tray.  Right-click the blue Misario icon for more options.", Nothing)
                    bTrayTipShown = True
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        ' _IsShown is cleared outside the Try, so it is reset even when hiding throws.
        _IsShown = False
    End Sub
#End Region

#Region "Message Tips"
    Private Sub ShowTrayMessage(ByVal text As String, Optional ByVal ctx As Object = Nothing)
        Try
            ' The balloon is requested for 5000 ms and ctx is passed along with it. If _TrayIcon
            ' is Nothing, the call ends in the exception handler and nothing is shown.
            _TrayIcon.ShowBalloonTip(5000, _AppName, text, ToolTipIcon.Info, ctx)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
#End Region

#Region "Settings"
    ''' <summary>
    ''' Enables Apply when a setting changes. BeginInvoke lets any thread report the change.
    ''' </summary>
    Private Sub SettingsChangedLocal()
        Try
            If Me.IsHandleCreated = False Then CreateHandle()
            If Me.InvokeRequired Then
                Dim d As New SettingsChangedDelegate(AddressOf SettingsChangedLocal)
                Me.BeginInvoke(d)
                Exit Sub
            End If
            btnApply.Enabled = True
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps only the string from CreateHashString, built from the fixed name "administrator" and
    ''' the entered text. An empty entry clears the value to an empty string instead of hashing it,
    ''' and cancelling the dialog changes nothing.
    ''' </summary>
    Private Sub SetAdminPassword()
        Try
            Dim frm As New frmPassword
            Dim pwd As String = ""
            If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                If Len(frm.Password) = 0 Then
                    pwd = ""
                Else
                    pwd = CryptoHelpers.CreateHashString("administrator", frm.Password)
                End If
                ' Apply is enabled only when the stored value actually changes, so re-entering the
                ' same password leaves the settings untouched.
                If pwd <> _NewAdminPasswordHash Then
                    _NewAdminPasswordHash = pwd
                    SettingsChangedLocal()
                End If
            End If
            frm.Dispose()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
#End Region

#Region "Updates & Cleanup"
    ''' <summary>
    ''' Returns True when no install password hash is configured. Otherwise the user must pass
    ''' frmPasswordPrompt, which receives the stored hash and the fixed user "manualinstall" to
    ''' check against. Cancelling shows a warning and returns False. If anything throws, the Catch
    ''' falls through and the function returns Boolean's default, False, so no install proceeds.
    ''' </summary>
    Private Function ValidateManualInstall() As Boolean
        Try
            Dim bOK As Boolean = True
            If Len(_DatabaseSettings.ManualPasswordHash) > 0 Then
                'ask the user for the password before installing
                Dim frm As New frmPasswordPrompt

                frm.Prompt = "Please enter your current Install Password."
                frm.PasswordHashToMatch = _DatabaseSettings.ManualPasswordHash
                frm.User = "manualinstall"
                If frm.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
                    bOK = False
                    MsgBox("You will not be able to install any updates until a valid password is entered.", MsgBoxStyle.Exclamation, _AppName)
                End If
                frm.Dispose()
            End If
            Return bOK
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Locks the pending-updates side of the history split container. Unlike the other marshalling
    ''' helpers it uses synchronous Invoke, so the caller waits until the panel is actually
    ''' disabled.
    ''' </summary>
    Private Sub DisablePendingUpdatesUI()
        Try
            If Me.splitconHistory.InvokeRequired Then
                Dim d As New PendingUpdatesUIDelegate(AddressOf DisablePendingUpdatesUI)
                splitconHistory.Invoke(d)
                Exit Sub
            End If
            With Me.splitconHistory.Panel1
                .Enabled = False
            End With
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub EnablePendingUpdatesUI()
        Try
            If Me.splitconHistory.InvokeRequired Then
                Dim d As New PendingUpdatesUIDelegate(AddressOf EnablePendingUpdatesUI)
                splitconHistory.Invoke(d)
                Exit Sub
            End If
            With Me.splitconHistory.Panel1
                .Enabled = True
            End With
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the caller's thread. The panel is disabled, InstallUpdates is called with the
    ''' support or normal manual type, and the panel is re-enabled afterwards. The re-enable sits
    ''' after the Try, so it also runs when validation fails or the install throws.
    ''' </summary>
    Private Sub InstallAllUpdates()
        Try
            'make sure we can/may install updates
            If ValidateManualInstall() Then
                Me.DisablePendingUpdatesUI()
                If Globals.SupportMode Then
                    _Manager.InstallUpdates(enumInstallType.Manual_Support)
                Else
                    _Manager.InstallUpdates(enumInstallType.Manual)
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Me.EnablePendingUpdatesUI()
    End Sub
    Private Sub InstallSingleUpdate(ByVal hi As UpdateHistoryItem)
        Try

            ' Ignored when no item is given, the password check fails, or _InstallWorker is
            ' already busy; otherwise the item becomes the worker's argument. Because of the order
            ' of the tests, a Nothing item never triggers the password prompt.
            If Not hi Is Nothing AndAlso ValidateManualInstall() AndAlso _InstallWorker.IsBusy = False Then
                _InstallWorker.RunWorkerAsync(hi)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' bReinstall picks the source list: update history for a reinstall, the ready-to-install list
    ''' otherwise. Only the first selected item's Tag is used, and it must hold an UpdateHistoryItem
    ''' or CType throws into the handler.
    ''' </summary>
    Private Sub InstallSelectedUpdate(ByVal bReinstall As Boolean)
        Try
            Dim hi As UpdateHistoryItem = Nothing
            If bReinstall Then
                If lvUpdateHistory.SelectedItems.Count > 0 Then
                    hi = CType(lvUpdateHistory.SelectedItems(0).Tag, UpdateHistoryItem)
                End If
            Else
                If lvReadyToInstall.SelectedItems.Count > 0 Then
                    hi = CType(lvReadyToInstall.SelectedItems(0).Tag, UpdateHistoryItem)
                End If
            End If

            InstallSingleUpdate(hi)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub BeginRefreshComputerData()
        Try
            ' If a refresh is already running, the new request is dropped rather than queued.
            If Me._RefreshComputerDataWorker.IsBusy = False Then
                _RefreshComputerDataWorker.RunWorkerAsync()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The post-install refresh runs only while _IsInstalling is True. A completion signal without
    ''' a matching UpdateInstalling just leaves the flag False.
    ''' </summary>
    Private Sub UpdateInstalled()
        If _IsInstalling Then
            Try
                'make sure we have a handle
                If IsHandleCreated = False Then CreateHandle()
                If Me.InvokeRequired Then
                    Dim d As New UpdateInstalledDelegate(AddressOf UpdateInstalled)
                    Me.BeginInvoke(d)
                    Exit Sub
                End If
                'reenable ready to install list
                lvReadyToInstall.Enabled = True
                ' Status and history are reloaded first, then the installer and reminder tasks are
                ' rescheduled, and finally a background computer-data refresh is started.
                SetStatus()
                LoadHistory()
                ScheduleInstallerTask()
                ScheduleInstallerReminderTask()
                BeginRefreshComputerData()
            Catch ex As Exception
                ExceptionHandler.HandleException(ex)
            End Try
        End If
        ' Exit Sub in the marshalling branch skips this line. The flag is therefore cleared only
        ' on the UI thread after the refresh, or immediately when no install was marked.
        _IsInstalling = False
    End Sub
    ''' <summary>
    ''' Marks an install as started on the UI thread. It locks the ready list and sets _IsInstalling
    ''' before SetStatus, so SetStatus sees the new flag, then shows the update description in the
    ''' status label.
    ''' </summary>
    Private Sub UpdateInstalling(ByVal sUpdateDescription As String)
        Try
            'make sure we have a handle
            If IsHandleCreated = False Then CreateHandle()
            If Me.InvokeRequired Then
                Dim d As New UpdateInstallingDelegate(AddressOf UpdateInstalling)
                Me.BeginInvoke(d, New Object() {sUpdateDescription})
                Exit Sub
            End If

            'disable change to ready to install list
            lvReadyToInstall.Enabled = False
            _IsInstalling = True
            SetStatus()
            SetStatusMsg("Installing " & sUpdateDescription & "...")
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
#End Region

#Region "Command Args"
    ''' <summary>
    ''' Each argument is uppercased and trimmed before matching, so switches are case-insensitive.
    ''' For example, "/show: history" becomes "/SHOW: HISTORY" and splits into "/SHOW" and "
    ''' HISTORY"; the trimmed "HISTORY" then opens the Updates tab. MESSAGES matches but does
    ''' nothing, and unknown tab names are ignored.
    ''' </summary>
    Public Sub HandleCommandArgs(ByVal args As List(Of String), Optional ByVal bCrossProcess As Boolean = False)
        Try
            If args Is Nothing Then Exit Sub

            For Each s As String In args
                s = s.ToUpper().Trim()
                If s.StartsWith("/SHOW:") Then
                    Dim args2 As String() = s.Split(":"c)
                    If args2.Length > 1 Then
                        Select Case args2(1).Trim()
                            Case "SETTINGS"
                                Me.ShowMe(enumTabs.Settings)
                            Case "ENROLLMENT"
                                Me.ShowMe(enumTabs.Enrollment)
                            Case "HISTORY"
                                Me.ShowMe(enumTabs.Updates)
                            Case "MESSAGES"
                            Case "ABOUT"
                                Me.ShowMe(enumTabs.About)
                        End Select
                    End If
                ElseIf s.StartsWith("/ENROLL") Then
                    ' The enrollment reset and the forced refresh run only when bCrossProcess is
                    ' True; otherwise these switches are skipped silently.
                    If bCrossProcess Then
                        _Manager.ClearEnrollment()
                        _Manager.LaunchEnrollmentWizard()
                    End If
                ElseIf s.StartsWith("/FORCEREFRESH") Then
                    If bCrossProcess Then
                        Startup(True)
                    End If
                ElseIf s.StartsWith("/SUPPORTTEST") OrElse s.StartsWith("/SUPPORT") Then
                    LaunchSupportDiagnostics()
                End If
            Next
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

#Region "Release Notes"
    ''' <summary>
    ''' A status window stays up while the manager downloads the notes, and the Finally always
    ''' clears it. Returns True only when non-empty notes were fetched and handed to the browser
    ''' form. Empty notes show a message and, like an exception, return the default False.
    ''' </summary>
    Private Function ViewReleaseNotes(ByVal hi As UpdateHistoryItem) As Boolean

        Try

            frmStatusNonChild.SetStatusChild(True, "Downloading release notes...please wait (this may take a few minutes).", 0.0F, True, True)
            Dim mhtml As String = _Manager.GetReleaseNotesForUpdate(hi)
            If Len(mhtml) > 0 Then
                OpenReleaseNotesBrowser(hi, mhtml)
                Return True
            Else
                MsgBox("There was a problem getting the release notes for this update.  We apologize for any inconvenience.", MsgBoxStyle.Exclamation, "View Release Notes")
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        Finally
            frmStatusNonChild.SetStatusChild(False, "", 0.0F, True, True)
        End Try

    End Function
    ''' <summary>
    ''' The browser form is shown modeless only if LoadForm accepts the content. Otherwise it is
    ''' disposed at once, so no hidden form is left behind.
    ''' </summary>
    Private Sub OpenReleaseNotesBrowser(ByVal hi As UpdateHistoryItem, ByVal mhtml As String)
        Try
            Dim frmRelease As New frmReleaseNotesBrowser
            If frmRelease.LoadForm(hi, mhtml) Then
                frmRelease.Show()
            Else
                frmRelease.Dispose()
                frmRelease = Nothing
            End If

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
#End Region

#Region "Online Status"
    ''' <summary>
    ''' Online means any state except Connecting, Offline and OfflineProblem, so Blacklisted,
    ''' NewMessages and the other states all count as online. The result reflects the last state
    ''' SetStatusIndicators stored, not a live network check.
    ''' </summary>
    Private Function IsOnline() As Boolean
        'returns the online status
        Return _
            _CurrentState <> enumServiceState.Connecting _
            AndAlso _CurrentState <> enumServiceState.Offline _
            AndAlso _CurrentState <> enumServiceState.OfflineProblem

    End Function
#End Region


#End Region

End Class
