Imports Misario.Utility.Graphics.MultiIcon
Imports Misario.Utility.Graphics

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInstallPastDue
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
        Me.pnlMain = New Misario.Windows.Controls.ThemedPanel
        Me.Label3 = New System.Windows.Forms.Label
        Me.rdoInstallNow = New System.Windows.Forms.RadioButton
        Me.rdoInstallLater = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblPrompt = New System.Windows.Forms.Label
        Me.pbStatusIcon = New Misario.Windows.Controls.Animation.AnimatedIcon
        Me.CtlButtonStrip1 = New Misario.Windows.Controls.ctlButtonStrip
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pnlMain.SuspendLayout()
        CType(Me.pbStatusIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CtlButtonStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.Label3)
        Me.pnlMain.Controls.Add(Me.rdoInstallNow)
        Me.pnlMain.Controls.Add(Me.rdoInstallLater)
        Me.pnlMain.Controls.Add(Me.Label1)
        Me.pnlMain.Controls.Add(Me.lblPrompt)
        Me.pnlMain.Controls.Add(Me.pbStatusIcon)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(582, 198)
        Me.pnlMain.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(90, 118)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(312, 40)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "This will ensure that your system is up-to-date with the latest Misario software."
        '
        'rdoInstallNow
        '
        Me.rdoInstallNow.Checked = True
        Me.rdoInstallNow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rdoInstallNow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoInstallNow.Location = New System.Drawing.Point(74, 94)
        Me.rdoInstallNow.Name = "rdoInstallNow"
        Me.rdoInstallNow.Size = New System.Drawing.Size(328, 24)
        Me.rdoInstallNow.TabIndex = 13
        Me.rdoInstallNow.TabStop = True
        Me.rdoInstallNow.Text = "Install Now (Recommended)"
        '
        'rdoInstallLater
        '
        Me.rdoInstallLater.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rdoInstallLater.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoInstallLater.Location = New System.Drawing.Point(74, 160)
        Me.rdoInstallLater.Name = "rdoInstallLater"
        Me.rdoInstallLater.Size = New System.Drawing.Size(352, 24)
        Me.rdoInstallLater.TabIndex = 15
        Me.rdoInstallLater.Text = "Install Later (at the next scheduled time)"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(66, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(320, 23)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Install Misario Program Update"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPrompt
        '
        Me.lblPrompt.BackColor = System.Drawing.Color.Transparent
        Me.lblPrompt.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrompt.Location = New System.Drawing.Point(66, 33)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Size = New System.Drawing.Size(493, 64)
        Me.lblPrompt.TabIndex = 17
        Me.lblPrompt.Text = "The Misario Update Service was scheduled to install important updates to your Dol" & _
            "phin software on <%ScheduleDate%>, but was not running at the time. "
        '
        'pbStatusIcon
        '
        Me.pbStatusIcon.BackColor = System.Drawing.Color.Transparent
        Me.pbStatusIcon.Location = New System.Drawing.Point(12, 9)
        Me.pbStatusIcon.Name = "pbStatusIcon"
        Me.pbStatusIcon.Size = New System.Drawing.Size(48, 48)
        Me.pbStatusIcon.TabIndex = 3
        Me.pbStatusIcon.TabStop = False
        '
        'CtlButtonStrip1
        '
        Me.CtlButtonStrip1.ButtonSpacing = 5
        Me.CtlButtonStrip1.Controls.Add(Me.btnOK)
        Me.CtlButtonStrip1.Controls.Add(Me.btnCancel)
        Me.CtlButtonStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CtlButtonStrip1.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.CtlButtonStrip1.Location = New System.Drawing.Point(0, 198)
        Me.CtlButtonStrip1.Name = "CtlButtonStrip1"
        Me.CtlButtonStrip1.Padding = New System.Windows.Forms.Padding(6)
        Me.CtlButtonStrip1.Size = New System.Drawing.Size(582, 36)
        Me.CtlButtonStrip1.TabIndex = 1
        Me.CtlButtonStrip1.UseTheming = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(421, 7)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(501, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmInstallPastDue
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(582, 234)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.CtlButtonStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInstallPastDue"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Misario Update Service Reminder"
        Me.pnlMain.ResumeLayout(False)
        CType(Me.pbStatusIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CtlButtonStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlMain As Misario.Windows.Controls.ThemedPanel
    Friend WithEvents CtlButtonStrip1 As Misario.Windows.Controls.ctlButtonStrip
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents pbStatusIcon As Misario.Windows.Controls.Animation.AnimatedIcon
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents rdoInstallNow As System.Windows.Forms.RadioButton
    Friend WithEvents rdoInstallLater As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
