<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInstallReminder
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
        Me.pnlMain = New Misario.Windows.Controls.ThemedPanel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.rdoInstallNow = New System.Windows.Forms.RadioButton()
        Me.rdoInstallLater = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pbStatusIcon = New Misario.Windows.Controls.Animation.AnimatedIcon()
        Me.CtlButtonStrip1 = New Misario.Windows.Controls.ctlButtonStrip()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lvUpdateList = New System.Windows.Forms.ListView()
        Me.chProduct = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chVersion = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chReleased = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pnlMain.SuspendLayout()
        CType(Me.pbStatusIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CtlButtonStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.GroupBox1)
        Me.pnlMain.Controls.Add(Me.Label3)
        Me.pnlMain.Controls.Add(Me.rdoInstallNow)
        Me.pnlMain.Controls.Add(Me.rdoInstallLater)
        Me.pnlMain.Controls.Add(Me.Label1)
        Me.pnlMain.Controls.Add(Me.Label2)
        Me.pnlMain.Controls.Add(Me.pbStatusIcon)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(570, 357)
        Me.pnlMain.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(90, 95)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(312, 40)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "This will ensure that your system is up-to-date with the latest Misario software."
        '
        'rdoInstallNow
        '
        Me.rdoInstallNow.Checked = True
        Me.rdoInstallNow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rdoInstallNow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoInstallNow.Location = New System.Drawing.Point(74, 71)
        Me.rdoInstallNow.Name = "rdoInstallNow"
        Me.rdoInstallNow.Size = New System.Drawing.Size(328, 24)
        Me.rdoInstallNow.TabIndex = 0
        Me.rdoInstallNow.TabStop = True
        Me.rdoInstallNow.Text = "Install Now (Recommended)"
        '
        'rdoInstallLater
        '
        Me.rdoInstallLater.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rdoInstallLater.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoInstallLater.Location = New System.Drawing.Point(74, 137)
        Me.rdoInstallLater.Name = "rdoInstallLater"
        Me.rdoInstallLater.Size = New System.Drawing.Size(352, 24)
        Me.rdoInstallLater.TabIndex = 10
        Me.rdoInstallLater.Text = "Install Later (remind me later)"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(66, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(320, 23)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Install Misario Program Update"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(66, 33)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(462, 16)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "There is an important update to your Misario software that needs to be loaded."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        Me.CtlButtonStrip1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtlButtonStrip1.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.CtlButtonStrip1.Location = New System.Drawing.Point(0, 357)
        Me.CtlButtonStrip1.Name = "CtlButtonStrip1"
        Me.CtlButtonStrip1.Padding = New System.Windows.Forms.Padding(6)
        Me.CtlButtonStrip1.Size = New System.Drawing.Size(570, 36)
        Me.CtlButtonStrip1.TabIndex = 3
        Me.CtlButtonStrip1.UseTheming = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(409, 7)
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
        Me.btnCancel.Location = New System.Drawing.Point(489, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.lvUpdateList)
        Me.GroupBox1.Location = New System.Drawing.Point(69, 182)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(474, 163)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "The following update(s) will be installed"
        '
        'lvUpdateList
        '
        Me.lvUpdateList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvUpdateList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chProduct, Me.chVersion, Me.chReleased})
        Me.lvUpdateList.FullRowSelect = True
        Me.lvUpdateList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvUpdateList.Location = New System.Drawing.Point(6, 20)
        Me.lvUpdateList.MultiSelect = False
        Me.lvUpdateList.Name = "lvUpdateList"
        Me.lvUpdateList.Size = New System.Drawing.Size(462, 137)
        Me.lvUpdateList.TabIndex = 0
        Me.lvUpdateList.UseCompatibleStateImageBehavior = False
        Me.lvUpdateList.View = System.Windows.Forms.View.Details
        '
        'chProduct
        '
        Me.chProduct.Text = "Product"
        '
        'chVersion
        '
        Me.chVersion.Text = "Version"
        '
        'chReleased
        '
        Me.chReleased.Text = "Released"
        '
        'frmInstallReminder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(570, 393)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.CtlButtonStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInstallReminder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Misario Update Service Notification"
        Me.TopMost = True
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        CType(Me.pbStatusIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CtlButtonStrip1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlMain As Misario.Windows.Controls.ThemedPanel
    Friend WithEvents pbStatusIcon As Misario.Windows.Controls.Animation.AnimatedIcon
    Friend WithEvents CtlButtonStrip1 As Misario.Windows.Controls.ctlButtonStrip
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents rdoInstallNow As System.Windows.Forms.RadioButton
    Friend WithEvents rdoInstallLater As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lvUpdateList As System.Windows.Forms.ListView
    Friend WithEvents chProduct As System.Windows.Forms.ColumnHeader
    Friend WithEvents chVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents chReleased As System.Windows.Forms.ColumnHeader
End Class
