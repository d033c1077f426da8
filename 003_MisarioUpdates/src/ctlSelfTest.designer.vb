<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlSelfTest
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlSelfTest))
        Me.btnStart = New System.Windows.Forms.Button()
        Me.lvTest = New System.Windows.Forms.ListView()
        Me.chTest = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chStatus = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chResult = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ilTest = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'btnStart
        '
        Me.btnStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnStart.Location = New System.Drawing.Point(3, 362)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(82, 23)
        Me.btnStart.TabIndex = 8
        Me.btnStart.Text = "Start Test"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'lvTest
        '
        Me.lvTest.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvTest.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chTest, Me.chStatus, Me.chResult})
        Me.lvTest.FullRowSelect = True
        Me.lvTest.GridLines = True
        Me.lvTest.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvTest.Location = New System.Drawing.Point(3, 3)
        Me.lvTest.MultiSelect = False
        Me.lvTest.Name = "lvTest"
        Me.lvTest.Size = New System.Drawing.Size(573, 353)
        Me.lvTest.SmallImageList = Me.ilTest
        Me.lvTest.TabIndex = 7
        Me.lvTest.UseCompatibleStateImageBehavior = False
        Me.lvTest.View = System.Windows.Forms.View.Details
        '
        'chTest
        '
        Me.chTest.Text = "Test"
        Me.chTest.Width = 259
        '
        'chStatus
        '
        Me.chStatus.Text = "Status"
        Me.chStatus.Width = 71
        '
        'chResult
        '
        Me.chResult.Text = "Result"
        Me.chResult.Width = 79
        '
        'ilTest
        '
        Me.ilTest.ImageStream = CType(resources.GetObject("ilTest.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilTest.TransparentColor = System.Drawing.Color.Transparent
        Me.ilTest.Images.SetKeyName(0, "checkmark.ico")
        Me.ilTest.Images.SetKeyName(1, "delete.ico")
        Me.ilTest.Images.SetKeyName(2, "Alert18.ico")
        '
        'ctlSelfTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.lvTest)
        Me.Name = "ctlSelfTest"
        Me.Size = New System.Drawing.Size(579, 388)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents lvTest As System.Windows.Forms.ListView
    Friend WithEvents chTest As System.Windows.Forms.ColumnHeader
    Friend WithEvents chStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents chResult As System.Windows.Forms.ColumnHeader
    Friend WithEvents ilTest As System.Windows.Forms.ImageList

End Class
