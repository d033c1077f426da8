<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlInstallSettings
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbInstallManual = New System.Windows.Forms.GroupBox()
        Me.pnlInstallManual = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboNotifyPeriod = New System.Windows.Forms.ComboBox()
        Me.rdoNotifyInstall = New System.Windows.Forms.RadioButton()
        Me.chkInstallPassword = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtInstallPassword = New System.Windows.Forms.TextBox()
        Me.gbInstallAutomatic = New System.Windows.Forms.GroupBox()
        Me.pbCheckMark = New System.Windows.Forms.PictureBox()
        Me.pnlInstallAutomatic = New System.Windows.Forms.Panel()
        Me.pnlAutoAtTime = New System.Windows.Forms.Panel()
        Me.dtpAutoTime = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtWindowsUsername = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboAutoPeriod = New System.Windows.Forms.ComboBox()
        Me.pnlMonth = New System.Windows.Forms.Panel()
        Me.cboAutoMonthDay = New System.Windows.Forms.ComboBox()
        Me.rdoOnTheInterval = New System.Windows.Forms.RadioButton()
        Me.rdoOnThisDay = New System.Windows.Forms.RadioButton()
        Me.pnlOnTheInterval = New System.Windows.Forms.Panel()
        Me.cboAutoMonthDayInstance = New System.Windows.Forms.ComboBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.cboAutoMonthDayOfWeek = New System.Windows.Forms.ComboBox()
        Me.pnlDays = New System.Windows.Forms.Panel()
        Me.chkDay6 = New System.Windows.Forms.CheckBox()
        Me.chkDay5 = New System.Windows.Forms.CheckBox()
        Me.chkDay4 = New System.Windows.Forms.CheckBox()
        Me.chkDay3 = New System.Windows.Forms.CheckBox()
        Me.chkDay2 = New System.Windows.Forms.CheckBox()
        Me.chkDay1 = New System.Windows.Forms.CheckBox()
        Me.chkDay0 = New System.Windows.Forms.CheckBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.rdoAutomaticInstall = New System.Windows.Forms.RadioButton()
        Me.gbManualOptions = New System.Windows.Forms.GroupBox()
        Me.gbInstallManual.SuspendLayout()
        Me.pnlInstallManual.SuspendLayout()
        Me.gbInstallAutomatic.SuspendLayout()
        CType(Me.pbCheckMark, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInstallAutomatic.SuspendLayout()
        Me.pnlAutoAtTime.SuspendLayout()
        Me.pnlMonth.SuspendLayout()
        Me.pnlOnTheInterval.SuspendLayout()
        Me.pnlDays.SuspendLayout()
        Me.gbManualOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbInstallManual
        '
        Me.gbInstallManual.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbInstallManual.Controls.Add(Me.pnlInstallManual)
        Me.gbInstallManual.Controls.Add(Me.rdoNotifyInstall)
        Me.gbInstallManual.Location = New System.Drawing.Point(3, 177)
        Me.gbInstallManual.Name = "gbInstallManual"
        Me.gbInstallManual.Size = New System.Drawing.Size(445, 94)
        Me.gbInstallManual.TabIndex = 3
        Me.gbInstallManual.TabStop = False
        '
        'pnlInstallManual
        '
        Me.pnlInstallManual.Controls.Add(Me.Label4)
        Me.pnlInstallManual.Controls.Add(Me.cboNotifyPeriod)
        Me.pnlInstallManual.Enabled = False
        Me.pnlInstallManual.Location = New System.Drawing.Point(27, 44)
        Me.pnlInstallManual.Name = "pnlInstallManual"
        Me.pnlInstallManual.Size = New System.Drawing.Size(378, 39)
        Me.pnlInstallManual.TabIndex = 15
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 7)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(116, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Remind me once every"
        '
        'cboNotifyPeriod
        '
        Me.cboNotifyPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNotifyPeriod.FormattingEnabled = True
        Me.cboNotifyPeriod.Items.AddRange(New Object() {"Hour", "Day", "Week", "Month"})
        Me.cboNotifyPeriod.Location = New System.Drawing.Point(125, 4)
        Me.cboNotifyPeriod.Name = "cboNotifyPeriod"
        Me.cboNotifyPeriod.Size = New System.Drawing.Size(86, 21)
        Me.cboNotifyPeriod.TabIndex = 0
        '
        'rdoNotifyInstall
        '
        Me.rdoNotifyInstall.Location = New System.Drawing.Point(6, 11)
        Me.rdoNotifyInstall.Name = "rdoNotifyInstall"
        Me.rdoNotifyInstall.Size = New System.Drawing.Size(325, 39)
        Me.rdoNotifyInstall.TabIndex = 9
        Me.rdoNotifyInstall.TabStop = True
        Me.rdoNotifyInstall.Text = "Notify me when updates are ready to install and I will choose when to install the" & _
            "m"
        Me.rdoNotifyInstall.UseVisualStyleBackColor = True
        '
        'chkInstallPassword
        '
        Me.chkInstallPassword.AutoSize = True
        Me.chkInstallPassword.Location = New System.Drawing.Point(27, 19)
        Me.chkInstallPassword.Name = "chkInstallPassword"
        Me.chkInstallPassword.Size = New System.Drawing.Size(251, 17)
        Me.chkInstallPassword.TabIndex = 1
        Me.chkInstallPassword.Text = "Require a password to install updates manually"
        Me.chkInstallPassword.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(50, 43)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Password:"
        '
        'txtInstallPassword
        '
        Me.txtInstallPassword.Enabled = False
        Me.txtInstallPassword.Location = New System.Drawing.Point(112, 40)
        Me.txtInstallPassword.MaxLength = 100
        Me.txtInstallPassword.Name = "txtInstallPassword"
        Me.txtInstallPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtInstallPassword.Size = New System.Drawing.Size(141, 21)
        Me.txtInstallPassword.TabIndex = 2
        '
        'gbInstallAutomatic
        '
        Me.gbInstallAutomatic.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbInstallAutomatic.Controls.Add(Me.pbCheckMark)
        Me.gbInstallAutomatic.Controls.Add(Me.pnlInstallAutomatic)
        Me.gbInstallAutomatic.Controls.Add(Me.rdoAutomaticInstall)
        Me.gbInstallAutomatic.Location = New System.Drawing.Point(3, 3)
        Me.gbInstallAutomatic.Name = "gbInstallAutomatic"
        Me.gbInstallAutomatic.Size = New System.Drawing.Size(445, 168)
        Me.gbInstallAutomatic.TabIndex = 2
        Me.gbInstallAutomatic.TabStop = False
        '
        'pbCheckMark
        '
        Me.pbCheckMark.Location = New System.Drawing.Point(183, 14)
        Me.pbCheckMark.Name = "pbCheckMark"
        Me.pbCheckMark.Size = New System.Drawing.Size(24, 24)
        Me.pbCheckMark.TabIndex = 10
        Me.pbCheckMark.TabStop = False
        '
        'pnlInstallAutomatic
        '
        Me.pnlInstallAutomatic.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlInstallAutomatic.Controls.Add(Me.pnlAutoAtTime)
        Me.pnlInstallAutomatic.Controls.Add(Me.txtWindowsUsername)
        Me.pnlInstallAutomatic.Controls.Add(Me.Label31)
        Me.pnlInstallAutomatic.Controls.Add(Me.Label2)
        Me.pnlInstallAutomatic.Controls.Add(Me.cboAutoPeriod)
        Me.pnlInstallAutomatic.Controls.Add(Me.pnlMonth)
        Me.pnlInstallAutomatic.Controls.Add(Me.pnlDays)
        Me.pnlInstallAutomatic.Location = New System.Drawing.Point(27, 44)
        Me.pnlInstallAutomatic.Name = "pnlInstallAutomatic"
        Me.pnlInstallAutomatic.Size = New System.Drawing.Size(412, 112)
        Me.pnlInstallAutomatic.TabIndex = 9
        '
        'pnlAutoAtTime
        '
        Me.pnlAutoAtTime.Controls.Add(Me.dtpAutoTime)
        Me.pnlAutoAtTime.Controls.Add(Me.Label3)
        Me.pnlAutoAtTime.Location = New System.Drawing.Point(133, 25)
        Me.pnlAutoAtTime.Name = "pnlAutoAtTime"
        Me.pnlAutoAtTime.Size = New System.Drawing.Size(106, 27)
        Me.pnlAutoAtTime.TabIndex = 13
        '
        'dtpAutoTime
        '
        Me.dtpAutoTime.CustomFormat = "h:mm tt"
        Me.dtpAutoTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpAutoTime.Location = New System.Drawing.Point(21, 0)
        Me.dtpAutoTime.Name = "dtpAutoTime"
        Me.dtpAutoTime.ShowUpDown = True
        Me.dtpAutoTime.Size = New System.Drawing.Size(79, 21)
        Me.dtpAutoTime.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(1, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "at"
        '
        'txtWindowsUsername
        '
        Me.txtWindowsUsername.Location = New System.Drawing.Point(150, 106)
        Me.txtWindowsUsername.Name = "txtWindowsUsername"
        Me.txtWindowsUsername.Size = New System.Drawing.Size(149, 21)
        Me.txtWindowsUsername.TabIndex = 11
        Me.txtWindowsUsername.Visible = False
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(3, 109)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(135, 13)
        Me.Label31.TabIndex = 10
        Me.Label31.Text = "Run as this Windows User:"
        Me.Label31.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(147, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Automatically install updates:"
        '
        'cboAutoPeriod
        '
        Me.cboAutoPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAutoPeriod.FormattingEnabled = True
        Me.cboAutoPeriod.Items.AddRange(New Object() {"Daily/Weekly", "Monthly", "At System Startup", "At Logon"})
        Me.cboAutoPeriod.Location = New System.Drawing.Point(6, 25)
        Me.cboAutoPeriod.Name = "cboAutoPeriod"
        Me.cboAutoPeriod.Size = New System.Drawing.Size(121, 21)
        Me.cboAutoPeriod.TabIndex = 1
        '
        'pnlMonth
        '
        Me.pnlMonth.Controls.Add(Me.cboAutoMonthDay)
        Me.pnlMonth.Controls.Add(Me.rdoOnTheInterval)
        Me.pnlMonth.Controls.Add(Me.rdoOnThisDay)
        Me.pnlMonth.Controls.Add(Me.pnlOnTheInterval)
        Me.pnlMonth.Location = New System.Drawing.Point(6, 52)
        Me.pnlMonth.Name = "pnlMonth"
        Me.pnlMonth.Size = New System.Drawing.Size(372, 52)
        Me.pnlMonth.TabIndex = 4
        '
        'cboAutoMonthDay
        '
        Me.cboAutoMonthDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAutoMonthDay.FormattingEnabled = True
        Me.cboAutoMonthDay.Location = New System.Drawing.Point(85, 2)
        Me.cboAutoMonthDay.Name = "cboAutoMonthDay"
        Me.cboAutoMonthDay.Size = New System.Drawing.Size(54, 21)
        Me.cboAutoMonthDay.TabIndex = 1
        '
        'rdoOnTheInterval
        '
        Me.rdoOnTheInterval.AutoSize = True
        Me.rdoOnTheInterval.Location = New System.Drawing.Point(4, 26)
        Me.rdoOnTheInterval.Name = "rdoOnTheInterval"
        Me.rdoOnTheInterval.Size = New System.Drawing.Size(58, 17)
        Me.rdoOnTheInterval.TabIndex = 2
        Me.rdoOnTheInterval.Text = "On the"
        Me.rdoOnTheInterval.UseVisualStyleBackColor = True
        '
        'rdoOnThisDay
        '
        Me.rdoOnThisDay.AutoSize = True
        Me.rdoOnThisDay.Checked = True
        Me.rdoOnThisDay.Location = New System.Drawing.Point(4, 3)
        Me.rdoOnThisDay.Name = "rdoOnThisDay"
        Me.rdoOnThisDay.Size = New System.Drawing.Size(80, 17)
        Me.rdoOnThisDay.TabIndex = 0
        Me.rdoOnThisDay.TabStop = True
        Me.rdoOnThisDay.Text = "On this day"
        Me.rdoOnThisDay.UseVisualStyleBackColor = True
        '
        'pnlOnTheInterval
        '
        Me.pnlOnTheInterval.Controls.Add(Me.cboAutoMonthDayInstance)
        Me.pnlOnTheInterval.Controls.Add(Me.Label30)
        Me.pnlOnTheInterval.Controls.Add(Me.cboAutoMonthDayOfWeek)
        Me.pnlOnTheInterval.Enabled = False
        Me.pnlOnTheInterval.Location = New System.Drawing.Point(85, 24)
        Me.pnlOnTheInterval.Name = "pnlOnTheInterval"
        Me.pnlOnTheInterval.Size = New System.Drawing.Size(281, 25)
        Me.pnlOnTheInterval.TabIndex = 6
        '
        'cboAutoMonthDayInstance
        '
        Me.cboAutoMonthDayInstance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAutoMonthDayInstance.FormattingEnabled = True
        Me.cboAutoMonthDayInstance.Location = New System.Drawing.Point(0, 2)
        Me.cboAutoMonthDayInstance.Name = "cboAutoMonthDayInstance"
        Me.cboAutoMonthDayInstance.Size = New System.Drawing.Size(76, 21)
        Me.cboAutoMonthDayInstance.TabIndex = 0
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(180, 5)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(69, 13)
        Me.Label30.TabIndex = 5
        Me.Label30.Text = "of the month"
        '
        'cboAutoMonthDayOfWeek
        '
        Me.cboAutoMonthDayOfWeek.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAutoMonthDayOfWeek.FormattingEnabled = True
        Me.cboAutoMonthDayOfWeek.Location = New System.Drawing.Point(82, 2)
        Me.cboAutoMonthDayOfWeek.Name = "cboAutoMonthDayOfWeek"
        Me.cboAutoMonthDayOfWeek.Size = New System.Drawing.Size(92, 21)
        Me.cboAutoMonthDayOfWeek.TabIndex = 1
        '
        'pnlDays
        '
        Me.pnlDays.Controls.Add(Me.chkDay6)
        Me.pnlDays.Controls.Add(Me.chkDay5)
        Me.pnlDays.Controls.Add(Me.chkDay4)
        Me.pnlDays.Controls.Add(Me.chkDay3)
        Me.pnlDays.Controls.Add(Me.chkDay2)
        Me.pnlDays.Controls.Add(Me.chkDay1)
        Me.pnlDays.Controls.Add(Me.chkDay0)
        Me.pnlDays.Controls.Add(Me.Label29)
        Me.pnlDays.Location = New System.Drawing.Point(6, 52)
        Me.pnlDays.Name = "pnlDays"
        Me.pnlDays.Size = New System.Drawing.Size(372, 52)
        Me.pnlDays.TabIndex = 3
        '
        'chkDay6
        '
        Me.chkDay6.AutoSize = True
        Me.chkDay6.Location = New System.Drawing.Point(322, 22)
        Me.chkDay6.Name = "chkDay6"
        Me.chkDay6.Size = New System.Drawing.Size(44, 17)
        Me.chkDay6.TabIndex = 6
        Me.chkDay6.Text = "Sat"
        Me.chkDay6.UseVisualStyleBackColor = True
        '
        'chkDay5
        '
        Me.chkDay5.AutoSize = True
        Me.chkDay5.Location = New System.Drawing.Point(277, 22)
        Me.chkDay5.Name = "chkDay5"
        Me.chkDay5.Size = New System.Drawing.Size(38, 17)
        Me.chkDay5.TabIndex = 5
        Me.chkDay5.Text = "Fri"
        Me.chkDay5.UseVisualStyleBackColor = True
        '
        'chkDay4
        '
        Me.chkDay4.AutoSize = True
        Me.chkDay4.Location = New System.Drawing.Point(224, 22)
        Me.chkDay4.Name = "chkDay4"
        Me.chkDay4.Size = New System.Drawing.Size(44, 17)
        Me.chkDay4.TabIndex = 4
        Me.chkDay4.Text = "Thu"
        Me.chkDay4.UseVisualStyleBackColor = True
        '
        'chkDay3
        '
        Me.chkDay3.AutoSize = True
        Me.chkDay3.Location = New System.Drawing.Point(167, 22)
        Me.chkDay3.Name = "chkDay3"
        Me.chkDay3.Size = New System.Drawing.Size(48, 17)
        Me.chkDay3.TabIndex = 3
        Me.chkDay3.Text = "Wed"
        Me.chkDay3.UseVisualStyleBackColor = True
        '
        'chkDay2
        '
        Me.chkDay2.AutoSize = True
        Me.chkDay2.Location = New System.Drawing.Point(114, 22)
        Me.chkDay2.Name = "chkDay2"
        Me.chkDay2.Size = New System.Drawing.Size(44, 17)
        Me.chkDay2.TabIndex = 2
        Me.chkDay2.Text = "Tue"
        Me.chkDay2.UseVisualStyleBackColor = True
        '
        'chkDay1
        '
        Me.chkDay1.AutoSize = True
        Me.chkDay1.Location = New System.Drawing.Point(59, 22)
        Me.chkDay1.Name = "chkDay1"
        Me.chkDay1.Size = New System.Drawing.Size(46, 17)
        Me.chkDay1.TabIndex = 1
        Me.chkDay1.Text = "Mon"
        Me.chkDay1.UseVisualStyleBackColor = True
        '
        'chkDay0
        '
        Me.chkDay0.AutoSize = True
        Me.chkDay0.Location = New System.Drawing.Point(6, 22)
        Me.chkDay0.Name = "chkDay0"
        Me.chkDay0.Size = New System.Drawing.Size(44, 17)
        Me.chkDay0.TabIndex = 0
        Me.chkDay0.Text = "Sun"
        Me.chkDay0.UseVisualStyleBackColor = True
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(3, 4)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(81, 13)
        Me.Label29.TabIndex = 6
        Me.Label29.Text = "On these days:"
        '
        'rdoAutomaticInstall
        '
        Me.rdoAutomaticInstall.AutoSize = True
        Me.rdoAutomaticInstall.Checked = True
        Me.rdoAutomaticInstall.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoAutomaticInstall.Location = New System.Drawing.Point(6, 17)
        Me.rdoAutomaticInstall.Name = "rdoAutomaticInstall"
        Me.rdoAutomaticInstall.Size = New System.Drawing.Size(171, 17)
        Me.rdoAutomaticInstall.TabIndex = 4
        Me.rdoAutomaticInstall.TabStop = True
        Me.rdoAutomaticInstall.Text = "Automatic (recommended)"
        Me.rdoAutomaticInstall.UseVisualStyleBackColor = True
        '
        'gbManualOptions
        '
        Me.gbManualOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbManualOptions.Controls.Add(Me.chkInstallPassword)
        Me.gbManualOptions.Controls.Add(Me.txtInstallPassword)
        Me.gbManualOptions.Controls.Add(Me.Label5)
        Me.gbManualOptions.Location = New System.Drawing.Point(3, 277)
        Me.gbManualOptions.Name = "gbManualOptions"
        Me.gbManualOptions.Size = New System.Drawing.Size(445, 70)
        Me.gbManualOptions.TabIndex = 14
        Me.gbManualOptions.TabStop = False
        '
        'ctlInstallSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbManualOptions)
        Me.Controls.Add(Me.gbInstallManual)
        Me.Controls.Add(Me.gbInstallAutomatic)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ctlInstallSettings"
        Me.Size = New System.Drawing.Size(451, 356)
        Me.gbInstallManual.ResumeLayout(False)
        Me.pnlInstallManual.ResumeLayout(False)
        Me.pnlInstallManual.PerformLayout()
        Me.gbInstallAutomatic.ResumeLayout(False)
        Me.gbInstallAutomatic.PerformLayout()
        CType(Me.pbCheckMark, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInstallAutomatic.ResumeLayout(False)
        Me.pnlInstallAutomatic.PerformLayout()
        Me.pnlAutoAtTime.ResumeLayout(False)
        Me.pnlAutoAtTime.PerformLayout()
        Me.pnlMonth.ResumeLayout(False)
        Me.pnlMonth.PerformLayout()
        Me.pnlOnTheInterval.ResumeLayout(False)
        Me.pnlOnTheInterval.PerformLayout()
        Me.pnlDays.ResumeLayout(False)
        Me.pnlDays.PerformLayout()
        Me.gbManualOptions.ResumeLayout(False)
        Me.gbManualOptions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbInstallManual As System.Windows.Forms.GroupBox
    Friend WithEvents pnlInstallManual As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkInstallPassword As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtInstallPassword As System.Windows.Forms.TextBox
    Friend WithEvents cboNotifyPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents rdoNotifyInstall As System.Windows.Forms.RadioButton
    Friend WithEvents gbInstallAutomatic As System.Windows.Forms.GroupBox
    Friend WithEvents pbCheckMark As System.Windows.Forms.PictureBox
    Friend WithEvents pnlInstallAutomatic As System.Windows.Forms.Panel
    Friend WithEvents pnlAutoAtTime As System.Windows.Forms.Panel
    Friend WithEvents dtpAutoTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtWindowsUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboAutoPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents pnlMonth As System.Windows.Forms.Panel
    Friend WithEvents pnlOnTheInterval As System.Windows.Forms.Panel
    Friend WithEvents cboAutoMonthDayInstance As System.Windows.Forms.ComboBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents cboAutoMonthDayOfWeek As System.Windows.Forms.ComboBox
    Friend WithEvents cboAutoMonthDay As System.Windows.Forms.ComboBox
    Friend WithEvents rdoOnTheInterval As System.Windows.Forms.RadioButton
    Friend WithEvents rdoOnThisDay As System.Windows.Forms.RadioButton
    Friend WithEvents pnlDays As System.Windows.Forms.Panel
    Friend WithEvents chkDay6 As System.Windows.Forms.CheckBox
    Friend WithEvents chkDay5 As System.Windows.Forms.CheckBox
    Friend WithEvents chkDay4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkDay3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkDay2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkDay1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkDay0 As System.Windows.Forms.CheckBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents rdoAutomaticInstall As System.Windows.Forms.RadioButton
    Friend WithEvents gbManualOptions As System.Windows.Forms.GroupBox

End Class
