Namespace Controls.Colors
    ''' <summary>
    ''' The two-dimensional field of the custom colour dialog: the two axes that the draw style
    ''' leaves to it (e.g. saturation by brightness for Hue), at the slider's value, with a
    ''' marker that the mouse drags.
    ''' </summary>
    Public Class ColorSwatch
        Inherits ColorAxesControl

        Public Event ColorSwatchScrolled(ByVal sender As Object, ByVal e As EventArgs)

        Private _MarkerColor As Color = Color.Black
        Private _Field As Bitmap
        Private _FieldKey As String = ""

        Public Property MarkerColor() As Color
            Get
                Return _MarkerColor
            End Get
            Set(ByVal value As Color)
                _MarkerColor = value
                Me.Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim w As Integer = System.Math.Max(1, Me.ClientSize.Width), h As Integer = System.Math.Max(1, Me.ClientSize.Height)
            Dim axes() As Double = ColorAxes.Split(DrawStyle, _HSB)
            ' The field depends only on the style, the slider's value and the size, so it is
            ' drawn again only when one of them changes.
            Dim key As String = String.Join("|", DrawStyle, axes(0), w, h)
            If _Field Is Nothing OrElse _FieldKey <> key Then
                If _Field IsNot Nothing Then _Field.Dispose()
                _Field = New Bitmap(w, h)
                For y As Integer = 0 To h - 1
                    For x As Integer = 0 To w - 1
                        _Field.SetPixel(x, y, ColorAxes.Join(DrawStyle, axes(0), x / System.Math.Max(1, w - 1), 1 - y / System.Math.Max(1, h - 1)).ToRGB)
                    Next
                Next
                _FieldKey = key
            End If
            e.Graphics.DrawImage(_Field, 0, 0, w, h)
            Dim mx As Integer = CInt(axes(1) * (w - 1)), my As Integer = CInt((1 - axes(2)) * (h - 1))
            Using p As New Pen(_MarkerColor)
                e.Graphics.DrawEllipse(p, mx - 5, my - 5, 10, 10)
            End Using
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>
        ''' Takes the swatch's two axes from a point; the slider's axis stays as it was.
        ''' </summary>
        Protected Overrides Sub MoveTo(ByVal pt As Point)
            Dim axes() As Double = ColorAxes.Split(DrawStyle, _HSB)
            Dim x As Double = ColorAxes.Clamp(pt.X / System.Math.Max(1, Me.ClientSize.Width - 1))
            Dim y As Double = ColorAxes.Clamp(1 - pt.Y / System.Math.Max(1, Me.ClientSize.Height - 1))
            _HSB = ColorAxes.Join(DrawStyle, axes(0), x, y)
            Me.Invalidate()
            RaiseEvent ColorSwatchScrolled(Me, EventArgs.Empty)
        End Sub

    End Class
End Namespace
