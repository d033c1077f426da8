<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlLocks
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If

            If _Watcher IsNot Nothing Then _Watcher.Dispose()
            If _WatchTimer IsNot Nothing Then _WatchTimer.Stop()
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
        Me.components = New System.ComponentModel.Container()
        Me.lvLocks = New System.Windows.Forms.ListView()
        Me.chID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chDateCreated = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chComputer = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chIsExpired = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ctxLocks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.miRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxLocks.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvLocks
        '
        Me.lvLocks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chID, Me.chDateCreated, Me.chComputer, Me.chIsExpired})
        Me.lvLocks.ContextMenuStrip = Me.ctxLocks
        Me.lvLocks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvLocks.FullRowSelect = True
        Me.lvLocks.GridLines = True
        Me.lvLocks.HideSelection = False
        Me.lvLocks.Location = New System.Drawing.Point(0, 0)
        Me.lvLocks.MultiSelect = False
        Me.lvLocks.Name = "lvLocks"
        Me.lvLocks.Size = New System.Drawing.Size(571, 393)
        Me.lvLocks.TabIndex = 1
        Me.lvLocks.UseCompatibleStateImageBehavior = False
        Me.lvLocks.View = System.Windows.Forms.View.Details
        '
        'chID
        '
        Me.chID.Text = "ID"
        '
        'chDateCreated
        '
        Me.chDateCreated.Text = "Created"
        '
        'chComputer
        '
        Me.chComputer.Text = "Computer"
        '
        'chIsExpired
        '
        Me.chIsExpired.Text = "Expired"
        '
        'ctxLocks
        '
        Me.ctxLocks.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miDelete, Me.miRefresh})
        Me.ctxLocks.Name = "ctxLocks"
        Me.ctxLocks.Size = New System.Drawing.Size(114, 48)
        '
        'miDelete
        '
        Me.miDelete.Name = "miDelete"
        Me.miDelete.Size = New System.Drawing.Size(113, 22)
        Me.miDelete.Text = "Delete"
        '
        'miRefresh
        '
        Me.miRefresh.Name = "miRefresh"
        Me.miRefresh.Size = New System.Drawing.Size(113, 22)
        Me.miRefresh.Text = "Refresh"
        '
        'ctlLocks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lvLocks)
        Me.Name = "ctlLocks"
        Me.Size = New System.Drawing.Size(571, 393)
        Me.ctxLocks.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvLocks As System.Windows.Forms.ListView
    Friend WithEvents chID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDateCreated As System.Windows.Forms.ColumnHeader
    Friend WithEvents chComputer As System.Windows.Forms.ColumnHeader
    Friend WithEvents chIsExpired As System.Windows.Forms.ColumnHeader
    Friend WithEvents ctxLocks As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miRefresh As System.Windows.Forms.ToolStripMenuItem
End Class
