<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlScheduler
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            _RefreshTimer.Stop()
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
        Me.splitconMain = New System.Windows.Forms.SplitContainer
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lvTasks = New System.Windows.Forms.ListView
        Me.chName = New System.Windows.Forms.ColumnHeader
        Me.chScheduleDate = New System.Windows.Forms.ColumnHeader
        Me.chStatus = New System.Windows.Forms.ColumnHeader
        Me.ctxTasks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miExecute = New System.Windows.Forms.ToolStripMenuItem
        Me.miCancel = New System.Windows.Forms.ToolStripMenuItem
        Me.btnRefresh = New System.Windows.Forms.Button
        Me.chETA = New System.Windows.Forms.ColumnHeader
        Me.CtlObjectBrowser1 = New Misario.Updates.ctlObjectBrowser
        Me.splitconMain.Panel1.SuspendLayout()
        Me.splitconMain.Panel2.SuspendLayout()
        Me.splitconMain.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ctxTasks.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitconMain
        '
        Me.splitconMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splitconMain.Location = New System.Drawing.Point(0, 3)
        Me.splitconMain.Name = "splitconMain"
        '
        'splitconMain.Panel1
        '
        Me.splitconMain.Panel1.Controls.Add(Me.GroupBox1)
        '
        'splitconMain.Panel2
        '
        Me.splitconMain.Panel2.Controls.Add(Me.CtlObjectBrowser1)
        Me.splitconMain.Size = New System.Drawing.Size(622, 358)
        Me.splitconMain.SplitterDistance = 207
        Me.splitconMain.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lvTasks)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(207, 358)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Scheduled Task Items"
        '
        'lvTasks
        '
        Me.lvTasks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chScheduleDate, Me.chETA, Me.chStatus})
        Me.lvTasks.ContextMenuStrip = Me.ctxTasks
        Me.lvTasks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvTasks.FullRowSelect = True
        Me.lvTasks.GridLines = True
        Me.lvTasks.HideSelection = False
        Me.lvTasks.Location = New System.Drawing.Point(3, 16)
        Me.lvTasks.MultiSelect = False
        Me.lvTasks.Name = "lvTasks"
        Me.lvTasks.Size = New System.Drawing.Size(201, 339)
        Me.lvTasks.TabIndex = 5
        Me.lvTasks.UseCompatibleStateImageBehavior = False
        Me.lvTasks.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Item"
        '
        'chScheduleDate
        '
        Me.chScheduleDate.Text = "Scheduled"
        '
        'chStatus
        '
        Me.chStatus.Text = "Status"
        '
        'ctxTasks
        '
        Me.ctxTasks.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miExecute, Me.miCancel})
        Me.ctxTasks.Name = "ctxTasks"
        Me.ctxTasks.Size = New System.Drawing.Size(115, 48)
        '
        'miExecute
        '
        Me.miExecute.Name = "miExecute"
        Me.miExecute.Size = New System.Drawing.Size(114, 22)
        Me.miExecute.Text = "Execute"
        '
        'miCancel
        '
        Me.miCancel.Name = "miCancel"
        Me.miCancel.Size = New System.Drawing.Size(114, 22)
        Me.miCancel.Text = "Cancel"
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.Location = New System.Drawing.Point(3, 364)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(75, 23)
        Me.btnRefresh.TabIndex = 2
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'chETA
        '
        Me.chETA.Text = "ETA"
        '
        'CtlObjectBrowser1
        '
        Me.CtlObjectBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlObjectBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.CtlObjectBrowser1.Name = "CtlObjectBrowser1"
        Me.CtlObjectBrowser1.Size = New System.Drawing.Size(411, 358)
        Me.CtlObjectBrowser1.TabIndex = 0
        '
        'ctlScheduler
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.splitconMain)
        Me.Name = "ctlScheduler"
        Me.Size = New System.Drawing.Size(625, 396)
        Me.splitconMain.Panel1.ResumeLayout(False)
        Me.splitconMain.Panel2.ResumeLayout(False)
        Me.splitconMain.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ctxTasks.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents splitconMain As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lvTasks As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chScheduleDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents CtlObjectBrowser1 As Misario.Updates.ctlObjectBrowser
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents chStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents ctxTasks As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miExecute As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chETA As System.Windows.Forms.ColumnHeader

End Class
