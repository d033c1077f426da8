' Builds the main window's startup state and a set of hidden extras. The constructor calls
' SetupForm, which forces the window handle, loads the status and menu icons from resources, fills
' the About text and starts the download and notification timers. It then creates the
' UpdateManager: a blacklisted client stops there, while any other schedules its refresh tasks and
' wires the menu images before clearing the loading flag. AddCode keeps a rolling buffer of typed
' characters and starts a visual or sound effect when the buffer matches the clock or a stored
' hash, tearing down the previous effect first through ClearGoodies. WndProc lets subscribers
' intercept window messages, and CreateTrayIcon rebuilds the tray icon on the UI thread.
Imports System.Threading
Imports System.Reflection
Imports System.IO
Imports System.Resources
Imports System.Timers
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Imports Misario.Utility
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Sound
Imports Misario.Utility.Logging
Imports Misario.Utility.Net
Imports Misario.Utility.Threading
Imports Misario.Utility.Timing
Imports Misario.Utility.Data
Imports Misario.Utility.Graphics
Imports Misario.Utility.Reflection
Imports Misario.Utility.TimerTasks
Imports Misario.Utility.Crypto
Imports Misario.BITS
Imports Misario.Windows
Imports Misario.Windows.SingleInstancing
Imports Misario.Windows.System
Imports Misario.Windows.Controls.Animation
Imports Misario.Windows.Controls
Imports Misario.Updates

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Implements ISingleInstanceForm


#Region " Private Member Declarations "

    ''' <summary>
    ''' Small and extra-large status icon sets for each colour, filled once by SetupForm: two icons
    ''' each for green and red, and six each for yellow and blue.
    ''' </summary>
    Private _GreenIconsSmall As New List(Of Icon)
    Private _YellowIconsSmall As New List(Of Icon)
    Private _BlueIconsSmall As New List(Of Icon)
    Private _RedIconsSmall As New List(Of Icon)
    Private _GreenIconsLarge As New List(Of Icon)
    Private _YellowIconsLarge As New List(Of Icon)
    Private _BlueIconsLarge As New List(Of Icon)
    Private _RedIconsLarge As New List(Of Icon)

    Private _IsShown As Boolean = False
    Private _IsDownloading As Boolean = False
    Private _DownloadingProductName As String = ""
    Private _IsInstalling As Boolean = False
    Private _CurrentState As enumServiceState = enumServiceState.Unknown
    Private _AppName As String = My.Application.Info.ProductName
    ''' <summary>
    ''' Cleared only at the end of SetupForm's non-blacklisted branch, so it stays True for a
    ''' blacklisted client or when setup throws; IsLoading reads it.
    ''' </summary>
    Private _IsLoading As Boolean = True
    Private _PercentComplete As Integer = 0
    Private _RegistrationChecked As Boolean = False
    Private _NewAdminPasswordHash As String = ""
    Private _PastDueInstallerTaskHandled As Boolean = False
    Private _PastDueInstallerReminderTaskHandled As Boolean = False
    Private _ReadyToInstallNotificationShown As Boolean = False
    ''' <summary>
    ''' Ticks every 5000 ms and repeats; SetupForm routes its Elapsed events to the UI thread.
    ''' </summary>
    Private WithEvents _TimerTaskBarNotifications As New Timers.Timer(5000)
    ''' <summary>
    ''' Receives the short messages that AddCode's effects announce.
    ''' </summary>
    Private _TaskBarNotificationQueue As New Queue(Of TaskBarNotification)
    ''' <summary>
    ''' Starts at the NullDate() value rather than a real time.
    ''' </summary>
    Private _SettingsLastUpdated As Date = NullDate()
    Private _IsOnline As Boolean = False
    Private _ReadyToInstallCount As Integer = 0
    Private _NewMessageCount As Integer = 0
    Private WithEvents _Diag As frmSupportTest
    ''' <summary>
    ''' 300000 ms is five minutes; SetupForm makes this timer one-shot and leaves it stopped.
    ''' </summary>
    Private WithEvents _SupportModeTimer As New Timers.Timer(300000)
    ''' <summary>
    ''' SetupForm's non-blacklisted branch replaces this with a fresh list before binding it to the
    ''' tabs, menus and buttons.
    ''' </summary>
    Private _MenuImageList As New ImageList
    Private _IsInstallPromptOpen As Boolean = False

#Region " IM the Console"
    ''' <summary>
    ''' Rolling buffer of the last ten characters passed to AddCode, stored upper-cased.
    ''' </summary>
    Private _Codes As New List(Of Char)
    ''' <summary>
    ''' Per-letter labels created by the exploding-title effect; ClearGoodies removes and disposes
    ''' them.
    ''' </summary>
    Private _Labels As New List(Of Label)
    ''' <summary>
    ''' Times the setup phases; SetupForm logs the elapsed seconds after each phase and calls Start
    ''' again.
    ''' </summary>
    Private _sw As New Misario.Utility.StopWatch()
    Private _CurrentHistory As New List(Of UpdateHistoryItem)
#End Region

    ''' <summary>
    ''' Set when UpdateManager reports blacklisting; SetupForm then skips the rest of its startup.
    ''' </summary>
    Private _Blacklisted As Boolean = False

#End Region

#Region " New "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        DebugEvent("SetupForm")
        ' Runs after InitializeComponent because SetupForm configures designer-created controls
        ' such as tabMain, the menus and the buttons.
        SetupForm()

    End Sub

#End Region

#Region " Public Properties "

    Public ReadOnly Property IsLoading() As Boolean
        Get
            ' True while this form's own setup is unfinished or while the install settings control
            ' is still loading.
            Return _IsLoading OrElse _InstallSettingsCtl.IsLoading
        End Get
    End Property

#End Region

#Region " ISingleInstanceForm Implementation "

    ''' <summary>
    ''' Shadows Form.Handle so the interface member can be implemented; it returns the same base
    ''' handle.
    ''' </summary>
    Public Shadows ReadOnly Property Handle() As IntPtr Implements ISingleInstanceForm.Handle
        Get
            Return MyBase.Handle
        End Get
    End Property

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Subscribers to WndProc2 see each message first and can set the flag to take it over.
        ' Only unhandled messages reach default form processing, so a handler that sets the flag
        ' must do all the work for that message.
        Dim tmpHandled As Boolean = False
        RaiseEvent WndProc2(m, tmpHandled)
        If (Not tmpHandled) Then MyBase.WndProc(m)
    End Sub

#End Region

#Region " Setup "

    Private Sub LoadLogoImage()
        Try

            ' A failure to load the logo goes to the shared handler and does not stop SetupForm.
            Me.pbMisarioLogo.SetImage(GetBitmapResource("MisarioLogo.jpg", GetType(frmMain)))

        Catch ex As Exception

            Exceptions.ExceptionHandler.HandleException(ex)

        End Try

    End Sub

    Private Sub SetupForm()
        Try

            ' Forcing the handle lets Invoke, InvokeRequired and the timer's SynchronizingObject
            ' target the form before it is first shown.
            If (Not IsHandleCreated) Then CreateHandle()

            _sw.Start()

            DebugEvent("New Misario.Updates.INISettings")

            Dim kSmall As MultiIcon.enumIconSizes = MultiIcon.enumIconSizes.Small
            Dim kBig As MultiIcon.enumIconSizes = MultiIcon.enumIconSizes.ExtraLarge
            ' All icon lookups below are keyed to the ctlCustomerInfo type.
            Dim ResourceType As Type = GetType(ctlCustomerInfo)

            DebugEvent("EnableDisableSettingsUI")
            EnableDisableSettingsUI()
            Me.KeyPreview = True
            btnApply.Enabled = False

            ' Load up the icons
            DebugEvent("Load Status Icons")
            ' The normal and offline tray icons both use the Red06 image, while the window icon
            ' uses the separate normal image.
            _NormalIconSmall = GetIconFromResource("Red06", kSmall, ResourceType)
            _NormalIconLarge = GetIconFromResource("Red06", kBig, ResourceType)
            Me.Icon = GetIconFromResource("normal", kSmall, ResourceType)
            _DisabledIconSmall = GetIconFromResource("disabled", kSmall, ResourceType)
            _DisabledIconLarge = GetIconFromResource("disabled", kBig, ResourceType)
            _NewMessageIconSmall = GetIconFromResource("newmessage", kSmall, ResourceType)
            _NewMessageIconLarge = GetIconFromResource("newmessage", kBig, ResourceType)
            _OfflineIconSmall = GetIconFromResource("Red06", kSmall, ResourceType)
            _OfflineIconLarge = GetIconFromResource("Red06", kBig, ResourceType)
            Me._GreenIconsSmall.Add(GetIconFromResource("Green01b", kSmall, ResourceType))
            Me._GreenIconsSmall.Add(GetIconFromResource("Green06", kSmall, ResourceType))
            Me._GreenIconsLarge.Add(GetIconFromResource("Green01", kBig, ResourceType))
            Me._GreenIconsLarge.Add(GetIconFromResource("Green06", kBig, ResourceType))
            Me._RedIconsSmall.Add(GetIconFromResource("Red01b", kSmall, ResourceType))
            Me._RedIconsSmall.Add(GetIconFromResource("Red06", kSmall, ResourceType))
            Me._RedIconsLarge.Add(GetIconFromResource("Red01", kBig, ResourceType))
            Me._RedIconsLarge.Add(GetIconFromResource("Red06", kBig, ResourceType))

            ' Builds the names Yellow01 to Yellow06 and Blue01 to Blue06, so each of these lists
            ' holds six icons in that order, with small and large kept in step.
            For i As Integer = 1 To 6
                Me._YellowIconsSmall.Add(GetIconFromResource("Yellow0" & i.ToString(), kSmall, ResourceType))
                Me._YellowIconsLarge.Add(GetIconFromResource("Yellow0" & i.ToString(), kBig, ResourceType))
            Next

            For i As Integer = 1 To 6
                Me._BlueIconsSmall.Add(GetIconFromResource("Blue0" & i.ToString(), kSmall, ResourceType))
                Me._BlueIconsLarge.Add(GetIconFromResource("Blue0" & i.ToString(), kBig, ResourceType))
            Next

            DebugEvent("LoadLogoImage")
            LoadLogoImage()
            ' The history split's first panel starts collapsed, and customer info is shown
            ' read-only.
            Me.splitconHistory.Panel1Collapsed = True
            Me._CustomerInfoCtl.ReadOnly = True

            ' Load up the product information
            Dim tmpCompanyName As String = ""

            If (My.Application.Info.Title <> "") Then
                tmpCompanyName = My.Application.Info.Title
            Else
                tmpCompanyName = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
            End If

            Me.LabelProductName.Text = vbNewLine & _AppName

            Me.LabelDescription.Text = vbNewLine & String.Format("Version {0}", My.Application.Info.Version.ToString()) & _
                        vbNewLine & vbNewLine & _
                        My.Application.Info.Copyright & _
                        vbNewLine & vbNewLine & My.Application.Info.Description


            ' The support-mode timer is made one-shot and stopped here; SupportModeOnOff then
            ' applies the current SupportMode setting.
            _SupportModeTimer.AutoReset = False
            _SupportModeTimer.Stop()
            ' The download timer repeats and is started before the UpdateManager exists.
            _DownloadTimer.AutoReset = True
            _DownloadTimer.Start()
            _TimerTaskBarNotifications.AutoReset = True
            ' Balloons are shown from the UI thread: under Mono a balloon opened on the timer's
            ' thread is never drawn or closed, and it covers the tray icon.
            _TimerTaskBarNotifications.SynchronizingObject = Me
            _TimerTaskBarNotifications.Start()

            DebugEvent("SupportModeOnOff")
            SupportModeOnOff(SupportMode)

            ' Logs the seconds spent on the first phase, then calls Start again to time the next
            ' one.
            DebugEvent("1) " & _sw.ElapsedTime(Misario.Utility.StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")
            _sw.Start()

            DebugEvent("New UpdateManager")
            ' Create a new Update Manager
            _Manager = New UpdateManager()

            DebugEvent("SetStatusIndicators")
            ' The indicators show Connecting before the blacklist check, so a blacklisted client
            ' moves from Connecting to whatever SetStatus shows.
            SetStatusIndicators(enumServiceState.Connecting)
            DebugEvent("Check for Blacklisting")

            ' A blacklisted client gets only a status refresh: no scheduled tasks, no manager on
            ' the customer info control, no menu images, and _IsLoading stays True.
            If _Manager.IsBlacklisted() Then
                _Blacklisted = True

                DebugEvent("Client is currently BLACKLISTED")
                SetStatus()

            Else
                DebugEvent("ScheduleConsoleRefreshTask")
                ScheduleConsoleRefreshTask()
                DebugEvent("ScheduleLicenseRefreshTask")
                ScheduleLicenseRefreshTask(2)
                DebugEvent("ScheduleCheckMessagesTask")

                Me._CustomerInfoCtl.Manager = _Manager

                ' The image indexes assigned below come from enumMenuImages, so the order of these
                ' Add calls (settings, update, message, enrollment, normal, option, delete,
                ' stopwatch) must line up with those values.
                _MenuImageList = New ImageList
                tabMain.ImageList = _MenuImageList
                _MenuImageList.ColorDepth = ColorDepth.Depth32Bit
                _MenuImageList.ImageSize = New Size(16, 16)

                _MenuImageList.Images.Add(GetIconFromResource("settings", kSmall, ResourceType))
                _MenuImageList.Images.Add(GetIconFromResource("update", kSmall, ResourceType))

                _MenuImageList.Images.Add(GetIconFromResource("message", kSmall, ResourceType))
                _MenuImageList.Images.Add(GetIconFromResource("enrollment", kSmall, ResourceType))
                _MenuImageList.Images.Add(GetIconFromResource("normal", kSmall, ResourceType))
                _MenuImageList.Images.Add(GetIconFromResource("option", kSmall, ResourceType))
                _MenuImageList.Images.Add(GetIconFromResource("delete", kSmall, ResourceType))
                _MenuImageList.Images.Add(GetIconFromResource("stopwatch", kSmall, ResourceType))

                ' tpUpdates and mnuUpdates share one image, as do mnuExit and mnuExitAndRestart.
                tpSettings.ImageIndex = enumMenuImages.Settings
                tpUpdates.ImageIndex = enumMenuImages.Update
                tpRegistration.ImageIndex = enumMenuImages.Enrollment
                tpAbout.ImageIndex = enumMenuImages.About
                ctxTrayIcon.ImageList = _MenuImageList

                mnuSettings.ImageIndex = enumMenuImages.Settings
                mnuUpdates.ImageIndex = enumMenuImages.Update
                mnuAbout.ImageIndex = enumMenuImages.About
                mnuDiagnostics.ImageIndex = enumMenuImages.Diagnostics
                mnuExit.ImageIndex = enumMenuImages.ExitProgram
                mnuExitAndRestart.ImageIndex = enumMenuImages.ExitProgram
                ' Both buttons draw their icon at the middle left, beside the text.
                btnSupportTest.ImageList = _MenuImageList
                btnSupportTest.ImageIndex = enumMenuImages.Diagnostics
                btnSupportTest.ImageAlign = ContentAlignment.MiddleLeft
                btnDScore.ImageList = _MenuImageList
                btnDScore.ImageIndex = enumMenuImages.DScore
                btnDScore.ImageAlign = ContentAlignment.MiddleLeft

                _IsLoading = False
                DebugEvent("2) " & _sw.ElapsedTime(Misario.Utility.StopWatch.enumElapsedTimePeriod.Seconds).ToString() & "s")
                _sw.Start()
            End If
        Catch ex As Exception
            ' The full exception text is logged before the shared handler runs; every step after
            ' the failure is skipped and _IsLoading remains True.
            DebugEvent("SetupForm|Exception: " & ex.ToString)
            ExceptionHandler.HandleException(ex)

        End Try

    End Sub

#End Region

#Region " Sounds and Things "

    Private Sub PlaySoundAsync(ByVal sndResource As String)
        ' Wraps one resource name in an array so both entry points share the same thread-pool
        ' path.
        PlaySoundsAsync(New String() {sndResource})
    End Sub
    Private Sub PlaySoundsAsync(ByVal sndResources As String())
        ' Playback runs on a pool thread, so the UI thread never waits for a sound.
        ThreadManager.AddToThreadPool(AddressOf PlaySound, sndResources)
    End Sub
    Private Sub PlaySound(ByVal state As Object)
        Try

            ' Resources play one after another in array order, for example mlc.dat then exp.dat.
            ' Any error ends the loop silently, so later sounds in the same array are skipped.
            Dim sndResources As String() = DirectCast(state, String())
            For Each sndResource As String In sndResources
                SoundHelpers.PlaySoundResource(sndResource, True, GetType(UpdateManager))
            Next
        Catch
        End Try
    End Sub



    Private Sub ClearGoodies()
        Try
            ' Stops the current effect and disposes it when it supports IDisposable; the field
            ' still refers to the stopped object until AddCode assigns a new one.
            If Not _Ellipsoid Is Nothing Then
                Me._Ellipsoid.Stop()
                If TypeOf (Me._Ellipsoid) Is IDisposable Then
                    DirectCast(Me._Ellipsoid, IDisposable).Dispose()
                End If
            End If
            ' Removing at index 0 until the list is empty takes each label off the form, disposes
            ' it and drops it from the list, and the title label hidden by the exploding effect is
            ' shown again.
            If _Labels.Count > 0 Then
                Me.LabelProductName.Visible = True
                While _Labels.Count > 0
                    Dim tmpLabel As Label = _Labels(0)
                    Me.Controls.Remove(tmpLabel)
                    tmpLabel.Dispose()
                    _Labels.RemoveAt(0)
                End While


            End If
        Catch ex As Exception
            Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub AddCode(ByVal code As Char)
        Try
            ' Static keeps one Random per form instance, seeded from the first four bytes of a new
            ' Guid so the seed differs between runs.
            Static r As New Random(BitConverter.ToInt32(Guid.NewGuid().ToByteArray, 0))
            ' Whatever effect is running is torn down before the new character is considered, so
            ' at most one effect runs at a time.
            ClearGoodies()

            _Codes.Add(Char.ToUpper(code))
            ' Trims from the front so the buffer holds at most ten characters; an eleventh
            ' character pushes out the oldest.
            While _Codes.Count > 10
                _Codes.RemoveAt(0)
            End While
            Dim Potential As String = ""
            For Each m_code As Char In _Codes
                Potential &= m_code

            Next

            DebugEvent(Potential)

            ' The whole buffer is compared with the 12-hour clock as four digits, so at 3:07 the
            ' buffer must be exactly 0307, four characters, to start the form animation.
            If (Potential = DateTime.Now.ToString("hhmm")) Then
                Me._Ellipsoid = New FormAnimator(Me)
                Me._Ellipsoid.Start()

                Me._TaskBarNotificationQueue.Enqueue(New TaskBarNotification("Toss me around, HURRRAAAAY!"))

                Return
            End If

            ' From here the buffer is matched only through its hash, compared with each stored
            ' value in turn; the first match wins and no match does nothing.
            Potential = CreateHashString(Potential)



            If HashesMatch(Potential, "T7lAIbU+m2GwouCK6OkyAqILmlA=") Then

                Me._Ellipsoid = New PlasmaEffect(Me.pbMisarioLogo)
                Me._Ellipsoid.Start()
                Me._TaskBarNotificationQueue.Enqueue(New TaskBarNotification("Ooooo...pretty."))

            ElseIf HashesMatch(Potential, "jaUh632sb6i2iunc14fAbnhBlk0=") Then

                Me._Ellipsoid = New WaterEffect(Me.tpAbout)
                ' The mouse position is converted to tab-page coordinates so the drop lands under
                ' the pointer.
                Dim LocationInTabPage As Point = Me.tpAbout.PointToClient(Control.MousePosition)
                Me._Ellipsoid.Start()
                DirectCast(Me._Ellipsoid, WaterEffect).PutDrop( _
                    LocationInTabPage.X, _
                    LocationInTabPage.Y, _
                    200)

            ElseIf HashesMatch(Potential, "MlprqIxWmTDyyI0wR/TPpYiZKaw=") Then

                Me._Ellipsoid = New FireEffect(Me.pnlTop)
                Me._Ellipsoid.Start()
                Me._TaskBarNotificationQueue.Enqueue(New TaskBarNotification("The roof, the roof, the roof is on fire..."))

            ElseIf HashesMatch(Potential, "1sxwSYrRNJCm2LINMP4W7aQnP/A=") Then

                Me._Ellipsoid = New WaterEffect(Me.pbMisarioLogo)
                Me._Ellipsoid.Start()
                ' Integer division puts the drop at the logo's centre; a 200 by 90 logo gets the
                ' drop at 100, 45.
                DirectCast(Me._Ellipsoid, WaterEffect).PutDrop(Me.pbMisarioLogo.Width \ 2, Me.pbMisarioLogo.Height \ 2, 200)
                Me._TaskBarNotificationQueue.Enqueue(New TaskBarNotification("Water successfully added to Misario logo."))

            ElseIf HashesMatch(Potential, "qE2eS8LgLlZ1NluEWuHmU2KQetE=") Then

                Me._Ellipsoid = New ControlAnimator(Of ControlProjectileMover)(Me.tpAbout)
                Me._Ellipsoid.Start()
                Me._TaskBarNotificationQueue.Enqueue(New TaskBarNotification("Ode to superballs."))

            ElseIf HashesMatch(Potential, "aM+lxE04fiFUuSnmgvSAy4QLKCA=") Then

                PlaySoundsAsync(New String() {"mlc.dat", "exp.dat"})

            ElseIf HashesMatch(Potential, "XboCNUGJisf9MNpLgp0zMgxpec8=") Then

                Me.PlaySoundAsync("exp.dat")
                Dim AllMovers As New List(Of Misario.Windows.Controls.Animation.ControlProjectileMover)
                Dim AllCharContainers As New List(Of CharacterDetectingLabel.CharacterContainer)
                Dim XVelocity As Integer = 50

                AllCharContainers.AddRange(Me.LabelProductName.Characters)
                For Each CharContainer As CharacterDetectingLabel.CharacterContainer In AllCharContainers
                    Dim LocalLabel As Label = New Label()
                    LocalLabel.Font = Me.LabelProductName.Font
                    LocalLabel.Text = CharContainer.Character
                    LocalLabel.BackColor = Me.BackColor
                    LocalLabel.AutoSize = True
                    ' The character rectangle is relative to the title label, so it is mapped to
                    ' screen coordinates and back into form coordinates to place each copy exactly
                    ' over its original letter.
                    LocalLabel.Location = Me.PointToClient(Me.LabelProductName.PointToScreen(Point.Round(CharContainer.Rectangle.Location)))
                    Me.Controls.Add(LocalLabel)
                    LocalLabel.BringToFront()
                    _Labels.Add(LocalLabel)
                    Dim LocalMover As New ControlProjectileMover()
                    ' Next(0, 21) gives 0 to 20, so each letter starts with an upward speed
                    ' between -35 and -15, and its sideways speed falls by 4 per letter: the fifth
                    ' letter starts at 34.
                    LocalMover.YVelocity = r.Next(0, 21) - 35
                    LocalMover.XVelocity = XVelocity
                    LocalMover.YDrag = 15
                    LocalMover.XDrag = 10
                    LocalMover.SetControl(LocalLabel)
                    AllMovers.Add(LocalMover)
                    XVelocity -= 4
                Next

                Me._Ellipsoid = New ControlAnimator(Of Misario.Windows.Controls.Animation.ControlProjectileMover)(Me.tpAbout, AllMovers)

                Me._Ellipsoid.FramesPerSecond = 50

                Me._Ellipsoid.Start()
                ' The real title is hidden while its copies fly; ClearGoodies shows it again.
                Me.LabelProductName.Visible = False
                Me._TaskBarNotificationQueue.Enqueue(New TaskBarNotification("Boom Shalock Lock Boom" & vbNewLine & "(a little louder)"))
            ElseIf HashesMatch(Potential, "SxpILDksxgsWXksxydZ6y34fhVo=") Then
                ' Next(0, 3) returns 0, 1 or 2, choosing one of three movers at random.
                Select Case r.Next(0, 3)

                    Case 0

                        Me._Ellipsoid = New ControlAnimator(Of Misario.Windows.Controls.Animation.ControlScramblerMover)(Me.tpAbout)

                    Case 1

                        Me._Ellipsoid = New ControlAnimator(Of Misario.Windows.Controls.Animation.ControlRippleMover)(Me.tpAbout)


                    Case 2

                        Me._Ellipsoid = New ControlAnimator(Of Misario.Windows.Controls.Animation.ControlDropMover)(Me.tpAbout)


                End Select
                Me._Ellipsoid.Start()

            ElseIf HashesMatch(Potential, "lST0ZSJ3edaQskcSnfFu+88PlHI=") Then
                Me.PlaySoundAsync("10ght.dat")
                Me.LoadOtherLogoImage()
                Me._TaskBarNotificationQueue.Enqueue(New TaskBarNotification("Blazing Saddles = Awesome"))
            ElseIf HashesMatch(Potential, "QMeRqNHPx1T8abatf6AkwG7mLBc=") Then
                SoundHelpers.PlaySoundResource("flip.dat", , GetType(UpdateManager))
                ' Opens a web address with the system's default handler; a failure to start is
                ' ignored, and Using disposes the Process object afterwards.
                Using p As New Process
                    p.StartInfo.FileName = "http://images.google.com/images?q=misario"
                    p.StartInfo.Verb = "open"
                    Try
                        p.Start()
                    Catch
                    End Try
                End Using
            End If

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

#End Region

#Region " Delegate Declarations "

    Private Sub CreateTrayIcon()
        Try
            ' When called from another thread, the call is sent synchronously to the UI thread and
            ' re-enters this method there.
            If InvokeRequired Then
                Dim d As New CreateTrayIconDelegate(AddressOf CreateTrayIcon)
                Me.Invoke(d)
            Else

                ' Disposing any existing icon first keeps just one tray icon alive across repeated
                ' calls.
                If Not _TrayIcon Is Nothing Then
                    DisposeTrayIcon()
                End If

                _TrayIcon = New AnimatedNotifyIcon(_AppName)
                ' The new icon shows the product name and reuses the tray context menu whose image
                ' list SetupForm set.
                _TrayIcon.ContextMenuStrip = ctxTrayIcon

            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

End Class
