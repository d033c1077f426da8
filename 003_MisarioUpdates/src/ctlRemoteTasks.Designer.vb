<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlRemoteTasks
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            _RefreshTimer.Dispose()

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
        Me.btnRefresh = New System.Windows.Forms.Button
        Me.splitconMain = New System.Windows.Forms.SplitContainer
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lvTasks = New System.Windows.Forms.ListView
        Me.chName = New System.Windows.Forms.ColumnHeader
        Me.chDescription = New System.Windows.Forms.ColumnHeader
        Me.chCompleted = New System.Windows.Forms.ColumnHeader
        Me.chType = New System.Windows.Forms.ColumnHeader
        Me.chResult = New System.Windows.Forms.ColumnHeader
        Me.CtlObjectBrowser1 = New Misario.Updates.ctlObjectBrowser
        Me.splitconMain.Panel1.SuspendLayout()
        Me.splitconMain.Panel2.SuspendLayout()
        Me.splitconMain.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.Location = New System.Drawing.Point(6, 361)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(75, 23)
        Me.btnRefresh.TabIndex = 4
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'splitconMain
        '
        Me.splitconMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splitconMain.Location = New System.Drawing.Point(3, 0)
        Me.splitconMain.Name = "splitconMain"
        '
        'splitconMain.Panel1
        '
        Me.splitconMain.Panel1.Controls.Add(Me.GroupBox1)
        '
        'splitconMain.Panel2
        '
        Me.splitconMain.Panel2.Controls.Add(Me.CtlObjectBrowser1)
        Me.splitconMain.Size = New System.Drawing.Size(663, 358)
        Me.splitconMain.SplitterDistance = 220
        Me.splitconMain.TabIndex = 3
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lvTasks)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(220, 358)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Remote Task History"
        '
        'lvTasks
        '
        Me.lvTasks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chDescription, Me.chCompleted, Me.chType, Me.chResult})
        Me.lvTasks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvTasks.FullRowSelect = True
        Me.lvTasks.GridLines = True
        Me.lvTasks.HideSelection = False
        Me.lvTasks.Location = New System.Drawing.Point(3, 16)
        Me.lvTasks.MultiSelect = False
        Me.lvTasks.Name = "lvTasks"
        Me.lvTasks.Size = New System.Drawing.Size(214, 339)
        Me.lvTasks.TabIndex = 5
        Me.lvTasks.UseCompatibleStateImageBehavior = False
        Me.lvTasks.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Name"
        '
        'chDescription
        '
        Me.chDescription.Text = "Description"
        '
        'chCompleted
        '
        Me.chCompleted.Text = "Completed"
        Me.chCompleted.Width = 70
        '
        'chType
        '
        Me.chType.Text = "Type"
        '
        'chResult
        '
        Me.chResult.Text = "Result"
        '
        'CtlObjectBrowser1
        '
        Me.CtlObjectBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlObjectBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.CtlObjectBrowser1.Name = "CtlObjectBrowser1"
        Me.CtlObjectBrowser1.Size = New System.Drawing.Size(439, 358)
        Me.CtlObjectBrowser1.TabIndex = 0
        '
        'ctlRemoteTasks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.splitconMain)
        Me.Name = "ctlRemoteTasks"
        Me.Size = New System.Drawing.Size(669, 385)
        Me.splitconMain.Panel1.ResumeLayout(False)
        Me.splitconMain.Panel2.ResumeLayout(False)
        Me.splitconMain.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents splitconMain As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lvTasks As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCompleted As System.Windows.Forms.ColumnHeader
    Friend WithEvents CtlObjectBrowser1 As ctlObjectBrowser
    Friend WithEvents chResult As System.Windows.Forms.ColumnHeader
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDescription As System.Windows.Forms.ColumnHeader

End Class
