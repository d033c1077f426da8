Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlTop = New Misario.Windows.Controls.ThemedPanel()
        Me.pbStatusIcon = New Misario.Windows.Controls.Animation.AnimatedIcon()
        Me.lblAppTitle = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me._DownloadProgress = New ctlDownloadProgress()
        Me.lblSupportMode = New System.Windows.Forms.Label()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tpSettings = New System.Windows.Forms.TabPage()
        Me._InstallSettingsCtl = New Misario.Updates.ctlInstallSettings()
        Me.pnlScheduledTime = New System.Windows.Forms.Panel()
        Me.lblNextAutoInstallDate = New System.Windows.Forms.Label()
        Me.txtNextAutoInstallDate = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnSetAdministrationPassword = New System.Windows.Forms.Button()
        Me.tpUpdates = New System.Windows.Forms.TabPage()
        Me.splitconHistory = New System.Windows.Forms.SplitContainer()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lvReadyToInstall = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
        Me.CtlButtonStrip2 = New Misario.Windows.Controls.ctlButtonStrip()
        Me.btnInstallUpdates = New System.Windows.Forms.Button()
        Me.gbUpdateHistory = New System.Windows.Forms.GroupBox()
        Me.lvUpdateHistory = New System.Windows.Forms.ListView()
        Me.chVersion = New System.Windows.Forms.ColumnHeader()
        Me.chDateReleased = New System.Windows.Forms.ColumnHeader()
        Me.chDateReceived = New System.Windows.Forms.ColumnHeader()
        Me.chDateInstalled = New System.Windows.Forms.ColumnHeader()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCheckForUpdates = New System.Windows.Forms.Button()
        Me.tpRegistration = New System.Windows.Forms.TabPage()
        Me.gbCustomerInfo = New System.Windows.Forms.GroupBox()
        Me._CustomerInfoCtl = New Misario.Updates.ctlCustomerInfo()
        Me.btnRefreshLicense = New System.Windows.Forms.Button()
        Me.tpAbout = New System.Windows.Forms.TabPage()
        Me.pbMisarioLogo = New Misario.Windows.Controls.Animation.AnimatedIcon()
        Me.LabelProductName = New CharacterDetectingLabel()
        Me.LabelDescription = New CharacterDetectingLabel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblPhoneNumbers = New CharacterDetectingLabel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblFaxNumber = New CharacterDetectingLabel()
        Me.linkEmail = New System.Windows.Forms.LinkLabel()
        Me.linkWebsite = New System.Windows.Forms.LinkLabel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.linkRemoteSupport = New System.Windows.Forms.LinkLabel()
        Me.linkMinRequirements = New System.Windows.Forms.LinkLabel()
        Me.btnSupportTest = New System.Windows.Forms.Button()
        Me.btnDScore = New System.Windows.Forms.Button()
        Me.CtlButtonStrip1 = New Misario.Windows.Controls.ctlButtonStrip()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.ctxTrayIcon = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdates = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDiagnostics = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExitAndRestart = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxReadyToInstall = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miInstallSingleUpdateNow = New System.Windows.Forms.ToolStripMenuItem()
        Me.miInstallAllUpdatesNow = New System.Windows.Forms.ToolStripMenuItem()
        Me.miReadyReleaseNotes = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxInstalled = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miReinstallNow = New System.Windows.Forms.ToolStripMenuItem()
        Me.miInstalledReleaseNotes = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ilMessages = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.pbStatusIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbMisarioLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTop.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.splitconHistory.Panel1.SuspendLayout()
        Me.splitconHistory.Panel2.SuspendLayout()
        Me.splitconHistory.SuspendLayout()
        Me.CtlButtonStrip1.SuspendLayout()
        Me.CtlButtonStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop: status icon, application title, status line, download progress, support mode
        '
        Me.pnlTop.Controls.Add(Me.pbStatusIcon)
        Me.pnlTop.Controls.Add(Me.lblAppTitle)
        Me.pnlTop.Controls.Add(Me.lblStatus)
        Me.pnlTop.Controls.Add(Me._DownloadProgress)
        Me.pnlTop.Controls.Add(Me.lblSupportMode)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(484, 64)
        Me.pbStatusIcon.Location = New System.Drawing.Point(8, 8)
        Me.pbStatusIcon.Name = "pbStatusIcon"
        Me.pbStatusIcon.Size = New System.Drawing.Size(48, 48)
        Me.pbStatusIcon.TabStop = False
        Me.lblAppTitle.AutoSize = True
        Me.lblAppTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblAppTitle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblAppTitle.Location = New System.Drawing.Point(64, 8)
        Me.lblAppTitle.Name = "lblAppTitle"
        Me.lblAppTitle.Text = "Misario Update Console"
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.Location = New System.Drawing.Point(64, 30)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(260, 28)
        Me.lblStatus.Text = "Starting..."
        Me._DownloadProgress.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me._DownloadProgress.Location = New System.Drawing.Point(170, 16)
        Me._DownloadProgress.Name = "_DownloadProgress"
        Me._DownloadProgress.Size = New System.Drawing.Size(313, 46)
        Me._DownloadProgress.Visible = False
        Me.lblSupportMode.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.lblSupportMode.AutoSize = True
        Me.lblSupportMode.BackColor = System.Drawing.Color.Transparent
        Me.lblSupportMode.ForeColor = System.Drawing.Color.Red
        Me.lblSupportMode.Location = New System.Drawing.Point(392, 4)
        Me.lblSupportMode.Name = "lblSupportMode"
        Me.lblSupportMode.Text = "Support Mode"
        Me.lblSupportMode.Visible = False
        '
        'tabMain: the page order is enumTabs (Settings, Updates, Enrollment, About)
        '
        Me.tabMain.Controls.Add(Me.tpSettings)
        Me.tabMain.Controls.Add(Me.tpUpdates)
        Me.tabMain.Controls.Add(Me.tpRegistration)
        Me.tabMain.Controls.Add(Me.tpAbout)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.TabIndex = 0
        '
        'tpSettings
        '
        Me.tpSettings.Controls.Add(Me._InstallSettingsCtl)
        Me.tpSettings.Controls.Add(Me.pnlScheduledTime)
        Me.tpSettings.Controls.Add(Me.Label1)
        Me.tpSettings.Controls.Add(Me.Label2)
        Me.tpSettings.Controls.Add(Me.btnSetAdministrationPassword)
        Me.tpSettings.Name = "tpSettings"
        Me.tpSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSettings.Text = "Settings"
        Me.tpSettings.UseVisualStyleBackColor = True
        Me._InstallSettingsCtl.Location = New System.Drawing.Point(6, 6)
        Me._InstallSettingsCtl.Name = "_InstallSettingsCtl"
        Me._InstallSettingsCtl.Size = New System.Drawing.Size(451, 392)
        Me._InstallSettingsCtl.TabIndex = 0
        Me.pnlScheduledTime.Controls.Add(Me.lblNextAutoInstallDate)
        Me.pnlScheduledTime.Controls.Add(Me.txtNextAutoInstallDate)
        Me.pnlScheduledTime.Location = New System.Drawing.Point(6, 400)
        Me.pnlScheduledTime.Name = "pnlScheduledTime"
        Me.pnlScheduledTime.Size = New System.Drawing.Size(451, 26)
        Me.pnlScheduledTime.Visible = False
        Me.lblNextAutoInstallDate.AutoSize = True
        Me.lblNextAutoInstallDate.Location = New System.Drawing.Point(3, 6)
        Me.lblNextAutoInstallDate.Name = "lblNextAutoInstallDate"
        Me.lblNextAutoInstallDate.Text = "Next automatic install:"
        Me.txtNextAutoInstallDate.Location = New System.Drawing.Point(140, 3)
        Me.txtNextAutoInstallDate.Name = "txtNextAutoInstallDate"
        Me.txtNextAutoInstallDate.ReadOnly = True
        Me.txtNextAutoInstallDate.Size = New System.Drawing.Size(300, 20)
        Me.txtNextAutoInstallDate.TabStop = False
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(8, 432)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Administration"
        Me.Label2.Location = New System.Drawing.Point(8, 450)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(270, 30)
        Me.Label2.Text = "A password keeps others from changing these settings."
        Me.btnSetAdministrationPassword.Location = New System.Drawing.Point(290, 450)
        Me.btnSetAdministrationPassword.Name = "btnSetAdministrationPassword"
        Me.btnSetAdministrationPassword.Size = New System.Drawing.Size(167, 23)
        Me.btnSetAdministrationPassword.TabIndex = 1
        Me.btnSetAdministrationPassword.Text = "Set Administration Password..."
        Me.btnSetAdministrationPassword.UseVisualStyleBackColor = True
        '
        'tpUpdates: ready-to-install list above the installed history
        '
        Me.tpUpdates.Controls.Add(Me.splitconHistory)
        Me.tpUpdates.Controls.Add(Me.Panel1)
        Me.tpUpdates.Name = "tpUpdates"
        Me.tpUpdates.Padding = New System.Windows.Forms.Padding(3)
        Me.tpUpdates.Text = "Updates"
        Me.tpUpdates.UseVisualStyleBackColor = True
        Me.splitconHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitconHistory.Name = "splitconHistory"
        Me.splitconHistory.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.splitconHistory.Panel1.Controls.Add(Me.lvReadyToInstall)
        Me.splitconHistory.Panel1.Controls.Add(Me.Label6)
        Me.splitconHistory.Panel1.Controls.Add(Me.CtlButtonStrip2)
        Me.splitconHistory.Panel2.Controls.Add(Me.gbUpdateHistory)
        Me.splitconHistory.Size = New System.Drawing.Size(462, 420)
        Me.splitconHistory.SplitterDistance = 190
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(462, 20)
        Me.Label6.Text = "Updates ready to install"
        Me.lvReadyToInstall.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lvReadyToInstall.ContextMenuStrip = Me.ctxReadyToInstall
        Me.lvReadyToInstall.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvReadyToInstall.FullRowSelect = True
        Me.lvReadyToInstall.HideSelection = False
        Me.lvReadyToInstall.MultiSelect = False
        Me.lvReadyToInstall.Name = "lvReadyToInstall"
        Me.lvReadyToInstall.ShowGroups = True
        Me.lvReadyToInstall.UseCompatibleStateImageBehavior = False
        Me.lvReadyToInstall.View = System.Windows.Forms.View.Details
        Me.ColumnHeader2.Text = "Version"
        Me.ColumnHeader3.Text = "Released"
        Me.ColumnHeader4.Text = "Received"
        Me.CtlButtonStrip2.ButtonSpacing = 5
        Me.CtlButtonStrip2.Controls.Add(Me.btnInstallUpdates)
        Me.CtlButtonStrip2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CtlButtonStrip2.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.CtlButtonStrip2.Name = "CtlButtonStrip2"
        Me.CtlButtonStrip2.Padding = New System.Windows.Forms.Padding(4)
        Me.CtlButtonStrip2.Size = New System.Drawing.Size(462, 32)
        Me.btnInstallUpdates.Name = "btnInstallUpdates"
        Me.btnInstallUpdates.Size = New System.Drawing.Size(130, 23)
        Me.btnInstallUpdates.Text = "&Install Updates Now"
        Me.btnInstallUpdates.UseVisualStyleBackColor = True
        Me.gbUpdateHistory.Controls.Add(Me.lvUpdateHistory)
        Me.gbUpdateHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbUpdateHistory.Name = "gbUpdateHistory"
        Me.gbUpdateHistory.Text = "Installed updates"
        Me.lvUpdateHistory.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chVersion, Me.chDateReleased, Me.chDateReceived, Me.chDateInstalled})
        Me.lvUpdateHistory.ContextMenuStrip = Me.ctxInstalled
        Me.lvUpdateHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvUpdateHistory.FullRowSelect = True
        Me.lvUpdateHistory.HideSelection = False
        Me.lvUpdateHistory.MultiSelect = False
        Me.lvUpdateHistory.Name = "lvUpdateHistory"
        Me.lvUpdateHistory.ShowGroups = True
        Me.lvUpdateHistory.UseCompatibleStateImageBehavior = False
        Me.lvUpdateHistory.View = System.Windows.Forms.View.Details
        Me.chVersion.Text = "Version"
        Me.chDateReleased.Text = "Date Ready"
        Me.chDateReceived.Text = "Received"
        Me.chDateInstalled.Text = "Installed"
        Me.Panel1.Controls.Add(Me.btnCheckForUpdates)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(462, 30)
        Me.btnCheckForUpdates.Location = New System.Drawing.Point(3, 4)
        Me.btnCheckForUpdates.Name = "btnCheckForUpdates"
        Me.btnCheckForUpdates.Size = New System.Drawing.Size(130, 23)
        Me.btnCheckForUpdates.Text = "Check for Updates"
        Me.btnCheckForUpdates.UseVisualStyleBackColor = True
        Me.btnCheckForUpdates.Visible = False
        '
        'tpRegistration
        '
        Me.tpRegistration.Controls.Add(Me.gbCustomerInfo)
        Me.tpRegistration.Controls.Add(Me.btnRefreshLicense)
        Me.tpRegistration.Name = "tpRegistration"
        Me.tpRegistration.Padding = New System.Windows.Forms.Padding(3)
        Me.tpRegistration.Text = "Enrollment"
        Me.tpRegistration.UseVisualStyleBackColor = True
        Me.gbCustomerInfo.Controls.Add(Me._CustomerInfoCtl)
        Me.gbCustomerInfo.Location = New System.Drawing.Point(6, 6)
        Me.gbCustomerInfo.Name = "gbCustomerInfo"
        Me.gbCustomerInfo.Size = New System.Drawing.Size(470, 330)
        Me.gbCustomerInfo.Text = "Customer Information"
        Me._CustomerInfoCtl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._CustomerInfoCtl.Name = "_CustomerInfoCtl"
        Me.btnRefreshLicense.Location = New System.Drawing.Point(337, 344)
        Me.btnRefreshLicense.Name = "btnRefreshLicense"
        Me.btnRefreshLicense.Size = New System.Drawing.Size(130, 23)
        Me.btnRefreshLicense.Text = "Refresh License"
        Me.btnRefreshLicense.UseVisualStyleBackColor = True
        '
        'tpAbout
        '
        Me.tpAbout.Controls.Add(Me.pbMisarioLogo)
        Me.tpAbout.Controls.Add(Me.LabelProductName)
        Me.tpAbout.Controls.Add(Me.LabelDescription)
        Me.tpAbout.Controls.Add(Me.Label4)
        Me.tpAbout.Controls.Add(Me.lblPhoneNumbers)
        Me.tpAbout.Controls.Add(Me.Label5)
        Me.tpAbout.Controls.Add(Me.lblFaxNumber)
        Me.tpAbout.Controls.Add(Me.linkEmail)
        Me.tpAbout.Controls.Add(Me.linkWebsite)
        Me.tpAbout.Controls.Add(Me.GroupBox2)
        Me.tpAbout.Name = "tpAbout"
        Me.tpAbout.Padding = New System.Windows.Forms.Padding(3)
        Me.tpAbout.Text = "About"
        Me.tpAbout.UseVisualStyleBackColor = True
        Me.pbMisarioLogo.Location = New System.Drawing.Point(8, 8)
        Me.pbMisarioLogo.Name = "pbMisarioLogo"
        Me.pbMisarioLogo.Size = New System.Drawing.Size(160, 100)
        Me.pbMisarioLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbMisarioLogo.TabStop = False
        Me.LabelProductName.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LabelProductName.Location = New System.Drawing.Point(176, 8)
        Me.LabelProductName.Name = "LabelProductName"
        Me.LabelProductName.Size = New System.Drawing.Size(290, 50)
        Me.LabelDescription.Location = New System.Drawing.Point(176, 60)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(290, 110)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 180)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Phone:"
        Me.lblPhoneNumbers.Location = New System.Drawing.Point(60, 180)
        Me.lblPhoneNumbers.Name = "lblPhoneNumbers"
        Me.lblPhoneNumbers.Size = New System.Drawing.Size(200, 16)
        Me.lblPhoneNumbers.Text = "555-0100"
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 200)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Fax:"
        Me.lblFaxNumber.Location = New System.Drawing.Point(60, 200)
        Me.lblFaxNumber.Name = "lblFaxNumber"
        Me.lblFaxNumber.Size = New System.Drawing.Size(200, 16)
        Me.lblFaxNumber.Text = "555-0101"
        Me.linkEmail.AutoSize = True
        Me.linkEmail.Location = New System.Drawing.Point(8, 224)
        Me.linkEmail.Name = "linkEmail"
        Me.linkEmail.Text = "info@vendor.example"
        Me.linkWebsite.AutoSize = True
        Me.linkWebsite.Location = New System.Drawing.Point(8, 244)
        Me.linkWebsite.Name = "linkWebsite"
        Me.linkWebsite.Text = "www.vendor.example"
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.linkRemoteSupport)
        Me.GroupBox2.Controls.Add(Me.linkMinRequirements)
        Me.GroupBox2.Controls.Add(Me.btnSupportTest)
        Me.GroupBox2.Controls.Add(Me.btnDScore)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 270)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(461, 120)
        Me.GroupBox2.Text = "Support"
        Me.Label9.Location = New System.Drawing.Point(8, 18)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(440, 30)
        Me.Label9.Text = "Support may ask you to start a remote support session or to run the diagnostics below."
        Me.linkRemoteSupport.AutoSize = True
        Me.linkRemoteSupport.Location = New System.Drawing.Point(8, 52)
        Me.linkRemoteSupport.Name = "linkRemoteSupport"
        Me.linkRemoteSupport.Text = "Start a remote support session"
        Me.linkMinRequirements.AutoSize = True
        Me.linkMinRequirements.Location = New System.Drawing.Point(8, 72)
        Me.linkMinRequirements.Name = "linkMinRequirements"
        Me.linkMinRequirements.Text = "Minimum system requirements"
        Me.btnSupportTest.Location = New System.Drawing.Point(318, 52)
        Me.btnSupportTest.Name = "btnSupportTest"
        Me.btnSupportTest.Size = New System.Drawing.Size(130, 26)
        Me.btnSupportTest.Text = "Diagnostics"
        Me.btnSupportTest.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSupportTest.UseVisualStyleBackColor = True
        Me.btnSupportTest.Visible = False
        Me.btnDScore.Location = New System.Drawing.Point(318, 84)
        Me.btnDScore.Name = "btnDScore"
        Me.btnDScore.Size = New System.Drawing.Size(130, 26)
        Me.btnDScore.Text = "DScore"
        Me.btnDScore.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDScore.UseVisualStyleBackColor = True
        '
        'CtlButtonStrip1: OK, Cancel, Apply
        '
        Me.CtlButtonStrip1.ButtonSpacing = 5
        Me.CtlButtonStrip1.Controls.Add(Me.btnOK)
        Me.CtlButtonStrip1.Controls.Add(Me.btnCancel)
        Me.CtlButtonStrip1.Controls.Add(Me.btnApply)
        Me.CtlButtonStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CtlButtonStrip1.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.CtlButtonStrip1.Name = "CtlButtonStrip1"
        Me.CtlButtonStrip1.Padding = New System.Windows.Forms.Padding(6)
        Me.CtlButtonStrip1.Size = New System.Drawing.Size(484, 36)
        Me.CtlButtonStrip1.UseTheming = True
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.Text = "&Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'ctxTrayIcon
        '
        Me.ctxTrayIcon.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSettings, Me.mnuUpdates, Me.mnuAbout, Me.mnuDiagnostics, Me.ToolStripMenuItem2, Me.mnuExitAndRestart, Me.mnuExit})
        Me.ctxTrayIcon.Name = "ctxTrayIcon"
        Me.mnuSettings.Name = "mnuSettings"
        Me.mnuSettings.Text = "&Settings"
        Me.mnuSettings.Font = New System.Drawing.Font(Me.ctxTrayIcon.Font, System.Drawing.FontStyle.Bold)
        Me.mnuUpdates.Name = "mnuUpdates"
        Me.mnuUpdates.Text = "&Updates"
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Text = "&About"
        Me.mnuDiagnostics.Name = "mnuDiagnostics"
        Me.mnuDiagnostics.Text = "&Diagnostics"
        Me.mnuDiagnostics.Visible = False
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.mnuExitAndRestart.Name = "mnuExitAndRestart"
        Me.mnuExitAndRestart.Text = "Exit and &Restart"
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Text = "E&xit"
        '
        'ctxReadyToInstall
        '
        Me.ctxReadyToInstall.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miInstallSingleUpdateNow, Me.miInstallAllUpdatesNow, Me.miReadyReleaseNotes})
        Me.ctxReadyToInstall.Name = "ctxReadyToInstall"
        Me.miInstallSingleUpdateNow.Name = "miInstallSingleUpdateNow"
        Me.miInstallSingleUpdateNow.Text = "Install this update now"
        Me.miInstallAllUpdatesNow.Name = "miInstallAllUpdatesNow"
        Me.miInstallAllUpdatesNow.Text = "Install all updates now"
        Me.miReadyReleaseNotes.Name = "miReadyReleaseNotes"
        Me.miReadyReleaseNotes.Text = "View release notes"
        '
        'ctxInstalled
        '
        Me.ctxInstalled.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miReinstallNow, Me.miInstalledReleaseNotes})
        Me.ctxInstalled.Name = "ctxInstalled"
        Me.miReinstallNow.Name = "miReinstallNow"
        Me.miReinstallNow.Text = "Reinstall this update now"
        Me.miInstalledReleaseNotes.Name = "miInstalledReleaseNotes"
        Me.miInstalledReleaseNotes.Text = "View release notes"
        '
        'ilMessages
        '
        Me.ilMessages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilMessages.ImageSize = New System.Drawing.Size(16, 16)
        '
        'frmMain: starts minimised and out of the taskbar; ShowMe and HideMe switch it
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 620)
        Me.ControlBox = False
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.CtlButtonStrip1)
        Me.Name = "frmMain"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Misario Update Console"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        CType(Me.pbStatusIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbMisarioLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTop.PerformLayout()
        Me.splitconHistory.Panel1.ResumeLayout(False)
        Me.splitconHistory.Panel2.ResumeLayout(False)
        Me.splitconHistory.ResumeLayout(False)
        Me.CtlButtonStrip1.ResumeLayout(False)
        Me.CtlButtonStrip2.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub


    Friend WithEvents CtlButtonStrip1 As Misario.Windows.Controls.ctlButtonStrip
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tpSettings As System.Windows.Forms.TabPage
    Friend WithEvents tpUpdates As System.Windows.Forms.TabPage
    Friend WithEvents pnlTop As Misario.Windows.Controls.ThemedPanel
    Friend WithEvents lvUpdateHistory As System.Windows.Forms.ListView
    Friend WithEvents chVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDateReceived As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDateInstalled As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tpRegistration As System.Windows.Forms.TabPage
    Friend WithEvents ctxTrayIcon As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExitAndRestart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tpAbout As System.Windows.Forms.TabPage
    Friend WithEvents pbMisarioLogo As Misario.Windows.Controls.Animation.AnimatedIcon
    Friend WithEvents LabelProductName As CharacterDetectingLabel
    Friend WithEvents _InstallSettingsCtl As Misario.Updates.ctlInstallSettings
    Friend WithEvents pbStatusIcon As Misario.Windows.Controls.Animation.AnimatedIcon
    Friend WithEvents _DownloadProgress As ctlDownloadProgress
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents gbUpdateHistory As System.Windows.Forms.GroupBox
    Friend WithEvents _CustomerInfoCtl As Misario.Updates.ctlCustomerInfo
    Friend WithEvents gbCustomerInfo As System.Windows.Forms.GroupBox
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUpdates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblAppTitle As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSetAdministrationPassword As System.Windows.Forms.Button
    Friend WithEvents LabelDescription As CharacterDetectingLabel
    Friend WithEvents lvReadyToInstall As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDateReleased As System.Windows.Forms.ColumnHeader
    Friend WithEvents ctxReadyToInstall As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miInstallSingleUpdateNow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblNextAutoInstallDate As System.Windows.Forms.Label
    Friend WithEvents txtNextAutoInstallDate As System.Windows.Forms.TextBox
    Friend WithEvents miInstallAllUpdatesNow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents linkEmail As System.Windows.Forms.LinkLabel
    Friend WithEvents linkWebsite As System.Windows.Forms.LinkLabel
    Friend WithEvents lblFaxNumber As CharacterDetectingLabel
    Friend WithEvents lblPhoneNumbers As CharacterDetectingLabel
    Friend WithEvents ilMessages As System.Windows.Forms.ImageList
End Class
