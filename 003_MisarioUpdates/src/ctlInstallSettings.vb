' Shows and edits the install-schedule part of a Settings object in a user control. The
' constructor fills every list, picker and checkbox with defaults. LoadControl then copies a
' Settings object into those controls, moving onto the UI thread if needed, and keeps that object
' in _Settings. Once loading ends, each control event writes its change back into _Settings, and
' the radio and period handlers also show, hide or enable the matching panels. All handlers share
' the _IsLoading flag: while it is True, control changes only affect the display, so LoadControl
' must run before any edit is stored.
Imports Misario.Utility
Imports Misario.Utility.Crypto
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Sound
Imports Misario.Utility.Graphics
Imports Misario.Windows.Forms
Imports System.Globalization

Public Class ctlInstallSettings
    ''' <summary>
    ''' Has the same signature as LoadControl, so BeginInvoke can queue that method onto the
    ''' control's own thread.
    ''' </summary>
    Private Delegate Sub LoadControlDelegate(ByVal settings As Settings)

    Private _Settings As Settings
    ''' <summary>
    ''' Starts True so the events raised while the constructor and LoadControl set control values do
    ''' not write to _Settings, which is still Nothing before the first load.
    ''' </summary>
    Private _IsLoading As Boolean = True
    Private _AutoDayCheckboxes() As CheckBox
    ''' <summary>
    ''' Records whether the three sub-hour items (Minute, 15 Minutes, 30 Minutes) are already in
    ''' cboNotifyPeriod. They are added either at setup from IniSettings or later by LoadControl,
    ''' and the flag keeps them from being added twice.
    ''' </summary>
    Private _SmallerReminderPeriodsAdded As Boolean = False

    ''' <summary>
    ''' Holds the object most recently passed to LoadControl; the event handlers write the user's
    ''' edits into it.
    ''' </summary>
    Public ReadOnly Property Settings() As Settings
        Get
            Return _Settings
        End Get
    End Property

    ''' <summary>
    ''' Lets outside code suppress writes to _Settings in the same way LoadControl does.
    ''' </summary>
    Public Property IsLoading() As Boolean
        Get
            Return _IsLoading
        End Get
        Set(ByVal value As Boolean)
            _IsLoading = value
        End Set
    End Property

#Region " New() "
    Public Sub New()
        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Initialize the controls with their default values:
        SetupControl()
    End Sub
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Errors are sent to ExceptionHandler rather than thrown, so the constructor completes even if
    ''' only part of the setup ran.
    ''' </summary>
    Private Sub SetupControl()
        Try
            Dim displayFormat As String
            Dim daylist() As enumDaysOfWeek

            Dim dateFormat As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
            displayFormat = dateFormat.ShortTimePattern
            daylist = CType([Enum].GetValues(GetType(enumDaysOfWeek)), enumDaysOfWeek())

            ' A short time pattern without a 't' gets an AM/PM designator appended, so for example
            ' "HH:mm" becomes "HH:mm tt".
            If displayFormat.IndexOf("t") <= -1 Then
                'there is no 't' in the format string..let's force a time format to include AM/PM:
                displayFormat = displayFormat.Trim + " tt"
            End If

            'Resources
            pbCheckMark.Image = IconFactory.IconToAlphaBitmap(IconFactory.GetIconFromResource("checkmark", MultiIcon.enumIconSizes.Size16x16, GetType(ctlInstallSettings)))

            'setup our days check box array
            _AutoDayCheckboxes = New CheckBox() {Me.chkDay0, Me.chkDay1, Me.chkDay2, Me.chkDay3, Me.chkDay4, Me.chkDay5, Me.chkDay6}

            '***** Automatic *****
            'cboAutoPeriod...always only three options on this
            cboAutoPeriod.BeginUpdate()
            cboAutoPeriod.Items.Clear()
            cboAutoPeriod.Items.Add(New ListBoxItem("Daily/Weekly", enumAutoPeriod.DailyWeekly))
            cboAutoPeriod.Items.Add(New ListBoxItem("Monthly", enumAutoPeriod.Monthly))
            cboAutoPeriod.Items.Add(New ListBoxItem("At Logon", enumAutoPeriod.AtLogon))
            ' Selecting index 0 raises cboAutoPeriod_SelectedIndexChanged while _IsLoading is
            ' still True, so only the panel visibility for Daily/Weekly is applied.
            cboAutoPeriod.SelectedIndex = 0
            cboAutoPeriod.EndUpdate()

            'dtpAutoTime
            dtpAutoTime.Format = DateTimePickerFormat.Custom
            dtpAutoTime.CustomFormat = displayFormat
            ' The OLE Automation base date at midnight plus 7 hours gives a default of 7:00 AM;
            ' only the time part appears under the custom format.
            dtpAutoTime.Value = Date.FromOADate(0).AddHours(7)

            'cboMonthDay
            cboAutoMonthDay.BeginUpdate()
            cboAutoMonthDay.Items.Clear()
            Dim count As Byte
            For count = 1 To 31
                ' The Byte counter itself is stored as the item value, which is what
                ' cboAutoMonthDay_SelectedIndexChanged later reads back through ValueByte.
                cboAutoMonthDay.Items.Add(New ListBoxItem(count.ToString, count))
            Next
            cboAutoMonthDay.SelectedIndex = 0
            cboAutoMonthDay.EndUpdate()

            'cboMonthDayInstance
            cboAutoMonthDayInstance.BeginUpdate()
            cboAutoMonthDayInstance.Items.Clear()
            cboAutoMonthDayInstance.Items.Add(New ListBoxItem("first", enumMonthlyDayInstance.First))
            cboAutoMonthDayInstance.Items.Add(New ListBoxItem("second", enumMonthlyDayInstance.Second))
            cboAutoMonthDayInstance.Items.Add(New ListBoxItem("third", enumMonthlyDayInstance.Third))
            cboAutoMonthDayInstance.Items.Add(New ListBoxItem("last", enumMonthlyDayInstance.Last))
            cboAutoMonthDayInstance.SelectedIndex = 0
            cboAutoMonthDayInstance.EndUpdate()

            'chkDays
            Dim i As Integer
            ' Pairs checkbox i with DayNames(i) and with the i-th value returned by GetValues.
            ' This assumes the enum's first seven values, in GetValues order, line up with
            ' DayNames from index 0.
            For i = 0 To 6
                ' The checkbox label is the first three letters of the culture's day name, so
                ' "Monday" becomes "Mon".
                _AutoDayCheckboxes(i).Text = dateFormat.DayNames(i).Substring(0, 3)
                _AutoDayCheckboxes(i).Tag = daylist(i)
                _AutoDayCheckboxes(i).Checked = True
            Next

            'cboMonthDayOfWeek
            cboAutoMonthDayOfWeek.BeginUpdate()
            cboAutoMonthDayOfWeek.Items.Clear()
            Dim x As Integer
            For x = 0 To 6
                cboAutoMonthDayOfWeek.Items.Add(New ListBoxItem(dateFormat.DayNames(x), daylist(x)))
            Next
            cboAutoMonthDayOfWeek.SelectedIndex = 0
            cboAutoMonthDayOfWeek.EndUpdate()

            'cboNotifyPeriod
            cboNotifyPeriod.BeginUpdate()
            cboNotifyPeriod.Items.Clear()
            ' When the ini option is off, the list starts at Hour. LoadControl may still insert
            ' the smaller periods later.
            If Globals.IniSettings.IncludeSmallReminderPeriods Then
                cboNotifyPeriod.Items.Add(New ListBoxItem("Minute", enumReminderPeriod.Minute))
                cboNotifyPeriod.Items.Add(New ListBoxItem("15 Minutes", enumReminderPeriod.FifteenMinutes))
                cboNotifyPeriod.Items.Add(New ListBoxItem("30 Minutes", enumReminderPeriod.ThirtyMinutes))
                _SmallerReminderPeriodsAdded = True
            End If
            cboNotifyPeriod.Items.Add(New ListBoxItem("Hour", enumReminderPeriod.Hour))
            cboNotifyPeriod.Items.Add(New ListBoxItem("Day", enumReminderPeriod.Day))
            cboNotifyPeriod.Items.Add(New ListBoxItem("Week", enumReminderPeriod.Week))
            cboNotifyPeriod.Items.Add(New ListBoxItem("Month", enumReminderPeriod.Month))
            cboNotifyPeriod.EndUpdate()

            chkInstallPassword.Checked = False
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub SetGroupStates()
        ' Only the panel that belongs to the chosen radio button stays enabled.
        pnlInstallAutomatic.Enabled = rdoAutomaticInstall.Checked
        pnlInstallManual.Enabled = rdoNotifyInstall.Checked
        ' Outside loading, the chosen radio button also becomes the stored InstallType.
        If _IsLoading = False Then
            If rdoAutomaticInstall.Checked = True Then
                _Settings.InstallType = enumAutoManualInstall.Automatic
            ElseIf rdoNotifyInstall.Checked = True Then
                _Settings.InstallType = enumAutoManualInstall.Manual
            End If
        End If
    End Sub

    Private Sub SetMonthDayStates()
        ' The day list and the instance panel are enabled in step with their two radio buttons.
        cboAutoMonthDay.Enabled = rdoOnThisDay.Checked
        pnlOnTheInterval.Enabled = rdoOnTheInterval.Checked
        If _IsLoading = False Then
            If rdoOnThisDay.Checked = True Then
                _Settings.AutoMonthlyType = enumMonthlyType.OnThisDay
            ElseIf rdoOnTheInterval.Checked = True Then
                _Settings.AutoMonthlyType = enumMonthlyType.OnThisInstance
            End If
        End If
    End Sub
#End Region

#Region " Public Methods "
    Public Sub LoadControl(ByVal settings As Settings)
        Try
            'If settings is nothing, there is nothing to load:
            If settings Is Nothing Then
                Exit Sub
            End If

            ' When called from another thread, the call is queued to the UI thread and returns at
            ' once. The queued call re-enters here and takes the Else branch.
            If Me.InvokeRequired Then
                Dim d As LoadControlDelegate = AddressOf LoadControl
                Me.BeginInvoke(d, settings)
            Else
                ' Raised before any control is set, so the handlers fired by the assignments below
                ' change only the display and not the incoming settings.
                Me._IsLoading = True
                Me._Settings = settings
                With _Settings

                    rdoAutomaticInstall.Checked = (.InstallType = enumAutoManualInstall.Automatic)
                    rdoNotifyInstall.Checked = (.InstallType = enumAutoManualInstall.Manual)

                    FormsHelpers.SelectFromItemData(cboAutoPeriod, .AutoPeriod)
                    dtpAutoTime.Value = .AutoInstallTime

                    'cycle through the days checkboxes and set it checked or not
                    Dim days() As enumDaysOfWeek = CType([Enum].GetValues(GetType(enumDaysOfWeek)), enumDaysOfWeek())

                    For i2 As Integer = 0 To days.Length - 1
                        Dim day As enumDaysOfWeek = days(i2)
                        ' Tests a flag bit. For example, with AutoDailyWeeklyDays = 5 and day = 4,
                        ' 5 And 4 = 4, so that box is checked. There must be no more enum values
                        ' than the seven checkboxes.
                        _AutoDayCheckboxes(i2).Checked = ((.AutoDailyWeeklyDays And day) = day)
                    Next

                    rdoOnThisDay.Checked = (.AutoMonthlyType = enumMonthlyType.OnThisDay)
                    rdoOnTheInterval.Checked = (.AutoMonthlyType = enumMonthlyType.OnThisInstance)
                    FormsHelpers.SelectFromItemData(cboAutoMonthDay, .AutoMonthlyDay)
                    FormsHelpers.SelectFromItemData(cboAutoMonthDayInstance, .AutoMonthlyDayInstance)
                    FormsHelpers.SelectFromItemData(cboAutoMonthDayOfWeek, .AutoMonthlyDayOfWeek)

                    'make sure we have values less than a half hour in the reminder
                    'period drop down  if we need to
                    If _SmallerReminderPeriodsAdded = False Then
                        ' A stored period below an hour must be present in the list, or
                        ' SelectFromItemData would have nothing to select.
                        If .ManualReminderPeriod = enumReminderPeriod.Minute OrElse _
                            .ManualReminderPeriod = enumReminderPeriod.FifteenMinutes OrElse _
                            .ManualReminderPeriod = enumReminderPeriod.ThirtyMinutes Then

                            ' Each insert goes to index 0, so inserting in reverse order leaves
                            ' the list as Minute, 15 Minutes, 30 Minutes, Hour and so on.
                            cboNotifyPeriod.Items.Insert(0, New ListBoxItem("30 Minutes", enumReminderPeriod.ThirtyMinutes))
                            cboNotifyPeriod.Items.Insert(0, New ListBoxItem("15 Minutes", enumReminderPeriod.FifteenMinutes))
                            cboNotifyPeriod.Items.Insert(0, New ListBoxItem("Minute", enumReminderPeriod.Minute))
                            _SmallerReminderPeriodsAdded = True
                        End If
                    End If

                    FormsHelpers.SelectFromItemData(cboNotifyPeriod, .ManualReminderPeriod)
                    ' A non-empty stored hash marks the password as set. Len returns 0 for
                    ' Nothing, so a missing hash leaves the box unchecked.
                    chkInstallPassword.Checked = (Len(.ManualPasswordHash) > 0)
                    ' The text box shows the stored hash itself, not the original password.
                    txtInstallPassword.Text = .ManualPasswordHash
                    txtInstallPassword.Enabled = chkInstallPassword.Checked
                End With
                'turn off the '_IsLoading' flag
                _IsLoading = False
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
#End Region

#Region " Control Events "
    Private Sub dtpAutoTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpAutoTime.ValueChanged
        If _IsLoading = False Then
            ' Outside loading, any change to the picker, including a date part it does not
            ' display, is copied into AutoInstallTime.
            _Settings.AutoInstallTime = dtpAutoTime.Value
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all seven day checkboxes. The day it acts on comes from the Tag set in
    ''' SetupControl, not from the sender's name.
    ''' </summary>
    Private Sub chkDay_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDay0.CheckedChanged, chkDay1.CheckedChanged, chkDay2.CheckedChanged, chkDay3.CheckedChanged, chkDay4.CheckedChanged, chkDay5.CheckedChanged, chkDay6.CheckedChanged
        If _IsLoading = False Then
            Dim chk As CheckBox = CType(sender, CheckBox)
            Dim day As enumDaysOfWeek = CType(chk.Tag, enumDaysOfWeek)
            If chk.Checked = True Then
                ' Or sets the day's bit. For example, 1 Or 4 gives 5.
                _Settings.AutoDailyWeeklyDays = _Settings.AutoDailyWeeklyDays Or day
            Else
                ' Xor flips the day's bit, so a bit that was set while the box was checked is
                ' cleared. For example, 5 Xor 4 gives 1.
                _Settings.AutoDailyWeeklyDays = _Settings.AutoDailyWeeklyDays Xor day
            End If
        End If
    End Sub

    Private Sub cboAutoMonthDay_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAutoMonthDay.SelectedIndexChanged
        If _IsLoading = False Then
            ' The stored value is the Byte added in SetupControl, so selecting "15" stores 15.
            Dim day As Byte = CType(cboAutoMonthDay.SelectedItem, ListBoxItem).ValueByte
            _Settings.AutoMonthlyDay = day
        End If
    End Sub

    Private Sub cboAutoMonthDayInstance_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAutoMonthDayInstance.SelectedIndexChanged
        If _IsLoading = False Then
            ' The item value is read as Int32 and then cast back to the instance enum.
            Dim mdi As enumMonthlyDayInstance = CType(CType(cboAutoMonthDayInstance.SelectedItem, ListBoxItem).ValueInt32, enumMonthlyDayInstance)
            _Settings.AutoMonthlyDayInstance = mdi
        End If
    End Sub

    Private Sub cboAutoMonthDayOfWeek_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAutoMonthDayOfWeek.SelectedIndexChanged
        If _IsLoading = False Then
            Dim dow As enumDaysOfWeek = CType(CType(cboAutoMonthDayOfWeek.SelectedItem, ListBoxItem).ValueInt32, enumDaysOfWeek)
            _Settings.AutoMonthlyDayOfWeek = dow
        End If
    End Sub

    Private Sub rdoAutomaticInstall_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoAutomaticInstall.CheckedChanged
        ' Sets the partner button to the opposite state. The partner's handler then assigns this
        ' button the value it already has, so the exchange stops after one round.
        rdoNotifyInstall.Checked = Not (rdoAutomaticInstall.Checked)
        SetGroupStates()

    End Sub

    Private Sub rdoNotifyInstall_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoNotifyInstall.CheckedChanged
        rdoAutomaticInstall.Checked = Not (rdoNotifyInstall.Checked)
        SetGroupStates()
    End Sub

    Private Sub rdoOnThisDay_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoOnThisDay.CheckedChanged
        ' The same mirrored pairing as the install-type buttons, applied to the two monthly modes.
        rdoOnTheInterval.Checked = Not (rdoOnThisDay.Checked)
        SetMonthDayStates()
    End Sub

    Private Sub rdoOnTheInterval_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoOnTheInterval.CheckedChanged
        rdoOnThisDay.Checked = Not (rdoOnTheInterval.Checked)
        SetMonthDayStates()
    End Sub

    Private Sub cboAutoPeriod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles cboAutoPeriod.SelectedIndexChanged
        ' No item is selected, for example right after the list is cleared, so there is nothing to
        ' read.
        If cboAutoPeriod.SelectedIndex < 0 Then Exit Sub

        'This function has two functions.  First it turns off and on the appropriate
        'sub panels of the 'automatic update info.  Second, it sets the value of the
        '_Settings.AutoPeriod based on the combobox selection.
        Dim newValue As enumAutoPeriod = CType(CType(cboAutoPeriod.SelectedItem, ListBoxItem).Value, enumAutoPeriod)

        'set our settings
        If _IsLoading = False Then
            _Settings.AutoPeriod = newValue
        End If

        ' Visibility is updated even during loading, so the panels always match the displayed
        ' period. Only Daily/Weekly and Monthly show the time picker.
        Select Case newValue
            Case enumAutoPeriod.DailyWeekly
                pnlDays.Visible = True
                pnlMonth.Visible = False
                pnlAutoAtTime.Visible = True
            Case enumAutoPeriod.Monthly
                pnlDays.Visible = False
                pnlMonth.Visible = True
                pnlAutoAtTime.Visible = True
            Case enumAutoPeriod.AtSystemStartup
                pnlDays.Visible = False
                pnlMonth.Visible = False
                pnlAutoAtTime.Visible = False
            Case enumAutoPeriod.AtLogon
                pnlDays.Visible = False
                pnlMonth.Visible = False
                pnlAutoAtTime.Visible = False
        End Select

    End Sub

    Private Sub cboNotifyPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboNotifyPeriod.SelectedIndexChanged
        If _IsLoading = False Then
            ' Works on the value stored in the item, so it gives the same result whether or not
            ' the sub-hour items were inserted ahead of it.
            Dim period As enumReminderPeriod = CType(CType(cboNotifyPeriod.SelectedItem, ListBoxItem).ValueInt32, enumReminderPeriod)
            _Settings.ManualReminderPeriod = period
        End If
    End Sub

    Private Sub chkInstallPassword_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkInstallPassword.CheckedChanged
        txtInstallPassword.Enabled = chkInstallPassword.Checked
        ' Checking the box moves focus into the text box. Unchecking it clears the text and,
        ' outside loading, the stored hash as well.
        If chkInstallPassword.Checked = True Then
            txtInstallPassword.Focus()
        Else
            txtInstallPassword.Text = ""
            If _IsLoading = False Then
                _Settings.ManualPasswordHash = ""
            End If
        End If
    End Sub

    Private Sub txtInstallPassword_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtInstallPassword.Enter
        ' Selects the whole content on entry, so typing replaces the displayed hash instead of
        ' adding to it.
        txtInstallPassword.SelectAll()
    End Sub

    Private Sub txtInstallPassword_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtInstallPassword.Validated
        'if the password has changed, let's get a hash of it to store
        If Len(txtInstallPassword.Text) = 0 Then
            _Settings.ManualPasswordHash = ""
        Else
            ' A new hash is stored only when there is no hash yet, or when the typed text does not
            ' match the stored one.
            If Len(_Settings.ManualPasswordHash) = 0 OrElse _
                (Len(_Settings.ManualPasswordHash) > 0 AndAlso _
                CryptoHelpers.HashesMatch(txtInstallPassword.Text, _Settings.ManualPasswordHash) = False) Then

                'get a hash based on a default string with the password
                _Settings.ManualPasswordHash = CryptoHelpers.CreateHashString("manualinstall", txtInstallPassword.Text)

                'easter egg for those that find it
                If txtInstallPassword.Text.ToUpper() = "S U P E R B A L L S".Replace(" ", "") Then
                    ' Plays an embedded sound resource, then opens a fixed address through the
                    ' shell's "open" verb.
                    SoundHelpers.PlaySoundResource("boing.dat", False, GetType(ctlCustomerInfo))

                    Dim p As New System.Diagnostics.Process
                    p.StartInfo.FileName = "http://w w w . b o u n c e - p a g e . e x a m p l e".Replace(" ", "")
                    p.StartInfo.Verb = "open"
                    ' If starting the process fails, the error is ignored, so the password has
                    ' still been stored as a hash.
                    Try
                        p.Start()
                    Catch
                    End Try
                End If
            End If
        End If

    End Sub

#End Region


End Class
