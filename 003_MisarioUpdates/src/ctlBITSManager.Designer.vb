<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlBITSManager
    Inherits System.Windows.Forms.UserControl

    'ctlBITSManager overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            _TimerRefresh.Stop()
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlBITSManager))
        Me.splitconMain = New System.Windows.Forms.SplitContainer
        Me.gbJobs = New System.Windows.Forms.GroupBox
        Me.lvJobs = New System.Windows.Forms.ListView
        Me.chCreationDate = New System.Windows.Forms.ColumnHeader
        Me.chDisplayName = New System.Windows.Forms.ColumnHeader
        Me.chState = New System.Windows.Forms.ColumnHeader
        Me.chProgress = New System.Windows.Forms.ColumnHeader
        Me.chDateCompleted = New System.Windows.Forms.ColumnHeader
        Me.chDescription = New System.Windows.Forms.ColumnHeader
        Me.ctxJobs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miComplete = New System.Windows.Forms.ToolStripMenuItem
        Me.miCancel = New System.Windows.Forms.ToolStripMenuItem
        Me.miSuspend = New System.Windows.Forms.ToolStripMenuItem
        Me.miResume = New System.Windows.Forms.ToolStripMenuItem
        Me.ilJobStatus = New System.Windows.Forms.ImageList(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.gbFiles = New System.Windows.Forms.GroupBox
        Me.lvFiles = New System.Windows.Forms.ListView
        Me.chRemoteName = New System.Windows.Forms.ColumnHeader
        Me.chFileProgress = New System.Windows.Forms.ColumnHeader
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtInfo = New System.Windows.Forms.TextBox
        Me.btnForceStart = New System.Windows.Forms.Button
        Me.ctxJobFile = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miDownloadFile = New System.Windows.Forms.ToolStripMenuItem
        Me.splitconMain.Panel1.SuspendLayout()
        Me.splitconMain.Panel2.SuspendLayout()
        Me.splitconMain.SuspendLayout()
        Me.gbJobs.SuspendLayout()
        Me.ctxJobs.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbFiles.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ctxJobFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitconMain
        '
        Me.splitconMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splitconMain.Location = New System.Drawing.Point(0, 0)
        Me.splitconMain.Name = "splitconMain"
        Me.splitconMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitconMain.Panel1
        '
        Me.splitconMain.Panel1.Controls.Add(Me.gbJobs)
        '
        'splitconMain.Panel2
        '
        Me.splitconMain.Panel2.Controls.Add(Me.SplitContainer1)
        Me.splitconMain.Size = New System.Drawing.Size(559, 340)
        Me.splitconMain.SplitterDistance = 170
        Me.splitconMain.TabIndex = 0
        '
        'gbJobs
        '
        Me.gbJobs.Controls.Add(Me.lvJobs)
        Me.gbJobs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbJobs.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbJobs.Location = New System.Drawing.Point(0, 0)
        Me.gbJobs.Name = "gbJobs"
        Me.gbJobs.Size = New System.Drawing.Size(559, 170)
        Me.gbJobs.TabIndex = 0
        Me.gbJobs.TabStop = False
        Me.gbJobs.Text = "Jobs in Queue"
        '
        'lvJobs
        '
        Me.lvJobs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chCreationDate, Me.chDisplayName, Me.chState, Me.chProgress, Me.chDateCompleted, Me.chDescription})
        Me.lvJobs.ContextMenuStrip = Me.ctxJobs
        Me.lvJobs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvJobs.FullRowSelect = True
        Me.lvJobs.GridLines = True
        Me.lvJobs.HideSelection = False
        Me.lvJobs.Location = New System.Drawing.Point(3, 16)
        Me.lvJobs.MultiSelect = False
        Me.lvJobs.Name = "lvJobs"
        Me.lvJobs.Size = New System.Drawing.Size(553, 151)
        Me.lvJobs.SmallImageList = Me.ilJobStatus
        Me.lvJobs.TabIndex = 0
        Me.lvJobs.UseCompatibleStateImageBehavior = False
        Me.lvJobs.View = System.Windows.Forms.View.Details
        '
        'chCreationDate
        '
        Me.chCreationDate.Text = "Date Started"
        '
        'chDisplayName
        '
        Me.chDisplayName.Text = "Name"
        '
        'chState
        '
        Me.chState.Text = "Status"
        '
        'chProgress
        '
        Me.chProgress.Text = "Progress"
        '
        'chDateCompleted
        '
        Me.chDateCompleted.Text = "Date Completed"
        '
        'chDescription
        '
        Me.chDescription.Text = "Description"
        '
        'ctxJobs
        '
        Me.ctxJobs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miComplete, Me.miCancel, Me.miSuspend, Me.miResume})
        Me.ctxJobs.Name = "ctxJobs"
        Me.ctxJobs.Size = New System.Drawing.Size(127, 92)
        '
        'miComplete
        '
        Me.miComplete.Name = "miComplete"
        Me.miComplete.Size = New System.Drawing.Size(126, 22)
        Me.miComplete.Text = "Complete"
        '
        'miCancel
        '
        Me.miCancel.Name = "miCancel"
        Me.miCancel.Size = New System.Drawing.Size(126, 22)
        Me.miCancel.Text = "Cancel"
        '
        'miSuspend
        '
        Me.miSuspend.Name = "miSuspend"
        Me.miSuspend.Size = New System.Drawing.Size(126, 22)
        Me.miSuspend.Text = "Suspend"
        '
        'miResume
        '
        Me.miResume.Name = "miResume"
        Me.miResume.Size = New System.Drawing.Size(126, 22)
        Me.miResume.Text = "Resume"
        '
        'ilJobStatus
        '
        Me.ilJobStatus.ImageStream = CType(resources.GetObject("ilJobStatus.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilJobStatus.TransparentColor = System.Drawing.Color.Transparent
        Me.ilJobStatus.Images.SetKeyName(0, "checkmark.ico")
        Me.ilJobStatus.Images.SetKeyName(1, "alert1.ico")
        Me.ilJobStatus.Images.SetKeyName(2, "delete.ico")
        Me.ilJobStatus.Images.SetKeyName(3, "download4.ico")
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbFiles)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupBox1)
        Me.SplitContainer1.Size = New System.Drawing.Size(559, 166)
        Me.SplitContainer1.SplitterDistance = 339
        Me.SplitContainer1.TabIndex = 1
        '
        'gbFiles
        '
        Me.gbFiles.Controls.Add(Me.lvFiles)
        Me.gbFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbFiles.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbFiles.Location = New System.Drawing.Point(0, 0)
        Me.gbFiles.Name = "gbFiles"
        Me.gbFiles.Size = New System.Drawing.Size(339, 166)
        Me.gbFiles.TabIndex = 0
        Me.gbFiles.TabStop = False
        Me.gbFiles.Text = "Job File List"
        '
        'lvFiles
        '
        Me.lvFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chRemoteName, Me.chFileProgress})
        Me.lvFiles.ContextMenuStrip = Me.ctxJobFile
        Me.lvFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvFiles.FullRowSelect = True
        Me.lvFiles.GridLines = True
        Me.lvFiles.HideSelection = False
        Me.lvFiles.Location = New System.Drawing.Point(3, 16)
        Me.lvFiles.MultiSelect = False
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.Size = New System.Drawing.Size(333, 147)
        Me.lvFiles.TabIndex = 1
        Me.lvFiles.UseCompatibleStateImageBehavior = False
        Me.lvFiles.View = System.Windows.Forms.View.Details
        '
        'chRemoteName
        '
        Me.chRemoteName.Text = "Name"
        '
        'chFileProgress
        '
        Me.chFileProgress.Text = "Progress"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtInfo)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(216, 166)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Additional Information"
        '
        'txtInfo
        '
        Me.txtInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtInfo.Location = New System.Drawing.Point(3, 16)
        Me.txtInfo.Multiline = True
        Me.txtInfo.Name = "txtInfo"
        Me.txtInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtInfo.Size = New System.Drawing.Size(210, 147)
        Me.txtInfo.TabIndex = 0
        '
        'btnForceStart
        '
        Me.btnForceStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnForceStart.Location = New System.Drawing.Point(3, 343)
        Me.btnForceStart.Name = "btnForceStart"
        Me.btnForceStart.Size = New System.Drawing.Size(165, 23)
        Me.btnForceStart.TabIndex = 1
        Me.btnForceStart.Text = "Force Start New Downloads"
        Me.btnForceStart.UseVisualStyleBackColor = True
        '
        'ctxJobFile
        '
        Me.ctxJobFile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miDownloadFile})
        Me.ctxJobFile.Name = "ctxJobFile"
        Me.ctxJobFile.Size = New System.Drawing.Size(236, 48)
        '
        'miDownloadFile
        '
        Me.miDownloadFile.Name = "miDownloadFile"
        Me.miDownloadFile.Size = New System.Drawing.Size(235, 22)
        Me.miDownloadFile.Text = "Download via Internet Explorer"
        '
        'ctlBITSManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnForceStart)
        Me.Controls.Add(Me.splitconMain)
        Me.Name = "ctlBITSManager"
        Me.Size = New System.Drawing.Size(559, 370)
        Me.splitconMain.Panel1.ResumeLayout(False)
        Me.splitconMain.Panel2.ResumeLayout(False)
        Me.splitconMain.ResumeLayout(False)
        Me.gbJobs.ResumeLayout(False)
        Me.ctxJobs.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbFiles.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ctxJobFile.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents splitconMain As System.Windows.Forms.SplitContainer
    Friend WithEvents gbJobs As System.Windows.Forms.GroupBox
    Friend WithEvents lvJobs As System.Windows.Forms.ListView

    Friend WithEvents gbFiles As System.Windows.Forms.GroupBox
    Friend WithEvents lvFiles As System.Windows.Forms.ListView
    Friend WithEvents chCreationDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDisplayName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents chState As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDateCompleted As System.Windows.Forms.ColumnHeader
    Friend WithEvents ctxJobs As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miComplete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSuspend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miResume As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chProgress As System.Windows.Forms.ColumnHeader
    Friend WithEvents chRemoteName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chFileProgress As System.Windows.Forms.ColumnHeader
    Friend WithEvents ilJobStatus As System.Windows.Forms.ImageList
    Friend WithEvents btnForceStart As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtInfo As System.Windows.Forms.TextBox
    Friend WithEvents ctxJobFile As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miDownloadFile As System.Windows.Forms.ToolStripMenuItem

End Class
