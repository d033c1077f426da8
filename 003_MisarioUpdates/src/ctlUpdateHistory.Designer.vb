<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlUpdateHistory
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            Me.Manager = Nothing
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlUpdateHistory))
        Me.btnRefresh = New System.Windows.Forms.Button
        Me.lvUpdates = New System.Windows.Forms.ListView
        Me.chInstalled = New System.Windows.Forms.ColumnHeader
        Me.chStatus = New System.Windows.Forms.ColumnHeader
        Me.chVersion = New System.Windows.Forms.ColumnHeader
        Me.chDateReleased = New System.Windows.Forms.ColumnHeader
        Me.chDateReceived = New System.Windows.Forms.ColumnHeader
        Me.chDateInstalled = New System.Windows.Forms.ColumnHeader
        Me.chInstallType = New System.Windows.Forms.ColumnHeader
        Me.chFileName = New System.Windows.Forms.ColumnHeader
        Me.ctxHistory = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miInstallNow = New System.Windows.Forms.ToolStripMenuItem
        Me.miReinstall = New System.Windows.Forms.ToolStripMenuItem
        Me.miDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.ilUpdateStatus = New System.Windows.Forms.ImageList(Me.components)
        Me.ctxHistory.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.Location = New System.Drawing.Point(3, 330)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(75, 23)
        Me.btnRefresh.TabIndex = 3
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'lvUpdates
        '
        Me.lvUpdates.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvUpdates.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chInstalled, Me.chStatus, Me.chVersion, Me.chDateReleased, Me.chDateReceived, Me.chDateInstalled, Me.chInstallType, Me.chFileName})
        Me.lvUpdates.ContextMenuStrip = Me.ctxHistory
        Me.lvUpdates.FullRowSelect = True
        Me.lvUpdates.GridLines = True
        Me.lvUpdates.HideSelection = False
        Me.lvUpdates.Location = New System.Drawing.Point(3, 3)
        Me.lvUpdates.MultiSelect = False
        Me.lvUpdates.Name = "lvUpdates"
        Me.lvUpdates.Size = New System.Drawing.Size(648, 321)
        Me.lvUpdates.SmallImageList = Me.ilUpdateStatus
        Me.lvUpdates.TabIndex = 4
        Me.lvUpdates.UseCompatibleStateImageBehavior = False
        Me.lvUpdates.View = System.Windows.Forms.View.Details
        '
        'chInstalled
        '
        Me.chInstalled.Text = "Installed"
        '
        'chStatus
        '
        Me.chStatus.Text = "Status"
        '
        'chVersion
        '
        Me.chVersion.Text = "Version"
        '
        'chDateReleased
        '
        Me.chDateReleased.Text = "Release Date"
        '
        'chDateReceived
        '
        Me.chDateReceived.Text = "Download Date"
        '
        'chDateInstalled
        '
        Me.chDateInstalled.Text = "Install Date"
        '
        'chInstallType
        '
        Me.chInstallType.Text = "Install Type"
        '
        'chFileName
        '
        Me.chFileName.Text = "Filename"
        '
        'ctxHistory
        '
        Me.ctxHistory.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miInstallNow, Me.miReinstall, Me.miDelete})
        Me.ctxHistory.Name = "ctxHistory"
        Me.ctxHistory.Size = New System.Drawing.Size(147, 70)
        '
        'miInstallNow
        '
        Me.miInstallNow.Name = "miInstallNow"
        Me.miInstallNow.Size = New System.Drawing.Size(146, 22)
        Me.miInstallNow.Text = "Install Now"
        '
        'miReinstall
        '
        Me.miReinstall.Name = "miReinstall"
        Me.miReinstall.Size = New System.Drawing.Size(146, 22)
        Me.miReinstall.Text = "Reinstall Now"
        '
        'miDelete
        '
        Me.miDelete.Name = "miDelete"
        Me.miDelete.Size = New System.Drawing.Size(146, 22)
        Me.miDelete.Text = "Delete"
        '
        'ilUpdateStatus
        '
        Me.ilUpdateStatus.ImageStream = CType(resources.GetObject("ilUpdateStatus.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilUpdateStatus.TransparentColor = System.Drawing.Color.Transparent
        Me.ilUpdateStatus.Images.SetKeyName(0, "checkmark.ico")
        Me.ilUpdateStatus.Images.SetKeyName(1, "alert1.ico")
        Me.ilUpdateStatus.Images.SetKeyName(2, "install1.ico")
        '
        'ctlUpdateHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lvUpdates)
        Me.Controls.Add(Me.btnRefresh)
        Me.Name = "ctlUpdateHistory"
        Me.Size = New System.Drawing.Size(654, 356)
        Me.ctxHistory.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents lvUpdates As System.Windows.Forms.ListView
    Friend WithEvents chFileName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDateReleased As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDateReceived As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDateInstalled As System.Windows.Forms.ColumnHeader
    Friend WithEvents chStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents ilUpdateStatus As System.Windows.Forms.ImageList
    Friend WithEvents ctxHistory As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miInstallNow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chInstallType As System.Windows.Forms.ColumnHeader
    Friend WithEvents miDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miReinstall As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chInstalled As System.Windows.Forms.ColumnHeader

End Class
