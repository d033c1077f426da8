<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSupportTest
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.CtlButtonStrip1 = New Misario.Windows.Controls.ctlButtonStrip
        Me.btnOK = New System.Windows.Forms.Button
        Me.tabSupport = New System.Windows.Forms.TabControl
        Me.tpTest = New System.Windows.Forms.TabPage
        Me.CtlSelfTest1 = New Misario.Updates.ctlSelfTest
        Me.tpINISettings = New System.Windows.Forms.TabPage
        Me.CtlINISettings1 = New Misario.Updates.ctlINISettings
        Me.tpUpdates = New System.Windows.Forms.TabPage
        Me.CtlUpdateHistoryDiag1 = New Misario.Updates.ctlUpdateHistory
        Me.tpBITS = New System.Windows.Forms.TabPage
        Me.CtlBITSManager1 = New Misario.Updates.ctlBITSManager
        Me.tpCacheViewer = New System.Windows.Forms.TabPage
        Me.CtlCacheViewer1 = New Misario.Updates.ctlCacheViewer
        Me.tpLocks = New System.Windows.Forms.TabPage
        Me.CtlLocks1 = New Misario.Updates.ctlLocks
        Me.tpDownloadHistory = New System.Windows.Forms.TabPage
        Me.CtlDownloadHistory1 = New Misario.Updates.ctlDownloadHistory
        Me.tpScheduler = New System.Windows.Forms.TabPage
        Me.CtlScheduler1 = New Misario.Updates.ctlScheduler
        Me.tpLicensing = New System.Windows.Forms.TabPage
        Me.ctlLicensing1 = New Misario.Updates.ctlLicensing
        Me.CtlButtonStrip1.SuspendLayout()
        Me.tabSupport.SuspendLayout()
        Me.tpTest.SuspendLayout()
        Me.tpINISettings.SuspendLayout()
        Me.tpUpdates.SuspendLayout()
        Me.tpBITS.SuspendLayout()
        Me.tpCacheViewer.SuspendLayout()
        Me.tpLocks.SuspendLayout()
        Me.tpDownloadHistory.SuspendLayout()
        Me.tpScheduler.SuspendLayout()
        Me.tpLicensing.SuspendLayout()
        Me.SuspendLayout()
        '
        'CtlButtonStrip1
        '
        Me.CtlButtonStrip1.ButtonSpacing = 5
        Me.CtlButtonStrip1.Controls.Add(Me.btnOK)
        Me.CtlButtonStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CtlButtonStrip1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtlButtonStrip1.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.CtlButtonStrip1.Location = New System.Drawing.Point(0, 528)
        Me.CtlButtonStrip1.Name = "CtlButtonStrip1"
        Me.CtlButtonStrip1.Padding = New System.Windows.Forms.Padding(6)
        Me.CtlButtonStrip1.Size = New System.Drawing.Size(784, 36)
        Me.CtlButtonStrip1.TabIndex = 4
        Me.CtlButtonStrip1.UseTheming = False
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(703, 7)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'tabSupport
        '
        Me.tabSupport.Controls.Add(Me.tpTest)
        Me.tabSupport.Controls.Add(Me.tpINISettings)
        Me.tabSupport.Controls.Add(Me.tpUpdates)
        Me.tabSupport.Controls.Add(Me.tpBITS)
        Me.tabSupport.Controls.Add(Me.tpCacheViewer)
        Me.tabSupport.Controls.Add(Me.tpLocks)
        Me.tabSupport.Controls.Add(Me.tpDownloadHistory)
        Me.tabSupport.Controls.Add(Me.tpScheduler)
        Me.tabSupport.Controls.Add(Me.tpLicensing)
        Me.tabSupport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabSupport.Location = New System.Drawing.Point(0, 0)
        Me.tabSupport.Name = "tabSupport"
        Me.tabSupport.SelectedIndex = 0
        Me.tabSupport.Size = New System.Drawing.Size(784, 528)
        Me.tabSupport.TabIndex = 6
        '
        'tpTest
        '
        Me.tpTest.Controls.Add(Me.CtlSelfTest1)
        Me.tpTest.Location = New System.Drawing.Point(4, 22)
        Me.tpTest.Name = "tpTest"
        Me.tpTest.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTest.Size = New System.Drawing.Size(776, 502)
        Me.tpTest.TabIndex = 0
        Me.tpTest.Text = "Self Test"
        Me.tpTest.UseVisualStyleBackColor = True
        '
        'CtlSelfTest1
        '
        Me.CtlSelfTest1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlSelfTest1.Location = New System.Drawing.Point(3, 3)
        Me.CtlSelfTest1.Manager = Nothing
        Me.CtlSelfTest1.Name = "CtlSelfTest1"
        Me.CtlSelfTest1.Size = New System.Drawing.Size(770, 496)
        Me.CtlSelfTest1.TabIndex = 0
        '
        'tpINISettings
        '
        Me.tpINISettings.Controls.Add(Me.CtlINISettings1)
        Me.tpINISettings.Location = New System.Drawing.Point(4, 22)
        Me.tpINISettings.Name = "tpINISettings"
        Me.tpINISettings.Padding = New System.Windows.Forms.Padding(3)
        Me.tpINISettings.Size = New System.Drawing.Size(776, 502)
        Me.tpINISettings.TabIndex = 1
        Me.tpINISettings.Text = "INI Settings"
        Me.tpINISettings.UseVisualStyleBackColor = True
        '
        'CtlINISettings1
        '
        Me.CtlINISettings1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlINISettings1.Location = New System.Drawing.Point(3, 3)
        Me.CtlINISettings1.Name = "CtlINISettings1"
        Me.CtlINISettings1.Size = New System.Drawing.Size(770, 496)
        Me.CtlINISettings1.TabIndex = 0
        '
        'tpUpdates
        '
        Me.tpUpdates.Controls.Add(Me.CtlUpdateHistoryDiag1)
        Me.tpUpdates.Location = New System.Drawing.Point(4, 22)
        Me.tpUpdates.Name = "tpUpdates"
        Me.tpUpdates.Size = New System.Drawing.Size(776, 502)
        Me.tpUpdates.TabIndex = 2
        Me.tpUpdates.Text = "Update History"
        Me.tpUpdates.UseVisualStyleBackColor = True
        '
        'CtlUpdateHistoryDiag1
        '
        Me.CtlUpdateHistoryDiag1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlUpdateHistoryDiag1.Location = New System.Drawing.Point(0, 0)
        Me.CtlUpdateHistoryDiag1.Manager = Nothing
        Me.CtlUpdateHistoryDiag1.Name = "CtlUpdateHistoryDiag1"
        Me.CtlUpdateHistoryDiag1.Size = New System.Drawing.Size(776, 502)
        Me.CtlUpdateHistoryDiag1.TabIndex = 0
        '
        'tpBITS
        '
        Me.tpBITS.Controls.Add(Me.CtlBITSManager1)
        Me.tpBITS.Location = New System.Drawing.Point(4, 22)
        Me.tpBITS.Name = "tpBITS"
        Me.tpBITS.Size = New System.Drawing.Size(776, 502)
        Me.tpBITS.TabIndex = 3
        Me.tpBITS.Text = "Download Manager"
        Me.tpBITS.UseVisualStyleBackColor = True
        '
        'CtlBITSManager1
        '
        Me.CtlBITSManager1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlBITSManager1.Location = New System.Drawing.Point(0, 0)
        Me.CtlBITSManager1.Manager = Nothing
        Me.CtlBITSManager1.Name = "CtlBITSManager1"
        Me.CtlBITSManager1.Size = New System.Drawing.Size(776, 502)
        Me.CtlBITSManager1.TabIndex = 0
        '
        'tpCacheViewer
        '
        Me.tpCacheViewer.Controls.Add(Me.CtlCacheViewer1)
        Me.tpCacheViewer.Location = New System.Drawing.Point(4, 22)
        Me.tpCacheViewer.Name = "tpCacheViewer"
        Me.tpCacheViewer.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCacheViewer.Size = New System.Drawing.Size(776, 502)
        Me.tpCacheViewer.TabIndex = 4
        Me.tpCacheViewer.Text = "Data Cache"
        Me.tpCacheViewer.UseVisualStyleBackColor = True
        '
        'CtlCacheViewer1
        '
        Me.CtlCacheViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlCacheViewer1.Location = New System.Drawing.Point(3, 3)
        Me.CtlCacheViewer1.Manager = Nothing
        Me.CtlCacheViewer1.Name = "CtlCacheViewer1"
        Me.CtlCacheViewer1.Size = New System.Drawing.Size(770, 496)
        Me.CtlCacheViewer1.TabIndex = 0
        '
        'tpLocks
        '
        Me.tpLocks.Controls.Add(Me.CtlLocks1)
        Me.tpLocks.Location = New System.Drawing.Point(4, 22)
        Me.tpLocks.Name = "tpLocks"
        Me.tpLocks.Padding = New System.Windows.Forms.Padding(3)
        Me.tpLocks.Size = New System.Drawing.Size(776, 502)
        Me.tpLocks.TabIndex = 5
        Me.tpLocks.Text = "Locks"
        Me.tpLocks.UseVisualStyleBackColor = True
        '
        'CtlLocks1
        '
        Me.CtlLocks1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlLocks1.Location = New System.Drawing.Point(3, 3)
        Me.CtlLocks1.Name = "CtlLocks1"
        Me.CtlLocks1.Size = New System.Drawing.Size(770, 496)
        Me.CtlLocks1.TabIndex = 0
        '
        'tpDownloadHistory
        '
        Me.tpDownloadHistory.Controls.Add(Me.CtlDownloadHistory1)
        Me.tpDownloadHistory.Location = New System.Drawing.Point(4, 22)
        Me.tpDownloadHistory.Name = "tpDownloadHistory"
        Me.tpDownloadHistory.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDownloadHistory.Size = New System.Drawing.Size(776, 502)
        Me.tpDownloadHistory.TabIndex = 6
        Me.tpDownloadHistory.Text = "Download History"
        Me.tpDownloadHistory.UseVisualStyleBackColor = True
        '
        'CtlDownloadHistory1
        '
        Me.CtlDownloadHistory1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlDownloadHistory1.Location = New System.Drawing.Point(3, 3)
        Me.CtlDownloadHistory1.Manager = Nothing
        Me.CtlDownloadHistory1.Name = "CtlDownloadHistory1"
        Me.CtlDownloadHistory1.Size = New System.Drawing.Size(770, 496)
        Me.CtlDownloadHistory1.TabIndex = 0
        '
        'tpScheduler
        '
        Me.tpScheduler.Controls.Add(Me.CtlScheduler1)
        Me.tpScheduler.Location = New System.Drawing.Point(4, 22)
        Me.tpScheduler.Name = "tpScheduler"
        Me.tpScheduler.Size = New System.Drawing.Size(776, 502)
        Me.tpScheduler.TabIndex = 7
        Me.tpScheduler.Text = "Scheduler"
        Me.tpScheduler.UseVisualStyleBackColor = True
        '
        'CtlScheduler1
        '
        Me.CtlScheduler1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlScheduler1.Location = New System.Drawing.Point(0, 0)
        Me.CtlScheduler1.Manager = Nothing
        Me.CtlScheduler1.Name = "CtlScheduler1"
        Me.CtlScheduler1.Size = New System.Drawing.Size(776, 502)
        Me.CtlScheduler1.TabIndex = 0
        '
        'tpLicensing
        '
        Me.tpLicensing.Controls.Add(Me.ctlLicensing1)
        Me.tpLicensing.Location = New System.Drawing.Point(4, 22)
        Me.tpLicensing.Name = "tpLicensing"
        Me.tpLicensing.Padding = New System.Windows.Forms.Padding(3)
        Me.tpLicensing.Size = New System.Drawing.Size(776, 502)
        Me.tpLicensing.TabIndex = 9
        Me.tpLicensing.Text = "Licensing"
        Me.tpLicensing.UseVisualStyleBackColor = True
        '
        'ctlLicensing1
        '
        Me.ctlLicensing1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlLicensing1.Location = New System.Drawing.Point(3, 3)
        Me.ctlLicensing1.Name = "ctlLicensing1"
        Me.ctlLicensing1.Size = New System.Drawing.Size(770, 496)
        Me.ctlLicensing1.TabIndex = 0
        '
        'frmSupportTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 564)
        Me.Controls.Add(Me.tabSupport)
        Me.Controls.Add(Me.CtlButtonStrip1)
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "frmSupportTest"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DUS Diagnostics and Support Administration"
        Me.CtlButtonStrip1.ResumeLayout(False)
        Me.tabSupport.ResumeLayout(False)
        Me.tpTest.ResumeLayout(False)
        Me.tpINISettings.ResumeLayout(False)
        Me.tpUpdates.ResumeLayout(False)
        Me.tpBITS.ResumeLayout(False)
        Me.tpCacheViewer.ResumeLayout(False)
        Me.tpLocks.ResumeLayout(False)
        Me.tpDownloadHistory.ResumeLayout(False)
        Me.tpScheduler.ResumeLayout(False)
        Me.tpLicensing.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CtlButtonStrip1 As Misario.Windows.Controls.ctlButtonStrip
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents tabSupport As System.Windows.Forms.TabControl
    Friend WithEvents tpTest As System.Windows.Forms.TabPage
    Friend WithEvents tpINISettings As System.Windows.Forms.TabPage
    Friend WithEvents tpUpdates As System.Windows.Forms.TabPage
    Friend WithEvents tpBITS As System.Windows.Forms.TabPage
    Friend WithEvents CtlSelfTest1 As Misario.Updates.ctlSelfTest
    Friend WithEvents CtlINISettings1 As Misario.Updates.ctlINISettings
    Friend WithEvents CtlUpdateHistoryDiag1 As Misario.Updates.ctlUpdateHistory
    Friend WithEvents CtlBITSManager1 As Misario.Updates.ctlBITSManager
    Friend WithEvents tpCacheViewer As System.Windows.Forms.TabPage
    Friend WithEvents CtlCacheViewer1 As Misario.Updates.ctlCacheViewer
    Friend WithEvents tpLocks As System.Windows.Forms.TabPage
    Friend WithEvents CtlLocks1 As Misario.Updates.ctlLocks
    Friend WithEvents tpDownloadHistory As System.Windows.Forms.TabPage
    Friend WithEvents CtlDownloadHistory1 As Misario.Updates.ctlDownloadHistory
    Friend WithEvents tpScheduler As System.Windows.Forms.TabPage
    Friend WithEvents CtlScheduler1 As Misario.Updates.ctlScheduler
    Friend WithEvents tpLicensing As System.Windows.Forms.TabPage
    Friend WithEvents ctlLicensing1 As Misario.Updates.ctlLicensing
End Class
