<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlObjectBrowser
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlObjectBrowser))
        Me.splitconObject = New System.Windows.Forms.SplitContainer
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.tvObject = New System.Windows.Forms.TreeView
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid
        Me.ilObjectBrowser = New System.Windows.Forms.ImageList(Me.components)
        Me.splitconObject.Panel1.SuspendLayout()
        Me.splitconObject.Panel2.SuspendLayout()
        Me.splitconObject.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitconObject
        '
        Me.splitconObject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitconObject.Location = New System.Drawing.Point(0, 0)
        Me.splitconObject.Name = "splitconObject"
        Me.splitconObject.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitconObject.Panel1
        '
        Me.splitconObject.Panel1.Controls.Add(Me.GroupBox2)
        '
        'splitconObject.Panel2
        '
        Me.splitconObject.Panel2.Controls.Add(Me.GroupBox3)
        Me.splitconObject.Size = New System.Drawing.Size(835, 492)
        Me.splitconObject.SplitterDistance = 239
        Me.splitconObject.TabIndex = 2
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.tvObject)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(835, 239)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Item Data Object"
        '
        'tvObject
        '
        Me.tvObject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvObject.ImageIndex = 0
        Me.tvObject.ImageList = Me.ilObjectBrowser
        Me.tvObject.Location = New System.Drawing.Point(3, 16)
        Me.tvObject.Name = "tvObject"
        Me.tvObject.SelectedImageIndex = 0
        Me.tvObject.Size = New System.Drawing.Size(829, 220)
        Me.tvObject.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.PropertyGrid1)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(835, 249)
        Me.GroupBox3.TabIndex = 7
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Object Properties"
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGrid1.HelpVisible = False
        Me.PropertyGrid1.Location = New System.Drawing.Point(3, 16)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(829, 230)
        Me.PropertyGrid1.TabIndex = 0
        Me.PropertyGrid1.ToolbarVisible = False
        '
        'ilObjectBrowser
        '
        Me.ilObjectBrowser.ImageStream = CType(resources.GetObject("ilObjectBrowser.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilObjectBrowser.TransparentColor = System.Drawing.Color.Transparent
        Me.ilObjectBrowser.Images.SetKeyName(0, "class.png")
        Me.ilObjectBrowser.Images.SetKeyName(1, "readonlyproperty.png")
        Me.ilObjectBrowser.Images.SetKeyName(2, "readwriteproperty.png")
        '
        'ctlObjectBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.splitconObject)
        Me.Name = "ctlObjectBrowser"
        Me.Size = New System.Drawing.Size(835, 492)
        Me.splitconObject.Panel1.ResumeLayout(False)
        Me.splitconObject.Panel2.ResumeLayout(False)
        Me.splitconObject.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents splitconObject As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents tvObject As System.Windows.Forms.TreeView
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
    Friend WithEvents ilObjectBrowser As System.Windows.Forms.ImageList

End Class
