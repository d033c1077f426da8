' Scales a check box like any control and also paints a check glyph sized to the scale. The
' constructor subscribes to the check box's Paint event. Each resize rebuilds the glyph rectangle
' from the system menu-check size. The paint handler draws the box for the current check state
' into that rectangle at the control's top-left corner.
Imports Misario.Utility
Imports System.Drawing
Imports System.Windows

Namespace Controls.ControlSizers
    Public Class CheckBoxSizer
        Inherits ControlSizer

        Private _CheckBox As CheckBox
        Private _BoxRect As Rectangle

        ''' <summary>
        ''' The rectangle is rebuilt from the system size times the raw scale on every call; for
        ''' example a 13x13 check size with scale (2, 1) gives 26x13. It does not use the
        ''' aspect-preserving factor the base class may apply.
        ''' </summary>
        Protected Overrides Sub OnResize(ByVal scale As System.Drawing.PointF)
            MyBase.OnResize(scale)

            'Resize box
            _BoxRect = New Rectangle(0, 0, _
                SystemInformation.MenuCheckSize.Width * scale.X, _
                SystemInformation.MenuCheckSize.Height * scale.Y)
        End Sub

        Private Sub CheckBox_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
            Dim CheckState As ButtonState = ButtonState.Normal

            Select Case _CheckBox.CheckState
                Case System.Windows.Forms.CheckState.Checked
                    CheckState = ButtonState.Checked
                Case System.Windows.Forms.CheckState.Indeterminate
                    ' ButtonState has no indeterminate value, so an indeterminate box is drawn
                    ' checked in the inactive style.
                    CheckState = ButtonState.Inactive Or ButtonState.Checked
                Case System.Windows.Forms.CheckState.Unchecked
                    CheckState = ButtonState.Normal
            End Select

            ControlPaint.DrawCheckBox(e.Graphics, _BoxRect, CheckState)
        End Sub

#Region " Constructors "

        Public Sub New(ByVal chk As CheckBox, ByVal bMaintainAspectRatio As Boolean)
            MyBase.New(chk, bMaintainAspectRatio)
            'cache variables
            _CheckBox = chk
            ' Until the first resize the glyph uses the unscaled system size.
            _BoxRect = New Rectangle(0, 0, SystemInformation.MenuCheckSize.Width, SystemInformation.MenuCheckSize.Height)
            AddHandler _CheckBox.Paint, AddressOf CheckBox_Paint
        End Sub

#End Region

    End Class

End Namespace
