Option Explicit On
Option Strict Off

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlCustomerInfo
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            Manager = Nothing
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents Label15 As System.Windows.Forms.Label
    Public WithEvents Label14 As System.Windows.Forms.Label
    Public WithEvents Label23 As System.Windows.Forms.Label
    Public WithEvents Label24 As System.Windows.Forms.Label
    Public WithEvents Label25 As System.Windows.Forms.Label
    Public WithEvents Label26 As System.Windows.Forms.Label
    Public WithEvents Label27 As System.Windows.Forms.Label
    Public WithEvents Label28 As System.Windows.Forms.Label
    Public WithEvents Label18 As System.Windows.Forms.Label
    Public WithEvents Label21 As System.Windows.Forms.Label
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents lblPatientPostalCode As System.Windows.Forms.Label
    Public WithEvents txtEMail As System.Windows.Forms.TextBox
    Public WithEvents lblPatientState As System.Windows.Forms.Label
    Public WithEvents lblPatientCity As System.Windows.Forms.Label
    Public WithEvents Label20 As System.Windows.Forms.Label
    Public WithEvents lblPatientAddress1 As System.Windows.Forms.Label
    Public WithEvents lblPhoneNumber As System.Windows.Forms.Label
    Public WithEvents txtCountry As System.Windows.Forms.TextBox
    Public WithEvents txtFax As System.Windows.Forms.TextBox
    Public WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents btnClearAndReEnroll As System.Windows.Forms.Button
    Friend WithEvents btnCopyEnrollmentNumber As System.Windows.Forms.Button
    Friend WithEvents lblCustomerName As System.Windows.Forms.Label
    Friend WithEvents lblCity As System.Windows.Forms.Label
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents lblPostalCode As System.Windows.Forms.Label
    Friend WithEvents lblCountry As System.Windows.Forms.Label
    Friend WithEvents lblPhone As System.Windows.Forms.Label
    Friend WithEvents lblBack As System.Windows.Forms.Label
    Friend WithEvents lblFax As System.Windows.Forms.Label
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents lblCustomerNumber1 As System.Windows.Forms.Label
    Friend WithEvents lblCustomerNumber2 As System.Windows.Forms.Label
    Friend WithEvents lblCustomerNumber3 As System.Windows.Forms.Label
    Friend WithEvents lblCustomerNumber4 As System.Windows.Forms.Label
    Friend WithEvents lblCustomerNumber5 As System.Windows.Forms.Label
    Friend WithEvents lblCustomerNumber6 As System.Windows.Forms.Label
    Friend WithEvents lblCustomerNumber7 As System.Windows.Forms.Label
    Friend WithEvents lblCustomerNumber8 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lblPatientPostalCode = New System.Windows.Forms.Label()
        Me.txtEMail = New System.Windows.Forms.TextBox()
        Me.lblPatientState = New System.Windows.Forms.Label()
        Me.lblPatientCity = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.lblPatientAddress1 = New System.Windows.Forms.Label()
        Me.lblPhoneNumber = New System.Windows.Forms.Label()
        Me.txtCountry = New System.Windows.Forms.TextBox()
        Me.txtFax = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.btnClearAndReEnroll = New System.Windows.Forms.Button()
        Me.btnCopyEnrollmentNumber = New System.Windows.Forms.Button()
        Me.lblCustomerName = New System.Windows.Forms.Label()
        Me.lblCity = New System.Windows.Forms.Label()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.lblState = New System.Windows.Forms.Label()
        Me.lblPostalCode = New System.Windows.Forms.Label()
        Me.lblCountry = New System.Windows.Forms.Label()
        Me.lblPhone = New System.Windows.Forms.Label()
        Me.lblBack = New System.Windows.Forms.Label()
        Me.lblFax = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.lblCustomerNumber1 = New System.Windows.Forms.Label()
        Me.lblCustomerNumber2 = New System.Windows.Forms.Label()
        Me.lblCustomerNumber3 = New System.Windows.Forms.Label()
        Me.lblCustomerNumber4 = New System.Windows.Forms.Label()
        Me.lblCustomerNumber5 = New System.Windows.Forms.Label()
        Me.lblCustomerNumber6 = New System.Windows.Forms.Label()
        Me.lblCustomerNumber7 = New System.Windows.Forms.Label()
        Me.lblCustomerNumber8 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(3, 9)
        Me.Label15.Name = "Label15"
        Me.Label15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label15.Size = New System.Drawing.Size(87, 13)
        Me.Label15.TabIndex = 77
        Me.Label15.Text = "Customer Name:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(5, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label14.Location = New System.Drawing.Point(341, 263)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(11, 14)
        Me.Label14.TabIndex = 52
        Me.Label14.Text = "-"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.BackColor = System.Drawing.Color.Transparent
        Me.Label23.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label23.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(5, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label23.Location = New System.Drawing.Point(293, 263)
        Me.Label23.Name = "Label23"
        Me.Label23.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label23.Size = New System.Drawing.Size(11, 14)
        Me.Label23.TabIndex = 51
        Me.Label23.Text = "-"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.BackColor = System.Drawing.Color.Transparent
        Me.Label24.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label24.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(5, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label24.Location = New System.Drawing.Point(245, 263)
        Me.Label24.Name = "Label24"
        Me.Label24.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label24.Size = New System.Drawing.Size(11, 14)
        Me.Label24.TabIndex = 50
        Me.Label24.Text = "-"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.BackColor = System.Drawing.Color.Transparent
        Me.Label25.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label25.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(5, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label25.Location = New System.Drawing.Point(197, 263)
        Me.Label25.Name = "Label25"
        Me.Label25.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label25.Size = New System.Drawing.Size(11, 14)
        Me.Label25.TabIndex = 49
        Me.Label25.Text = "-"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.BackColor = System.Drawing.Color.Transparent
        Me.Label26.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label26.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(5, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label26.Location = New System.Drawing.Point(149, 263)
        Me.Label26.Name = "Label26"
        Me.Label26.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label26.Size = New System.Drawing.Size(11, 14)
        Me.Label26.TabIndex = 48
        Me.Label26.Text = "-"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.BackColor = System.Drawing.Color.Transparent
        Me.Label27.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label27.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(5, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label27.Location = New System.Drawing.Point(101, 263)
        Me.Label27.Name = "Label27"
        Me.Label27.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label27.Size = New System.Drawing.Size(11, 14)
        Me.Label27.TabIndex = 47
        Me.Label27.Text = "-"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.BackColor = System.Drawing.Color.Transparent
        Me.Label28.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label28.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(5, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label28.Location = New System.Drawing.Point(53, 263)
        Me.Label28.Name = "Label28"
        Me.Label28.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label28.Size = New System.Drawing.Size(11, 14)
        Me.Label28.TabIndex = 46
        Me.Label28.Text = "-"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label18.Location = New System.Drawing.Point(3, 171)
        Me.Label18.Name = "Label18"
        Me.Label18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label18.Size = New System.Drawing.Size(89, 13)
        Me.Label18.TabIndex = 84
        Me.Label18.Text = "Alternate Phone:"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.Color.Transparent
        Me.Label21.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Location = New System.Drawing.Point(3, 243)
        Me.Label21.Name = "Label21"
        Me.Label21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label21.Size = New System.Drawing.Size(101, 13)
        Me.Label21.TabIndex = 88
        Me.Label21.Text = "Enrollment Number:"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(3, 219)
        Me.Label16.Name = "Label16"
        Me.Label16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label16.Size = New System.Drawing.Size(39, 13)
        Me.Label16.TabIndex = 78
        Me.Label16.Text = "E-mail:"
        '
        'lblPatientPostalCode
        '
        Me.lblPatientPostalCode.AutoSize = True
        Me.lblPatientPostalCode.BackColor = System.Drawing.Color.Transparent
        Me.lblPatientPostalCode.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPatientPostalCode.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPatientPostalCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPatientPostalCode.Location = New System.Drawing.Point(180, 100)
        Me.lblPatientPostalCode.Name = "lblPatientPostalCode"
        Me.lblPatientPostalCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPatientPostalCode.Size = New System.Drawing.Size(68, 13)
        Me.lblPatientPostalCode.TabIndex = 79
        Me.lblPatientPostalCode.Text = "Postal Code:"
        Me.lblPatientPostalCode.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtEMail
        '
        Me.txtEMail.AcceptsReturn = True
        Me.txtEMail.BackColor = System.Drawing.SystemColors.Window
        Me.txtEMail.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtEMail.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEMail.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEMail.Location = New System.Drawing.Point(99, 216)
        Me.txtEMail.MaxLength = 70
        Me.txtEMail.Name = "txtEMail"
        Me.txtEMail.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtEMail.Size = New System.Drawing.Size(296, 20)
        Me.txtEMail.TabIndex = 9
        Me.txtEMail.Visible = False
        '
        'lblPatientState
        '
        Me.lblPatientState.AutoSize = True
        Me.lblPatientState.BackColor = System.Drawing.Color.Transparent
        Me.lblPatientState.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPatientState.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPatientState.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPatientState.Location = New System.Drawing.Point(3, 99)
        Me.lblPatientState.Name = "lblPatientState"
        Me.lblPatientState.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPatientState.Size = New System.Drawing.Size(37, 13)
        Me.lblPatientState.TabIndex = 80
        Me.lblPatientState.Text = "State:"
        '
        'lblPatientCity
        '
        Me.lblPatientCity.AutoSize = True
        Me.lblPatientCity.BackColor = System.Drawing.Color.Transparent
        Me.lblPatientCity.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPatientCity.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPatientCity.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPatientCity.Location = New System.Drawing.Point(3, 75)
        Me.lblPatientCity.Name = "lblPatientCity"
        Me.lblPatientCity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPatientCity.Size = New System.Drawing.Size(30, 13)
        Me.lblPatientCity.TabIndex = 81
        Me.lblPatientCity.Text = "City:"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.BackColor = System.Drawing.Color.Transparent
        Me.Label20.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(3, 123)
        Me.Label20.Name = "Label20"
        Me.Label20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label20.Size = New System.Drawing.Size(50, 13)
        Me.Label20.TabIndex = 86
        Me.Label20.Text = "Country:"
        '
        'lblPatientAddress1
        '
        Me.lblPatientAddress1.AutoSize = True
        Me.lblPatientAddress1.BackColor = System.Drawing.Color.Transparent
        Me.lblPatientAddress1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPatientAddress1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPatientAddress1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPatientAddress1.Location = New System.Drawing.Point(3, 30)
        Me.lblPatientAddress1.Name = "lblPatientAddress1"
        Me.lblPatientAddress1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPatientAddress1.Size = New System.Drawing.Size(41, 13)
        Me.lblPatientAddress1.TabIndex = 82
        Me.lblPatientAddress1.Text = "Street:"
        '
        'lblPhoneNumber
        '
        Me.lblPhoneNumber.AutoSize = True
        Me.lblPhoneNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblPhoneNumber.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPhoneNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPhoneNumber.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPhoneNumber.Location = New System.Drawing.Point(3, 147)
        Me.lblPhoneNumber.Name = "lblPhoneNumber"
        Me.lblPhoneNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPhoneNumber.Size = New System.Drawing.Size(81, 13)
        Me.lblPhoneNumber.TabIndex = 83
        Me.lblPhoneNumber.Text = "Phone Number:"
        '
        'txtCountry
        '
        Me.txtCountry.AcceptsReturn = True
        Me.txtCountry.BackColor = System.Drawing.SystemColors.Window
        Me.txtCountry.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCountry.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCountry.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCountry.Location = New System.Drawing.Point(99, 120)
        Me.txtCountry.MaxLength = 60
        Me.txtCountry.Name = "txtCountry"
        Me.txtCountry.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCountry.Size = New System.Drawing.Size(192, 20)
        Me.txtCountry.TabIndex = 5
        '
        'txtFax
        '
        Me.txtFax.AcceptsReturn = True
        Me.txtFax.BackColor = System.Drawing.SystemColors.Window
        Me.txtFax.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFax.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFax.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFax.Location = New System.Drawing.Point(99, 192)
        Me.txtFax.MaxLength = 20
        Me.txtFax.Name = "txtFax"
        Me.txtFax.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFax.Size = New System.Drawing.Size(192, 20)
        Me.txtFax.TabIndex = 8
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label19.Location = New System.Drawing.Point(3, 195)
        Me.Label19.Name = "Label19"
        Me.Label19.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label19.Size = New System.Drawing.Size(29, 13)
        Me.Label19.TabIndex = 85
        Me.Label19.Text = "Fax:"
        '
        'btnClearAndReEnroll
        '
        Me.btnClearAndReEnroll.Location = New System.Drawing.Point(14, 282)
        Me.btnClearAndReEnroll.Name = "btnClearAndReEnroll"
        Me.btnClearAndReEnroll.Size = New System.Drawing.Size(120, 23)
        Me.btnClearAndReEnroll.TabIndex = 89
        Me.btnClearAndReEnroll.Text = "Clear and Re-Enroll"
        Me.btnClearAndReEnroll.UseVisualStyleBackColor = True
        Me.btnClearAndReEnroll.Visible = False
        '
        'btnCopyEnrollmentNumber
        '
        Me.btnCopyEnrollmentNumber.Location = New System.Drawing.Point(140, 282)
        Me.btnCopyEnrollmentNumber.Name = "btnCopyEnrollmentNumber"
        Me.btnCopyEnrollmentNumber.Size = New System.Drawing.Size(120, 23)
        Me.btnCopyEnrollmentNumber.TabIndex = 90
        Me.btnCopyEnrollmentNumber.Text = "Copy Enrollment #"
        Me.btnCopyEnrollmentNumber.UseVisualStyleBackColor = True
        Me.btnCopyEnrollmentNumber.Visible = False
        '
        'lblCustomerName
        '
        Me.lblCustomerName.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCustomerName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCustomerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerName.Location = New System.Drawing.Point(99, 6)
        Me.lblCustomerName.Name = "lblCustomerName"
        Me.lblCustomerName.Size = New System.Drawing.Size(296, 21)
        Me.lblCustomerName.TabIndex = 91
        Me.lblCustomerName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCity
        '
        Me.lblCity.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCity.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCity.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCity.Location = New System.Drawing.Point(99, 72)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(235, 21)
        Me.lblCity.TabIndex = 92
        Me.lblCity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAddress
        '
        Me.lblAddress.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblAddress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAddress.Location = New System.Drawing.Point(99, 30)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(235, 38)
        Me.lblAddress.TabIndex = 93
        '
        'lblState
        '
        Me.lblState.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblState.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblState.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblState.Location = New System.Drawing.Point(99, 96)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(67, 21)
        Me.lblState.TabIndex = 94
        Me.lblState.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPostalCode
        '
        Me.lblPostalCode.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblPostalCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPostalCode.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPostalCode.Location = New System.Drawing.Point(253, 96)
        Me.lblPostalCode.Name = "lblPostalCode"
        Me.lblPostalCode.Size = New System.Drawing.Size(81, 21)
        Me.lblPostalCode.TabIndex = 95
        Me.lblPostalCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCountry
        '
        Me.lblCountry.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCountry.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCountry.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCountry.Location = New System.Drawing.Point(99, 120)
        Me.lblCountry.Name = "lblCountry"
        Me.lblCountry.Size = New System.Drawing.Size(192, 21)
        Me.lblCountry.TabIndex = 96
        Me.lblCountry.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPhone
        '
        Me.lblPhone.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblPhone.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPhone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPhone.Location = New System.Drawing.Point(99, 144)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.Size = New System.Drawing.Size(192, 21)
        Me.lblPhone.TabIndex = 97
        Me.lblPhone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBack
        '
        Me.lblBack.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblBack.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBack.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBack.Location = New System.Drawing.Point(99, 168)
        Me.lblBack.Name = "lblBack"
        Me.lblBack.Size = New System.Drawing.Size(192, 21)
        Me.lblBack.TabIndex = 98
        Me.lblBack.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFax
        '
        Me.lblFax.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblFax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFax.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFax.Location = New System.Drawing.Point(99, 192)
        Me.lblFax.Name = "lblFax"
        Me.lblFax.Size = New System.Drawing.Size(192, 21)
        Me.lblFax.TabIndex = 99
        Me.lblFax.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEmail
        '
        Me.lblEmail.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEmail.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmail.Location = New System.Drawing.Point(99, 216)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(296, 21)
        Me.lblEmail.TabIndex = 100
        Me.lblEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCustomerNumber1
        '
        Me.lblCustomerNumber1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCustomerNumber1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCustomerNumber1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerNumber1.Location = New System.Drawing.Point(14, 259)
        Me.lblCustomerNumber1.Name = "lblCustomerNumber1"
        Me.lblCustomerNumber1.Size = New System.Drawing.Size(40, 21)
        Me.lblCustomerNumber1.TabIndex = 101
        Me.lblCustomerNumber1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCustomerNumber2
        '
        Me.lblCustomerNumber2.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCustomerNumber2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCustomerNumber2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerNumber2.Location = New System.Drawing.Point(62, 259)
        Me.lblCustomerNumber2.Name = "lblCustomerNumber2"
        Me.lblCustomerNumber2.Size = New System.Drawing.Size(40, 21)
        Me.lblCustomerNumber2.TabIndex = 102
        Me.lblCustomerNumber2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCustomerNumber3
        '
        Me.lblCustomerNumber3.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCustomerNumber3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCustomerNumber3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerNumber3.Location = New System.Drawing.Point(110, 259)
        Me.lblCustomerNumber3.Name = "lblCustomerNumber3"
        Me.lblCustomerNumber3.Size = New System.Drawing.Size(40, 21)
        Me.lblCustomerNumber3.TabIndex = 103
        Me.lblCustomerNumber3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCustomerNumber4
        '
        Me.lblCustomerNumber4.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCustomerNumber4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCustomerNumber4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerNumber4.Location = New System.Drawing.Point(158, 259)
        Me.lblCustomerNumber4.Name = "lblCustomerNumber4"
        Me.lblCustomerNumber4.Size = New System.Drawing.Size(40, 21)
        Me.lblCustomerNumber4.TabIndex = 104
        Me.lblCustomerNumber4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCustomerNumber5
        '
        Me.lblCustomerNumber5.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCustomerNumber5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCustomerNumber5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerNumber5.Location = New System.Drawing.Point(207, 259)
        Me.lblCustomerNumber5.Name = "lblCustomerNumber5"
        Me.lblCustomerNumber5.Size = New System.Drawing.Size(40, 21)
        Me.lblCustomerNumber5.TabIndex = 105
        Me.lblCustomerNumber5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCustomerNumber6
        '
        Me.lblCustomerNumber6.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCustomerNumber6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCustomerNumber6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerNumber6.Location = New System.Drawing.Point(254, 259)
        Me.lblCustomerNumber6.Name = "lblCustomerNumber6"
        Me.lblCustomerNumber6.Size = New System.Drawing.Size(40, 21)
        Me.lblCustomerNumber6.TabIndex = 106
        Me.lblCustomerNumber6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCustomerNumber7
        '
        Me.lblCustomerNumber7.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCustomerNumber7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCustomerNumber7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerNumber7.Location = New System.Drawing.Point(302, 259)
        Me.lblCustomerNumber7.Name = "lblCustomerNumber7"
        Me.lblCustomerNumber7.Size = New System.Drawing.Size(40, 21)
        Me.lblCustomerNumber7.TabIndex = 107
        Me.lblCustomerNumber7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCustomerNumber8
        '
        Me.lblCustomerNumber8.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCustomerNumber8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCustomerNumber8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerNumber8.Location = New System.Drawing.Point(350, 259)
        Me.lblCustomerNumber8.Name = "lblCustomerNumber8"
        Me.lblCustomerNumber8.Size = New System.Drawing.Size(40, 21)
        Me.lblCustomerNumber8.TabIndex = 108
        Me.lblCustomerNumber8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ctlCustomerInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblCustomerNumber7)
        Me.Controls.Add(Me.lblCustomerNumber6)
        Me.Controls.Add(Me.lblCustomerNumber5)
        Me.Controls.Add(Me.lblCustomerNumber4)
        Me.Controls.Add(Me.lblCustomerNumber3)
        Me.Controls.Add(Me.lblCustomerNumber2)
        Me.Controls.Add(Me.lblCustomerNumber1)
        Me.Controls.Add(Me.lblCustomerNumber8)
        Me.Controls.Add(Me.lblEmail)
        Me.Controls.Add(Me.lblFax)
        Me.Controls.Add(Me.lblCountry)
        Me.Controls.Add(Me.lblCity)
        Me.Controls.Add(Me.lblCustomerName)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.txtEMail)
        Me.Controls.Add(Me.lblPatientState)
        Me.Controls.Add(Me.lblPatientCity)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.lblPatientAddress1)
        Me.Controls.Add(Me.txtCountry)
        Me.Controls.Add(Me.txtFax)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.btnCopyEnrollmentNumber)
        Me.Controls.Add(Me.btnClearAndReEnroll)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.Label27)
        Me.Controls.Add(Me.Label28)
        Me.Controls.Add(Me.lblAddress)
        Me.Controls.Add(Me.lblPostalCode)
        Me.Controls.Add(Me.lblState)
        Me.Controls.Add(Me.lblPhone)
        Me.Controls.Add(Me.lblBack)
        Me.Controls.Add(Me.lblPatientPostalCode)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.lblPhoneNumber)
        Me.Controls.Add(Me.Label21)
        Me.Name = "ctlCustomerInfo"
        Me.Size = New System.Drawing.Size(449, 308)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
