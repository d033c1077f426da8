<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlCacheViewer
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If Not Globals.DataCache Is Nothing Then
                RemoveHandler Globals.DataCache.ItemRefreshed, AddressOf DataCache_ItemRefreshed
                RemoveHandler Globals.DataCache.ItemAccessed, AddressOf DataCache_ItemAccessed
                RemoveHandler Globals.DataCache.ItemAdded, AddressOf DataCache_ItemAdded
                RemoveHandler Globals.DataCache.ItemRemoved, AddressOf DataCache_ItemRemoved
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
        Me.components = New System.ComponentModel.Container()
        Me.splitconMain = New System.Windows.Forms.SplitContainer()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lvCacheItems = New System.Windows.Forms.ListView()
        Me.chName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chNextRefresh = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chExpiration = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ctxCache = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.lvActivity = New System.Windows.Forms.ListView()
        Me.chDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chItem = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chEvent = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.tabCache = New System.Windows.Forms.TabControl()
        Me.tpCache = New System.Windows.Forms.TabPage()
        Me.tpActivity = New System.Windows.Forms.TabPage()
        Me.CtlObjectBrowser1 = New Misario.Updates.ctlObjectBrowser()
        Me.splitconMain.Panel1.SuspendLayout()
        Me.splitconMain.Panel2.SuspendLayout()
        Me.splitconMain.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ctxCache.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tabCache.SuspendLayout()
        Me.tpCache.SuspendLayout()
        Me.tpActivity.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitconMain
        '
        Me.splitconMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splitconMain.Location = New System.Drawing.Point(3, 3)
        Me.splitconMain.Name = "splitconMain"
        '
        'splitconMain.Panel1
        '
        Me.splitconMain.Panel1.Controls.Add(Me.GroupBox1)
        '
        'splitconMain.Panel2
        '
        Me.splitconMain.Panel2.Controls.Add(Me.CtlObjectBrowser1)
        Me.splitconMain.Size = New System.Drawing.Size(559, 306)
        Me.splitconMain.SplitterDistance = 184
        Me.splitconMain.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lvCacheItems)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(184, 306)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Cache Items"
        '
        'lvCacheItems
        '
        Me.lvCacheItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chNextRefresh, Me.chExpiration})
        Me.lvCacheItems.ContextMenuStrip = Me.ctxCache
        Me.lvCacheItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvCacheItems.FullRowSelect = True
        Me.lvCacheItems.GridLines = True
        Me.lvCacheItems.HideSelection = False
        Me.lvCacheItems.Location = New System.Drawing.Point(3, 16)
        Me.lvCacheItems.MultiSelect = False
        Me.lvCacheItems.Name = "lvCacheItems"
        Me.lvCacheItems.Size = New System.Drawing.Size(178, 287)
        Me.lvCacheItems.TabIndex = 5
        Me.lvCacheItems.UseCompatibleStateImageBehavior = False
        Me.lvCacheItems.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Item"
        '
        'chNextRefresh
        '
        Me.chNextRefresh.Text = "Next Refresh"
        '
        'chExpiration
        '
        Me.chExpiration.Text = "Expires"
        '
        'ctxCache
        '
        Me.ctxCache.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miRefresh})
        Me.ctxCache.Name = "ctxCache"
        Me.ctxCache.Size = New System.Drawing.Size(141, 26)
        '
        'miRefresh
        '
        Me.miRefresh.Name = "miRefresh"
        Me.miRefresh.Size = New System.Drawing.Size(140, 22)
        Me.miRefresh.Text = "Refresh Item"
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.Location = New System.Drawing.Point(3, 315)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(92, 23)
        Me.btnRefresh.TabIndex = 1
        Me.btnRefresh.Text = "Refresh All"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'lvActivity
        '
        Me.lvActivity.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDate, Me.chItem, Me.chEvent})
        Me.lvActivity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvActivity.FullRowSelect = True
        Me.lvActivity.GridLines = True
        Me.lvActivity.Location = New System.Drawing.Point(3, 16)
        Me.lvActivity.Name = "lvActivity"
        Me.lvActivity.Size = New System.Drawing.Size(553, 316)
        Me.lvActivity.TabIndex = 2
        Me.lvActivity.UseCompatibleStateImageBehavior = False
        Me.lvActivity.View = System.Windows.Forms.View.Details
        '
        'chDate
        '
        Me.chDate.Text = "Date/Time"
        '
        'chItem
        '
        Me.chItem.Text = "Item"
        '
        'chEvent
        '
        Me.chEvent.Text = "Event"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lvActivity)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(559, 335)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Activity"
        '
        'tabCache
        '
        Me.tabCache.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.tabCache.Controls.Add(Me.tpCache)
        Me.tabCache.Controls.Add(Me.tpActivity)
        Me.tabCache.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabCache.Location = New System.Drawing.Point(0, 0)
        Me.tabCache.Multiline = True
        Me.tabCache.Name = "tabCache"
        Me.tabCache.SelectedIndex = 0
        Me.tabCache.Size = New System.Drawing.Size(573, 367)
        Me.tabCache.TabIndex = 4
        '
        'tpCache
        '
        Me.tpCache.Controls.Add(Me.splitconMain)
        Me.tpCache.Controls.Add(Me.btnRefresh)
        Me.tpCache.Location = New System.Drawing.Point(4, 4)
        Me.tpCache.Name = "tpCache"
        Me.tpCache.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCache.Size = New System.Drawing.Size(565, 341)
        Me.tpCache.TabIndex = 0
        Me.tpCache.Text = "Cache"
        Me.tpCache.UseVisualStyleBackColor = True
        '
        'tpActivity
        '
        Me.tpActivity.Controls.Add(Me.GroupBox2)
        Me.tpActivity.Location = New System.Drawing.Point(4, 4)
        Me.tpActivity.Name = "tpActivity"
        Me.tpActivity.Padding = New System.Windows.Forms.Padding(3)
        Me.tpActivity.Size = New System.Drawing.Size(565, 341)
        Me.tpActivity.TabIndex = 1
        Me.tpActivity.Text = "Activity"
        Me.tpActivity.UseVisualStyleBackColor = True
        '
        'CtlObjectBrowser1
        '
        Me.CtlObjectBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlObjectBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.CtlObjectBrowser1.Name = "CtlObjectBrowser1"
        Me.CtlObjectBrowser1.Size = New System.Drawing.Size(371, 306)
        Me.CtlObjectBrowser1.TabIndex = 0
        '
        'ctlCacheViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tabCache)
        Me.Name = "ctlCacheViewer"
        Me.Size = New System.Drawing.Size(573, 367)
        Me.splitconMain.Panel1.ResumeLayout(False)
        Me.splitconMain.Panel2.ResumeLayout(False)
        Me.splitconMain.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ctxCache.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.tabCache.ResumeLayout(False)
        Me.tpCache.ResumeLayout(False)
        Me.tpActivity.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents splitconMain As System.Windows.Forms.SplitContainer
    Friend WithEvents lvCacheItems As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chNextRefresh As System.Windows.Forms.ColumnHeader
    Friend WithEvents chExpiration As System.Windows.Forms.ColumnHeader
    Friend WithEvents ctxCache As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents CtlObjectBrowser1 As Misario.Updates.ctlObjectBrowser
    Friend WithEvents lvActivity As System.Windows.Forms.ListView
    Friend WithEvents chEvent As System.Windows.Forms.ColumnHeader
    Friend WithEvents chItem As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents tabCache As System.Windows.Forms.TabControl
    Friend WithEvents tpCache As System.Windows.Forms.TabPage
    Friend WithEvents tpActivity As System.Windows.Forms.TabPage

End Class
