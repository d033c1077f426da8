' Schedules the form's recurring background work and drives its startup sequence. Startup runs the
' initial refresh and downloads, then loads the form. The Schedule methods work out the next run
' time for the installer, reminder, console refresh, license refresh and message check tasks and
' hand them to ScheduledTaskEngine, always wiring each task's events through its Attach method
' first. Installer and reminder times are saved through tickler objects, so an earlier saved time
' can win once per run; the _PastDue flags and _IsInstallPromptOpen guard this. The date helpers
' turn weekly and monthly settings into concrete times, and UI changes are marshaled onto the
' form's thread.
Imports System.ComponentModel
Imports Misario.BITS
Imports Misario.Updates
Imports Misario.Utility
Imports Misario.Utility.Crypto
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions
Imports Misario.Utility.DotNet
Imports Misario.Utility.Net
Imports Misario.Utility.ScheduledTasks
Imports Misario.Utility.Storage
Imports Misario.Windows
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Implements ISingleInstanceForm

    ''' <summary>
    ''' Runs the startup steps in a fixed order: refresh computer data, schedule the next refresh,
    ''' start downloads, schedule the next download run, and only then load the form. An exception
    ''' in any step skips every step after it, including LoadForm, and is logged before being handed
    ''' to the handler.
    ''' </summary>
    Public Sub Startup(ByVal bClearCache As Boolean)
        Try
            ' A blacklisted instance does no startup work at all, so no tasks are scheduled and
            ' the form is not loaded here.
            If _Blacklisted Then
                Exit Sub
            End If

            ' The cache is cleared before the refresh begins, so the refresh that follows cannot
            ' read stale cached data.
            If bClearCache Then
                Me._Manager.ForceCacheRefresh()
            End If

            Globals.DebugEvent("BeginRefreshComputerData")
            ' The stopwatch only feeds the debug log; the labels 2a to 2d mark the time in seconds
            ' of each step.
            Dim sw As New StopWatch
            Me.BeginRefreshComputerData()
            Globals.DebugEvent("2a) " & sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString & "s")

            Globals.DebugEvent("ScheduleNextRefreshComputerDataTask")
            sw.Start()
            Me._Manager.ScheduleNextRefreshComputerDataTask()
            Globals.DebugEvent("2b) " & sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString & "s")

            Globals.DebugEvent("StartDownloads")
            sw.Start()
            Me._Manager.StartDownloads()
            Globals.DebugEvent("2c) " & sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString & "s")

            Globals.DebugEvent("ScheduleNextStartDownloadsTask")
            sw.Start()
            Me._Manager.ScheduleNextStartDownloadsTask()
            Globals.DebugEvent("2d) " & sw.ElapsedTime(StopWatch.enumElapsedTimePeriod.Seconds).ToString & "s")

            Globals.DebugEvent("LoadForm")
            sw.Start()
            Me.LoadForm()
        Catch ex As Exception
            Globals.DebugEvent("Startup|Exception: " & ex.ToString)
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Turns support mode on or off and updates the controls tied to it. A call from another thread
    ''' is re-posted to the UI thread with BeginInvoke and returns at once, so the change takes
    ''' effect later.
    ''' </summary>
    Private Sub SupportModeOnOff(ByVal bOn As Boolean)
        Try
            ' InvokeRequired reports false while the window handle does not exist yet, so the
            ' handle is created first to make the thread check reliable.
            If Not Me.IsHandleCreated Then Me.CreateHandle()
            If Me.InvokeRequired Then
                Dim d As New SupportModeOnOffDelegate(AddressOf SupportModeOnOff)
                Me.BeginInvoke(d, bOn)
            Else
                If Not bOn Then
                    'make sure the diag form closes
                    Me.DisposeDiagnosticsForm()
                End If

                ' The timer is always stopped and only restarted when turning on. Each call that
                ' turns support mode on therefore restarts the timer's countdown from the
                ' beginning.
                _SupportModeTimer.Stop()
                Globals.SupportMode = bOn
                btnSupportTest.Visible = bOn
                mnuDiagnostics.Visible = bOn
                btnCheckForUpdates.Visible = bOn
                _CustomerInfoCtl.ShowSupportButtons = bOn
                lblSupportMode.Visible = bOn

                If bOn Then
                    _SupportModeTimer.Start()
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the support diagnostics form, turning support mode on first so the support controls
    ''' are visible. The form is created and loaded only once and is reused on later calls until
    ''' something disposes it.
    ''' </summary>
    Private Sub LaunchSupportDiagnostics()
        Try
            SupportModeOnOff(True)

            ' Stopped again after SupportModeOnOff started it, so the support mode timer does not
            ' run while diagnostics are being opened. This only holds when the call is already on
            ' the UI thread, because otherwise SupportModeOnOff runs later.
            _SupportModeTimer.Stop()
            If _Diag Is Nothing Then
                _Diag = New frmSupportTest
                ' Holding the middle mouse button at the moment the form is first created sets its
                ' Flag before it loads.
                If MouseButtons = System.Windows.Forms.MouseButtons.Middle Then
                    _Diag.Flag = True
                End If

                _Diag.LoadForm(Me._Manager)
            End If

            _Diag.Show()
            _Diag.Activate()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works out the next reminder time for manual installs and schedules a single reminder task.
    ''' It does nothing while the install prompt is open or while a reminder task is already held.
    ''' Each period case rounds the time down to the start of its period and then steps forward
    ''' once, so the result is the next boundary strictly after now.
    ''' </summary>
    Private Sub ScheduleInstallerReminderTask()
        Try
            If _IsInstallPromptOpen Then
                Exit Sub
            End If
            ' A null date means no reminder is due, either because installs are automatic or
            ' because nothing is ready to install. In that case the saved tickler is still deleted
            ' and no task is created.
            Dim scheduleDate As DateTime = NullHandler.NullDate()
            Dim timeNow As DateTime = DataHelpers.DateNow()
            Dim newTime As DateTime
            ' Seconds are dropped so that every boundary below is computed from a whole minute.
            timeNow = timeNow.AddSeconds(-timeNow.Second)

            If _CurrentInstallerReminderTask Is Nothing Then
                If _DatabaseSettings IsNot Nothing AndAlso _DatabaseSettings.InstallType = enumAutoManualInstall.Manual AndAlso lvReadyToInstall.Items.Count > 0 Then
                    Select Case _DatabaseSettings.ManualReminderPeriod
                        ' timeNow already has no seconds, so scheduleDate equals timeNow and the
                        ' reminder always lands on the next whole minute; 10:37:22 gives 10:38.
                        Case enumReminderPeriod.Minute
                            'set a task to run in a minute
                            scheduleDate = timeNow.AddSeconds(-timeNow.Second)
                            If scheduleDate <= timeNow Then
                                scheduleDate = scheduleDate.AddMinutes(1)
                            End If
                        Case enumReminderPeriod.FifteenMinutes
                            ' Example: at 10:37:22, timeNow is 10:37; minute 37 falls in the 30 to
                            ' 44 band, so it is rounded down to 10:30; that is not after now, so
                            ' 15 minutes are added, giving 10:45.
                            scheduleDate = timeNow.AddSeconds(-timeNow.Second)
                            ' Exactly minute 45 matches no branch and is handled by the +15 step
                            ' below.
                            If scheduleDate.Minute < 15 Then
                                scheduleDate = scheduleDate.AddMinutes(-scheduleDate.Minute)
                            ElseIf scheduleDate.Minute < 30 Then
                                scheduleDate = scheduleDate.AddMinutes(-(scheduleDate.Minute - 15))
                            ElseIf scheduleDate.Minute < 45 Then
                                scheduleDate = scheduleDate.AddMinutes(-(scheduleDate.Minute - 30))
                            ElseIf scheduleDate.Minute > 45 Then
                                scheduleDate = scheduleDate.AddMinutes(-(scheduleDate.Minute - 45))
                            End If
                            If scheduleDate <= timeNow Then
                                scheduleDate = scheduleDate.AddMinutes(15)
                            End If
                        Case enumReminderPeriod.ThirtyMinutes
                            ' Minute 30 exactly matches neither branch and stays at :30, which
                            ' equals timeNow, so the step below moves it to the next hour. For
                            ' example, 10:30 gives 11:00 and 10:12 gives 10:30.
                            scheduleDate = timeNow.AddSeconds(-timeNow.Second)
                            If scheduleDate.Minute < 30 Then
                                scheduleDate = scheduleDate.AddMinutes(-scheduleDate.Minute)
                            ElseIf scheduleDate.Minute > 30 Then
                                scheduleDate = scheduleDate.AddMinutes(-(scheduleDate.Minute - 30))
                            End If
                            If scheduleDate <= timeNow Then
                                scheduleDate = scheduleDate.AddMinutes(30)
                            End If
                        Case enumReminderPeriod.Hour
                            ' Rounded down to the top of the hour, which is never after now, so
                            ' the result is always the next full hour; 10:37 gives 11:00.
                            newTime = timeNow.AddSeconds(-timeNow.Second)
                            scheduleDate = newTime.AddMinutes(-timeNow.Minute)
                            If scheduleDate <= timeNow Then
                                scheduleDate = scheduleDate.AddHours(1)
                            End If
                        Case enumReminderPeriod.Day
                            ' Rounded down to midnight today, then moved to midnight tomorrow.
                            newTime = timeNow.AddSeconds(-timeNow.Second)
                            newTime = newTime.AddMinutes(-timeNow.Minute)
                            scheduleDate = newTime.AddHours(-timeNow.Hour)
                            If scheduleDate <= timeNow Then
                                scheduleDate = scheduleDate.AddDays(1)
                            End If
                        Case enumReminderPeriod.Week
                            newTime = timeNow.AddSeconds(-timeNow.Second)
                            newTime = newTime.AddMinutes(-timeNow.Minute)
                            scheduleDate = newTime.AddHours(-timeNow.Hour)
                            ' System.DayOfWeek numbers Sunday 0 and Monday 1, so subtracting
                            ' (DayOfWeek - 1) days moves back to this week's Monday. On a Sunday
                            ' it adds one day instead. Either way the result is the next Monday at
                            ' midnight; Wednesday gives the following Monday, and Sunday gives the
                            ' next day.
                            scheduleDate = scheduleDate.AddDays(-(scheduleDate.DayOfWeek - 1))
                            If scheduleDate <= timeNow Then
                                scheduleDate = scheduleDate.AddDays(7)
                            End If
                        Case enumReminderPeriod.Month
                            ' The first of this month at midnight is never after now, so the
                            ' reminder always goes to the first of next month.
                            scheduleDate = New DateTime(timeNow.Year, timeNow.Month, 1)
                            If scheduleDate <= timeNow Then
                                scheduleDate = scheduleDate.AddMonths(1)
                            End If
                    End Select
                End If
                ' Loading the tickler reads any saved reminder date; it is deleted right away, but
                ' its loaded date stays available for the past-due check below.
                Dim tickler As New ScheduledInstallerReminderTaskTickler
                If tickler.Load Then
                    tickler.Delete()
                End If

                If Not NullHandler.IsNullDate(scheduleDate) Then
                    'make sure there are no older reminder tasks before scheduling
                    If Not _PastDueInstallerReminderTaskHandled Then
                        If tickler.IsLoaded Then
                            If tickler.ScheduleDate < timeNow OrElse tickler.ScheduleDate < scheduleDate Then
                                scheduleDate = tickler.ScheduleDate
                            End If
                        End If

                        _PastDueInstallerReminderTaskHandled = True
                    End If

                    ' The task is stored in _CurrentInstallerReminderTask, which blocks further
                    ' scheduling through the check at the top of this method.
                    _CurrentInstallerReminderTask = New ScheduledInstallerReminderTask("Manual Install Reminder Task", scheduleDate, _Manager)
                    ' Handlers are attached before the task is added, so the engine never holds
                    ' the task unwired.
                    AttachInstallerReminderTask(_CurrentInstallerReminderTask)
                    ScheduledTaskEngine.Add(_CurrentInstallerReminderTask)

                    ' The chosen date is saved again, so the next run can find it as the earlier
                    ' saved time.
                    tickler.ScheduleDate = scheduleDate
                    tickler.Save()
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Queues one console refresh that runs ConsoleRefreshIntervalMinutes from now; each call adds
    ''' a new task.
    ''' </summary>
    Private Sub ScheduleConsoleRefreshTask()
        Try
            Dim task As New ConsoleRefreshTask("Console Refresh Task", DataHelpers.DateNow().AddMinutes(Globals.IniSettings.ConsoleRefreshIntervalMinutes), Me._Manager)
            AttachConsoleRefreshTask(task)
            ScheduledTaskEngine.Add(task)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A negative iMinutes, which is the default, means the configured
    ''' LicenseRefreshIntervalMinutes is used. Zero is accepted and schedules the refresh for the
    ''' current time.
    ''' </summary>
    Private Sub ScheduleLicenseRefreshTask(Optional ByVal iMinutes As Integer = -1)
        Try
            If iMinutes < 0 Then iMinutes = Globals.IniSettings.LicenseRefreshIntervalMinutes

            Dim task As New LicenseRefreshTask("License Refresh Task", DataHelpers.DateNow().AddMinutes(iMinutes), Me._Manager)
            AttachLicenseRefreshTask(task)
            ScheduledTaskEngine.Add(task)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A configured interval of zero or less turns the message check off, and no task is created.
    ''' </summary>
    Private Sub ScheduleCheckMessagesTask()
        Try
            Dim iMinutes As Integer = Globals.IniSettings.CheckForNewMessagesIntervalMinutes
            If iMinutes <= 0 Then
                Exit Sub
            End If
            Dim task As New CheckMessagesTask("Check For Messages Task", DataHelpers.DateNow().AddMinutes(iMinutes), Me._Manager)
            AttachCheckMessagesTask(task)
            ScheduledTaskEngine.Add(task)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works out the next automatic install time from the database settings and schedules one
    ''' installer task. This happens only in the console session, only when no installer task is
    ''' held, and only when updates are ready to install. AtLogon and unknown periods produce no
    ''' date and so no task. The displayed next-install text is refreshed at the end in every case,
    ''' even when nothing was scheduled.
    ''' </summary>
    Private Sub ScheduleInstallerTask()
        Try
            If _IsInstallPromptOpen Then
                Exit Sub
            End If

            Dim scheduleDate As DateTime = NullHandler.NullDate()
            ' definiteDate is declared and never read.
            Dim definiteDate As DateTime = NullHandler.NullDate()
            Dim timeNow As DateTime = DataHelpers.DateNow()
            timeNow = timeNow.AddSeconds(-timeNow.Second)

            If _CurrentInstallerTask Is Nothing AndAlso WTS.IsConsoleSession Then
                If _DatabaseSettings IsNot Nothing AndAlso _DatabaseSettings.InstallType = enumAutoManualInstall.Automatic Then
                    Select Case _DatabaseSettings.AutoPeriod
                        Case enumAutoPeriod.DailyWeekly
                            'schedule next day/weekly time
                            Dim schedules As New List(Of DateTime)
                            If (_DatabaseSettings.AutoDailyWeeklyDays And enumDaysOfWeek.Sunday) = enumDaysOfWeek.Sunday Then
                                schedules.Add(GetNextOccurrenceOfDay(DayOfWeek.Sunday, _DatabaseSettings.AutoInstallTime))
                            End If
                            If (_DatabaseSettings.AutoDailyWeeklyDays And enumDaysOfWeek.Monday) = enumDaysOfWeek.Monday Then
                                schedules.Add(GetNextOccurrenceOfDay(DayOfWeek.Monday, _DatabaseSettings.AutoInstallTime))
                            End If
                            If (_DatabaseSettings.AutoDailyWeeklyDays And enumDaysOfWeek.Tuesday) = enumDaysOfWeek.Tuesday Then
                                schedules.Add(GetNextOccurrenceOfDay(DayOfWeek.Tuesday, _DatabaseSettings.AutoInstallTime))
                            End If
                            If (_DatabaseSettings.AutoDailyWeeklyDays And enumDaysOfWeek.Wednesday) = enumDaysOfWeek.Wednesday Then
                                schedules.Add(GetNextOccurrenceOfDay(DayOfWeek.Wednesday, _DatabaseSettings.AutoInstallTime))
                            End If
                            If (_DatabaseSettings.AutoDailyWeeklyDays And enumDaysOfWeek.Thursday) = enumDaysOfWeek.Thursday Then
                                schedules.Add(GetNextOccurrenceOfDay(DayOfWeek.Thursday, _DatabaseSettings.AutoInstallTime))
                            End If
                            If (_DatabaseSettings.AutoDailyWeeklyDays And enumDaysOfWeek.Friday) = enumDaysOfWeek.Friday Then
                                schedules.Add(GetNextOccurrenceOfDay(DayOfWeek.Friday, _DatabaseSettings.AutoInstallTime))
                            End If
                            If (_DatabaseSettings.AutoDailyWeeklyDays And enumDaysOfWeek.Saturday) = enumDaysOfWeek.Saturday Then
                                schedules.Add(GetNextOccurrenceOfDay(DayOfWeek.Saturday, _DatabaseSettings.AutoInstallTime))
                            End If

                            If schedules.Count > 0 Then
                                schedules.Sort()
                                scheduleDate = schedules(0)
                            End If
                        Case enumAutoPeriod.Monthly
                            'schedule next month time
                            Select Case _DatabaseSettings.AutoMonthlyType
                                Case enumMonthlyType.OnThisDay
                                    scheduleDate = GetNextOccurrenceOfMonthDay(_DatabaseSettings.AutoMonthlyDay, _DatabaseSettings.AutoInstallTime)
                                Case enumMonthlyType.OnThisInstance
                                    ' enumDaysOfWeek holds bit flags whose values differ from
                                    ' System.DayOfWeek, so it is mapped case by case. A value that
                                    ' matches no case leaves the default, DayOfWeek.Sunday.
                                    Dim actualDayOfWeek As DayOfWeek
                                    Select Case _DatabaseSettings.AutoMonthlyDayOfWeek
                                        Case enumDaysOfWeek.Sunday
                                            actualDayOfWeek = DayOfWeek.Sunday
                                        Case enumDaysOfWeek.Monday
                                            actualDayOfWeek = DayOfWeek.Monday
                                        Case enumDaysOfWeek.Tuesday
                                            actualDayOfWeek = DayOfWeek.Tuesday
                                        Case enumDaysOfWeek.Wednesday
                                            actualDayOfWeek = DayOfWeek.Wednesday
                                        Case enumDaysOfWeek.Thursday
                                            actualDayOfWeek = DayOfWeek.Thursday
                                        Case enumDaysOfWeek.Friday
                                            actualDayOfWeek = DayOfWeek.Friday
                                        Case enumDaysOfWeek.Saturday
                                            actualDayOfWeek = DayOfWeek.Saturday
                                    End Select
                                    scheduleDate = GetNextOccurrenceOfMonthInstance(actualDayOfWeek, _DatabaseSettings.AutoMonthlyDayInstance, _DatabaseSettings.AutoInstallTime)
                                Case Else
                            End Select
                        Case enumAutoPeriod.AtLogon
                        Case Else
                    End Select
                End If

                ' As with the reminder, the saved installer date is loaded and deleted at once,
                ' but stays readable for the past-due check.
                Dim tickler As New ScheduledInstallerTaskTickler
                If tickler.Load Then
                    tickler.Delete()
                End If

                ' GetUpdatesReadyToInstall is only called once a date exists, because AndAlso
                ' stops at the first false test.
                If Not NullHandler.IsNullDate(scheduleDate) AndAlso _Manager.GetUpdatesReadyToInstall(_CurrentHistory).Count > 0 Then
                    'there are updates ready to install
                    'make sure there are no older tasks before scheduling
                    If Not _PastDueInstallerTaskHandled Then
                        ' On the first scheduling in this run, a saved date already in the past
                        ' raises the past-due dialog over the Updates tab. Choosing InstallNow
                        ' keeps the old past date; any other answer keeps the newly computed date.
                        If tickler.IsLoaded AndAlso tickler.ScheduleDate < timeNow Then
                            ShowMe(enumTabs.Updates)
                            ' The flag makes any Schedule call during the modal dialog exit early,
                            ' so the dialog cannot lead to a second task or a second prompt.
                            _IsInstallPromptOpen = True
                            Dim frm As New frmInstallPastDue
                            frm.ScheduleDate = tickler.ScheduleDate
                            If frm.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                                If frm.Response = frmInstallPastDue.enumResponse.InstallNow Then
                                    scheduleDate = tickler.ScheduleDate
                                End If

                            End If
                            frm.Dispose()
                            _IsInstallPromptOpen = False
                        ElseIf tickler.IsLoaded AndAlso tickler.ScheduleDate < scheduleDate Then
                            scheduleDate = tickler.ScheduleDate
                        End If

                        _PastDueInstallerTaskHandled = True
                    End If

                    ' Held in _CurrentInstallerTask, which both blocks rescheduling and supplies
                    ' the date shown by UpdateNextAutoInstallDateText.
                    _CurrentInstallerTask = New ScheduledInstallerTask("Automatic Install Task", scheduleDate, _Manager)
                    AttachInstallerTask(_CurrentInstallerTask)

                    ScheduledTaskEngine.Add(_CurrentInstallerTask)

                    tickler.ScheduleDate = scheduleDate
                    tickler.Save()
                End If
            End If

            UpdateNextAutoInstallDateText()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the next-install text on the UI thread; calls from other threads are re-posted with
    ''' BeginInvoke. The panel is hidden first and shown only when there is something to show: a
    ''' held task's date for daily, weekly or monthly, or the login text for AtLogon.
    ''' </summary>
    Private Sub UpdateNextAutoInstallDateText()
        Try
            If Not Me.IsHandleCreated Then Me.CreateHandle()
            If Me.InvokeRequired Then
                Dim d As New UpdateNextAutoInstallDateTextDelegate(AddressOf UpdateNextAutoInstallDateText)
                Me.BeginInvoke(d)
            Else
                txtNextAutoInstallDate.Text = ""
                pnlScheduledTime.Visible = False
                If _DatabaseSettings IsNot Nothing AndAlso _DatabaseSettings.InstallType = enumAutoManualInstall.Automatic AndAlso WTS.IsConsoleSession Then
                    Select Case _DatabaseSettings.AutoPeriod
                        Case enumAutoPeriod.DailyWeekly
                            If _CurrentInstallerTask IsNot Nothing Then
                                ' Formatted with the long date and long time patterns of the
                                ' current culture.
                                txtNextAutoInstallDate.Text = _CurrentInstallerTask.ScheduleDate.ToLongDateString & " at " & _CurrentInstallerTask.ScheduleDate.ToLongTimeString
                                pnlScheduledTime.Visible = True
                            End If
                        Case enumAutoPeriod.Monthly
                            If _CurrentInstallerTask IsNot Nothing Then
                                txtNextAutoInstallDate.Text = _CurrentInstallerTask.ScheduleDate.ToLongDateString & " at " & _CurrentInstallerTask.ScheduleDate.ToLongTimeString
                                pnlScheduledTime.Visible = True
                            End If
                        Case enumAutoPeriod.AtLogon
                            txtNextAutoInstallDate.Text = "Next system login"
                            pnlScheduledTime.Visible = True
                        Case Else
                    End Select
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' On Error Resume Next makes this a no-op on any failure, such as a task that is Nothing. Each
    ''' Attach method in this group pairs with the Detach method below it, which removes the same
    ''' two handlers.
    ''' </summary>
    Private Sub AttachInstallerTask(ByVal task As ScheduledInstallerTask)
        On Error Resume Next
        AddHandler task.Executed, AddressOf ScheduledInstallerTask_Executed
        AddHandler task.Cancelled, AddressOf ScheduledInstallerTask_Cancelled
    End Sub

    Private Sub DetachInstallerTask(ByVal task As ScheduledInstallerTask)
        On Error Resume Next
        RemoveHandler task.Executed, AddressOf ScheduledInstallerTask_Executed
        RemoveHandler task.Cancelled, AddressOf ScheduledInstallerTask_Cancelled
    End Sub

    Private Sub AttachInstallerReminderTask(ByVal task As ScheduledInstallerReminderTask)
        On Error Resume Next
        AddHandler task.Executed, AddressOf ScheduledInstallerReminderTask_Executed
        AddHandler task.Cancelled, AddressOf ScheduledInstallerReminderTask_Cancelled
    End Sub

    Private Sub DetachInstallerReminderTask(ByVal task As ScheduledInstallerReminderTask)
        On Error Resume Next
        RemoveHandler task.Executed, AddressOf ScheduledInstallerReminderTask_Executed
        RemoveHandler task.Cancelled, AddressOf ScheduledInstallerReminderTask_Cancelled
    End Sub

    Private Sub AttachConsoleRefreshTask(ByVal task As ConsoleRefreshTask)
        On Error Resume Next
        AddHandler task.Executed, AddressOf ConsoleRefreshTask_Executed
        AddHandler task.Cancelled, AddressOf ConsoleRefreshTask_Cancelled
    End Sub

    Private Sub DetachConsoleRefreshTask(ByVal task As ConsoleRefreshTask)
        On Error Resume Next
        RemoveHandler task.Executed, AddressOf ConsoleRefreshTask_Executed
        RemoveHandler task.Cancelled, AddressOf ConsoleRefreshTask_Cancelled
    End Sub

    Private Sub AttachLicenseRefreshTask(ByVal task As LicenseRefreshTask)
        On Error Resume Next
        AddHandler task.Executed, AddressOf LicenseRefreshTask_Executed
        AddHandler task.Cancelled, AddressOf LicenseRefreshTask_Cancelled
    End Sub

    Private Sub DetachLicenseRefreshTask(ByVal task As LicenseRefreshTask)
        On Error Resume Next
        RemoveHandler task.Executed, AddressOf LicenseRefreshTask_Executed
        RemoveHandler task.Cancelled, AddressOf LicenseRefreshTask_Cancelled
    End Sub

    Private Sub AttachCheckMessagesTask(ByVal task As CheckMessagesTask)
        On Error Resume Next
        AddHandler task.Executed, AddressOf CheckMessagesTask_Executed
        AddHandler task.Cancelled, AddressOf CheckMessagesTask_Cancelled
    End Sub

    Private Sub DetachCheckMessagesTask(ByVal task As CheckMessagesTask)
        On Error Resume Next
        RemoveHandler task.Executed, AddressOf CheckMessagesTask_Executed
        RemoveHandler task.Cancelled, AddressOf CheckMessagesTask_Cancelled
    End Sub

    ''' <summary>
    ''' Returns the next date on the given weekday at the given hour and minute that is not before
    ''' the current minute. Example: on a Wednesday at 14:20, asking for Monday at 09:00 first gives
    ''' this week's Monday, two days back; that is past, so 7 days are added, giving next Monday at
    ''' 09:00. Asking for Wednesday at 15:00 gives today. If an exception is handled, the function
    ''' returns DateTime.MinValue.
    ''' </summary>
    Private Function GetNextOccurrenceOfDay(ByVal day As DayOfWeek, ByVal time As DateTime) As DateTime
        Try
            Dim nextDate As DateTime = DataHelpers.DateNow()
            nextDate = nextDate.AddSeconds(-nextDate.Second)
            'now we have the next date, but remember to add the time

            Dim nextOccurance As DateTime = New Date(nextDate.Year, nextDate.Month, nextDate.Day, time.Hour, time.Minute, 0)
            ' The weekday difference can be negative, from -6 to 6, so the date may start in the
            ' past; the loop below moves it forward in whole weeks.
            nextOccurance = DateAdd(DateInterval.Day, CInt(day) - CInt(nextDate.DayOfWeek), nextOccurance)
            While nextOccurance < nextDate
                nextOccurance = nextOccurance.AddDays(7)
            End While

            Return nextOccurance
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Lists every date in the month that falls on the given weekday, four or five of them.
    ''' Example: in a month whose 1st is a Friday, asking for Monday steps back four days into the
    ''' previous month, is pushed forward 7 days to the 4th, and then collects the 4th, 11th, 18th
    ''' and 25th.
    ''' </summary>
    Private Function GetOccurrencesOfDayInMonth(ByVal day As DayOfWeek, ByVal month As Integer, ByVal year As Integer) As List(Of DateTime)
        Try
            Dim days As New List(Of DateTime)
            Dim tracker As New DateTime(year, month, 1)
            tracker = tracker.AddDays(CInt(day) - CInt(tracker.DayOfWeek))
            ' A negative offset lands in the previous month; one week forward always brings it
            ' back into this month.
            If tracker.Month <> month Then
                tracker = tracker.AddDays(7)
            End If

            While tracker.Month = month
                days.Add(tracker)
                tracker = tracker.AddDays(7)
            End While

            Return days
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the chosen instance of a weekday, such as the second Tuesday, in this month at the
    ''' given time. If that moment has already passed, it returns the same instance in next month
    ''' instead.
    ''' </summary>
    Private Function GetNextOccurrenceOfMonthInstance(ByVal day As DayOfWeek, ByVal instance As enumMonthlyDayInstance, ByVal time As DateTime) As DateTime
        Try
            Dim nextDate As DateTime = DataHelpers.DateNow()
            nextDate = nextDate.AddSeconds(-nextDate.Second)
            ' tracker is only used for its month and year, so any day clamping that AddMonths
            ' applies later does not matter.
            Dim tracker As New DateTime(nextDate.Year, nextDate.Month, nextDate.Day)
            Dim nextOccurance As DateTime
            nextOccurance = GetMonthDayInstance(day, tracker.Month, tracker.Year, instance)
            nextOccurance = New DateTime(nextOccurance.Year, nextOccurance.Month, nextOccurance.Day, time.Hour, time.Minute, 0)
            If nextOccurance < nextDate Then
                'if it is past the current critical date for the current month, 
                'set it for the next occurance of the day in the next month
                tracker = tracker.AddMonths(1)
                nextOccurance = GetMonthDayInstance(day, tracker.Month, tracker.Year, instance)
                nextOccurance = New DateTime(nextOccurance.Year, nextOccurance.Month, nextOccurance.Day, time.Hour, time.Minute, 0)
            End If

            Return nextOccurance
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Picks one entry from the month's list of matching weekdays. Every month has at least four of
    ''' each weekday, so First, Second and Third are always in range.
    ''' </summary>
    Private Function GetMonthDayInstance(ByVal day As DayOfWeek, ByVal month As Integer, ByVal year As Integer, ByVal instance As enumMonthlyDayInstance) As DateTime
        Try
            Dim days As List(Of DateTime) = GetOccurrencesOfDayInMonth(day, month, year)
            Dim returnDate As DateTime
            Select Case instance
                Case enumMonthlyDayInstance.First
                    returnDate = days(0)
                Case enumMonthlyDayInstance.Second
                    returnDate = days(1)
                Case enumMonthlyDayInstance.Third
                    returnDate = days(2)

                Case enumMonthlyDayInstance.Last
                    ' Last maps to the last occurrence in the list, so in a month with five of
                    ' that weekday it returns the fifth. Other instance values leave returnDate at
                    ' its default, DateTime.MinValue.
                    returnDate = days(days.Count - 1)

                Case Else
            End Select
            Return returnDate
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the next time on the given day of the month at the given hour and minute, falling
    ''' back to the month's last day when the day is too large. Example: on the 15th of April at
    ''' 10:00, day 31 at 09:00 stays in April, is clamped to the 30th, and gives April 30 at 09:00.
    ''' A day below 1 makes the Date constructor throw, and the handler then yields
    ''' DateTime.MinValue.
    ''' </summary>
    Private Function GetNextOccurrenceOfMonthDay(ByVal day As Integer, ByVal time As DateTime) As DateTime
        Try
            Dim nextDate As DateTime = DataHelpers.DateNow()
            nextDate = nextDate.AddSeconds(-nextDate.Second)
            'now we have the current date
            Dim tracker As New DateTime(nextDate.Year, nextDate.Month, nextDate.Day, time.Hour, time.Minute, 0)
            ' A day earlier than today, or today with the time already passed, moves to next
            ' month; a day past this month's end counts as its last day. tracker still holds
            ' today's day, which AddMonths clamps. For example, Jan 31 gives Feb 28.
            If day < nextDate.Day OrElse (System.Math.Min(day, Date.DaysInMonth(nextDate.Year, nextDate.Month)) = nextDate.Day AndAlso nextDate.TimeOfDay > tracker.TimeOfDay) Then
                tracker = tracker.AddMonths(1)
            End If
            ' The requested day is clamped to the target month's length, counting leap-year
            ' Februaries, so the Date constructor below receives a valid day.
            Select Case tracker.Month
                Case 2
                    If Date.IsLeapYear(tracker.Year) Then
                        If day > 29 Then
                            day = 29
                        End If
                    Else
                        If day > 28 Then
                            day = 28
                        End If
                    End If
                Case 4, 6, 9, 11
                    If day > 30 Then
                        day = 30
                    End If
                Case Else
            End Select
            tracker = New Date(tracker.Year, tracker.Month, day, tracker.Hour, tracker.Minute, tracker.Second)
            ' Any built date still before now is moved forward in whole months. AddMonths keeps
            ' the clamped day, so a February 28 becomes March 28.
            While tracker < nextDate
                tracker = tracker.AddMonths(1)
            End While

            Return tracker
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Opens the remote support page through the shell's open verb, so the system's default handler
    ''' for the link is used. Any failure to start is ignored, and the wait cursor is shown only
    ''' while the start is attempted.
    ''' </summary>
    Private Sub LaunchRemoteSupport()
        Cursor.Current = Cursors.WaitCursor

        Dim proc As New Process
        Dim websiteURI As String

        websiteURI = "http://www.vendor.example/rs"

        proc.StartInfo.FileName = websiteURI
        proc.StartInfo.Verb = "open"
        Try
            proc.Start()
        Catch
        End Try
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Opens the minimum requirements page the same way, with the same shell verb and the same
    ''' silent failure.
    ''' </summary>
    Private Sub LaunchMinRequirements()
        Cursor.Current = Cursors.WaitCursor

        Dim proc As New Process
        Dim websiteURI As String

        websiteURI = "http://www.vendor.example/support/docs/minimum-requirements.html"

        proc.StartInfo.FileName = websiteURI
        proc.StartInfo.Verb = "open"
        Try
            proc.Start()
        Catch
        End Try
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Opens the main website the same way; a failure to start leaves no message and only restores
    ''' the default cursor.
    ''' </summary>
    Private Sub LaunchMisarioWebsite()
        Cursor.Current = Cursors.WaitCursor

        Dim proc As New Process
        Dim websiteURI As String

        websiteURI = "http://www.vendor.example"

        proc.StartInfo.FileName = websiteURI
        proc.StartInfo.Verb = "open"
        Try
            proc.Start()
        Catch
        End Try
        Cursor.Current = Cursors.Default
    End Sub

End Class
