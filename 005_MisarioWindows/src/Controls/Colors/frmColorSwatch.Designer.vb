Namespace Controls.Colors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmColorSwatch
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
        Me.CtlButtonStrip1 = New ctlButtonStrip()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlColorSwatch = New Misario.Windows.Controls.Colors.ColorSwatch()
        Me.pnlColorSlider = New Misario.Windows.Controls.Colors.ColorSlider()
        Me.pnlSelectedColor = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtBlue = New System.Windows.Forms.TextBox()
        Me.txtGreen = New System.Windows.Forms.TextBox()
        Me.txtRed = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtB = New System.Windows.Forms.TextBox()
        Me.txtS = New System.Windows.Forms.TextBox()
        Me.txtH = New System.Windows.Forms.TextBox()
        Me.CtlButtonStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CtlButtonStrip1
        '
        Me.CtlButtonStrip1.ButtonSpacing = 5
        Me.CtlButtonStrip1.Controls.Add(Me.btnOK)
        Me.CtlButtonStrip1.Controls.Add(Me.btnCancel)
        Me.CtlButtonStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CtlButtonStrip1.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.CtlButtonStrip1.Location = New System.Drawing.Point(0, 359)
        Me.CtlButtonStrip1.Name = "CtlButtonStrip1"
        Me.CtlButtonStrip1.Padding = New System.Windows.Forms.Padding(6)
        Me.CtlButtonStrip1.Size = New System.Drawing.Size(340, 35)
        Me.CtlButtonStrip1.TabIndex = 1
        Me.CtlButtonStrip1.UseTheming = False
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOK.Location = New System.Drawing.Point(203, 4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOK.Size = New System.Drawing.Size(62, 25)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(270, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCancel.Size = New System.Drawing.Size(64, 25)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'pnlColorSwatch
        '
        Me.pnlColorSwatch.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlColorSwatch.DrawStyle = Misario.Windows.Controls.Colors.enumDrawStyle.Hue
        Me.pnlColorSwatch.Location = New System.Drawing.Point(12, 12)
        Me.pnlColorSwatch.MarkerColor = System.Drawing.Color.Black
        Me.pnlColorSwatch.Name = "pnlColorSwatch"
        Me.pnlColorSwatch.RGB = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.pnlColorSwatch.Size = New System.Drawing.Size(271, 259)
        Me.pnlColorSwatch.TabIndex = 3
        '
        'pnlColorSlider
        '
        Me.pnlColorSlider.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlColorSlider.DrawStyle = Misario.Windows.Controls.Colors.enumDrawStyle.Hue
        Me.pnlColorSlider.Location = New System.Drawing.Point(289, 12)
        Me.pnlColorSlider.Name = "pnlColorSlider"
        Me.pnlColorSlider.RGB = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.pnlColorSlider.Size = New System.Drawing.Size(45, 259)
        Me.pnlColorSlider.TabIndex = 4
        '
        'pnlSelectedColor
        '
        Me.pnlSelectedColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlSelectedColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlSelectedColor.Location = New System.Drawing.Point(3, 0)
        Me.pnlSelectedColor.Name = "pnlSelectedColor"
        Me.pnlSelectedColor.Size = New System.Drawing.Size(82, 76)
        Me.pnlSelectedColor.TabIndex = 5
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.txtBlue)
        Me.Panel1.Controls.Add(Me.txtGreen)
        Me.Panel1.Controls.Add(Me.txtRed)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txtB)
        Me.Panel1.Controls.Add(Me.txtS)
        Me.Panel1.Controls.Add(Me.txtH)
        Me.Panel1.Controls.Add(Me.pnlSelectedColor)
        Me.Panel1.Location = New System.Drawing.Point(12, 277)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(316, 79)
        Me.Panel1.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(225, 58)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(31, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Blue:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(225, 32)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Green:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(225, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(30, 13)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Red:"
        '
        'txtBlue
        '
        Me.txtBlue.Location = New System.Drawing.Point(269, 55)
        Me.txtBlue.Name = "txtBlue"
        Me.txtBlue.Size = New System.Drawing.Size(44, 20)
        Me.txtBlue.TabIndex = 5
        Me.txtBlue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtGreen
        '
        Me.txtGreen.Location = New System.Drawing.Point(269, 29)
        Me.txtGreen.Name = "txtGreen"
        Me.txtGreen.Size = New System.Drawing.Size(44, 20)
        Me.txtGreen.TabIndex = 4
        Me.txtGreen.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtRed
        '
        Me.txtRed.Location = New System.Drawing.Point(269, 3)
        Me.txtRed.Name = "txtRed"
        Me.txtRed.Size = New System.Drawing.Size(44, 20)
        Me.txtRed.TabIndex = 3
        Me.txtRed.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(95, 58)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(59, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Brightness:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(95, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Saturation:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(95, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Hue:"
        '
        'txtB
        '
        Me.txtB.Location = New System.Drawing.Point(165, 55)
        Me.txtB.Name = "txtB"
        Me.txtB.Size = New System.Drawing.Size(44, 20)
        Me.txtB.TabIndex = 2
        Me.txtB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtS
        '
        Me.txtS.Location = New System.Drawing.Point(165, 29)
        Me.txtS.Name = "txtS"
        Me.txtS.Size = New System.Drawing.Size(44, 20)
        Me.txtS.TabIndex = 1
        Me.txtS.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtH
        '
        Me.txtH.Location = New System.Drawing.Point(165, 3)
        Me.txtH.Name = "txtH"
        Me.txtH.Size = New System.Drawing.Size(44, 20)
        Me.txtH.TabIndex = 0
        Me.txtH.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'frmColorSwatch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 394)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlColorSlider)
        Me.Controls.Add(Me.pnlColorSwatch)
        Me.Controls.Add(Me.CtlButtonStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmColorSwatch"
        Me.Text = "Custom Color Picker"
        Me.CtlButtonStrip1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CtlButtonStrip1 As ctlButtonStrip
    Public WithEvents btnOK As System.Windows.Forms.Button
    Public WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlColorSwatch As Misario.Windows.Controls.Colors.ColorSwatch
    Friend WithEvents pnlColorSlider As Misario.Windows.Controls.Colors.ColorSlider
    Friend WithEvents pnlSelectedColor As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtBlue As System.Windows.Forms.TextBox
    Friend WithEvents txtGreen As System.Windows.Forms.TextBox
    Friend WithEvents txtRed As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtB As System.Windows.Forms.TextBox
    Friend WithEvents txtS As System.Windows.Forms.TextBox
    Friend WithEvents txtH As System.Windows.Forms.TextBox
End Class

End Namespace
