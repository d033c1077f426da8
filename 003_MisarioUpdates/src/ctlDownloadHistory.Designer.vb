<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDownloadHistory
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            'Detach from manager first
            Manager = Nothing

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
        Me.lvDownloads = New System.Windows.Forms.ListView()
        Me.chDateDownloaded = New System.Windows.Forms.ColumnHeader()
        Me.chProduct = New System.Windows.Forms.ColumnHeader()
        Me.chFileSize = New System.Windows.Forms.ColumnHeader()
        Me.chType = New System.Windows.Forms.ColumnHeader()
        Me.chComputer = New System.Windows.Forms.ColumnHeader()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvDownloads
        '
        Me.lvDownloads.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvDownloads.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDateDownloaded, Me.chProduct, Me.chFileSize, Me.chType, Me.chComputer})
        Me.lvDownloads.FullRowSelect = True
        Me.lvDownloads.GridLines = True
        Me.lvDownloads.HideSelection = False
        Me.lvDownloads.Location = New System.Drawing.Point(3, 3)
        Me.lvDownloads.MultiSelect = False
        Me.lvDownloads.Name = "lvDownloads"
        Me.lvDownloads.Size = New System.Drawing.Size(672, 383)
        Me.lvDownloads.TabIndex = 6
        Me.lvDownloads.UseCompatibleStateImageBehavior = False
        Me.lvDownloads.View = System.Windows.Forms.View.Details
        '
        'chDateDownloaded
        '
        Me.chDateDownloaded.Text = "Downloaded"
        '
        'chProduct
        '
        Me.chProduct.Text = "Name"
        '
        'chFileSize
        '
        Me.chFileSize.Text = "Size"
        '
        'chType
        '
        Me.chType.Text = "Type"
        '
        'chComputer
        '
        Me.chComputer.Text = "Computer"
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.Location = New System.Drawing.Point(3, 392)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(75, 23)
        Me.btnRefresh.TabIndex = 5
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'ctlDownloadHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lvDownloads)
        Me.Controls.Add(Me.btnRefresh)
        Me.Name = "ctlDownloadHistory"
        Me.Size = New System.Drawing.Size(678, 418)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvDownloads As System.Windows.Forms.ListView
    Friend WithEvents chProduct As System.Windows.Forms.ColumnHeader
    Friend WithEvents chComputer As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDateDownloaded As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents chFileSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
End Class
