<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlINISettings
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            RemoveHandler Globals.IniSettings.Loaded, AddressOf IniSettings_Loaded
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
        Me.lvSettings = New System.Windows.Forms.ListView()
        Me.chSetting = New System.Windows.Forms.ColumnHeader()
        Me.chValue = New System.Windows.Forms.ColumnHeader()
        Me.chOverridable = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'lvSettings
        '
        Me.lvSettings.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chSetting, Me.chValue, Me.chOverridable})
        Me.lvSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvSettings.FullRowSelect = True
        Me.lvSettings.GridLines = True
        Me.lvSettings.Location = New System.Drawing.Point(0, 0)
        Me.lvSettings.MultiSelect = False
        Me.lvSettings.Name = "lvSettings"
        Me.lvSettings.Size = New System.Drawing.Size(550, 395)
        Me.lvSettings.TabIndex = 1
        Me.lvSettings.UseCompatibleStateImageBehavior = False
        Me.lvSettings.View = System.Windows.Forms.View.Details
        '
        'chSetting
        '
        Me.chSetting.Text = "Setting"
        Me.chSetting.Width = 220
        '
        'chValue
        '
        Me.chValue.Text = "Value"
        Me.chValue.Width = 85
        '
        'chOverridable
        '
        Me.chOverridable.Text = "Overridable"
        '
        'ctlINISettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lvSettings)
        Me.Name = "ctlINISettings"
        Me.Size = New System.Drawing.Size(550, 395)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvSettings As System.Windows.Forms.ListView
    Friend WithEvents chSetting As System.Windows.Forms.ColumnHeader
    Friend WithEvents chValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents chOverridable As System.Windows.Forms.ColumnHeader
End Class
