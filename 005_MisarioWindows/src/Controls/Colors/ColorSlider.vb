Namespace Controls.Colors
    ''' <summary>
    ''' The vertical bar of the custom colour dialog: the one axis of the draw style (e.g. the
    ''' hue), top 1 and bottom 0, with a pointer on each side that the mouse drags.
    ''' </summary>
    Public Class ColorSlider
        Inherits ColorAxesControl

        Public Event ColorSliderScroll(ByVal sender As Object, ByVal e As EventArgs)

        Private Const ARROW As Integer = 8

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim h As Integer = System.Math.Max(2, Me.ClientSize.Height)
            Dim barWidth As Integer = System.Math.Max(1, Me.ClientSize.Width - 2 * ARROW)
            Dim axes() As Double = ColorAxes.Split(DrawStyle, _HSB)
            Dim py As Integer = CInt((1 - axes(0)) * (h - 1))
            ' The hue bar shows pure hues; the other bars keep the colour's other two axes.
            If DrawStyle = enumDrawStyle.Hue Then axes = New Double() {axes(0), 1, 1}
            For y As Integer = 0 To h - 1
                Using p As New Pen(ColorAxes.Join(DrawStyle, 1 - y / (h - 1), axes(1), axes(2)).ToRGB)
                    e.Graphics.DrawLine(p, ARROW, y, ARROW + barWidth - 1, y)
                End Using
            Next
            Dim rx As Integer = Me.ClientSize.Width - 1
            e.Graphics.FillPolygon(SystemBrushes.ControlText, New Point() {New Point(0, py - 4), New Point(ARROW - 1, py), New Point(0, py + 4)})
            e.Graphics.FillPolygon(SystemBrushes.ControlText, New Point() {New Point(rx, py - 4), New Point(rx - ARROW + 1, py), New Point(rx, py + 4)})
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>
        ''' Takes the slider's axis from a height; the other two axes stay as they were.
        ''' </summary>
        Protected Overrides Sub MoveTo(ByVal pt As Point)
            Dim axes() As Double = ColorAxes.Split(DrawStyle, _HSB)
            _HSB = ColorAxes.Join(DrawStyle, ColorAxes.Clamp(1 - pt.Y / System.Math.Max(1, Me.ClientSize.Height - 1)), axes(1), axes(2))
            Me.Invalidate()
            RaiseEvent ColorSliderScroll(Me, EventArgs.Empty)
        End Sub

    End Class
End Namespace
