Namespace Controls.Colors
    ''' <summary>
    ''' How a draw style splits a colour into the slider's axis and the swatch's two axes, each
    ''' a fraction 0..1. Hue: the slider is the hue, the swatch saturation (x) by brightness (y);
    ''' Saturation and Brightness take that axis out in the same way; Red, Green and Blue split
    ''' the RGB channels alike.
    ''' </summary>
    Friend Class ColorAxes

        ''' <summary>Splits c into (slider, x, y).</summary>
        Public Shared Function Split(ByVal style As enumDrawStyle, ByVal c As HsbColor) As Double()
            Dim rgb As Color = c.ToRGB
            Dim r As Double = rgb.R / 255, g As Double = rgb.G / 255, b As Double = rgb.B / 255
            Select Case style
                Case enumDrawStyle.Saturation : Return New Double() {c.S, c.H, c.B}
                Case enumDrawStyle.Brightness : Return New Double() {c.B, c.H, c.S}
                Case enumDrawStyle.Red : Return New Double() {r, g, b}
                Case enumDrawStyle.Green : Return New Double() {g, r, b}
                Case enumDrawStyle.Blue : Return New Double() {b, r, g}
                Case Else : Return New Double() {c.H, c.S, c.B}
            End Select
        End Function

        ''' <summary>Builds the colour at slider value s and swatch point (x, y).</summary>
        Public Shared Function Join(ByVal style As enumDrawStyle, ByVal s As Double, ByVal x As Double, ByVal y As Double) As HsbColor
            Select Case style
                Case enumDrawStyle.Saturation : Return New HsbColor(x, s, y)
                Case enumDrawStyle.Brightness : Return New HsbColor(x, y, s)
                Case enumDrawStyle.Red : Return HsbColor.FromRGB(Channels(s, x, y))
                Case enumDrawStyle.Green : Return HsbColor.FromRGB(Channels(x, s, y))
                Case enumDrawStyle.Blue : Return HsbColor.FromRGB(Channels(x, y, s))
                Case Else : Return New HsbColor(s, x, y)
            End Select
        End Function

        Private Shared Function Channels(ByVal r As Double, ByVal g As Double, ByVal b As Double) As Color
            Return Color.FromArgb(CInt(Clamp(r) * 255), CInt(Clamp(g) * 255), CInt(Clamp(b) * 255))
        End Function

        Public Shared Function Clamp(ByVal v As Double) As Double
            Return System.Math.Max(0, System.Math.Min(1, v))
        End Function

        Public Shared Function Copy(ByVal c As HsbColor) As HsbColor
            Return New HsbColor(c.A, c.H, c.S, c.B)
        End Function

    End Class
End Namespace

Namespace Controls.Colors
    ''' <summary>
    ''' What the swatch and the slider share: the draw style and the colour, kept as HSB so a
    ''' grey keeps its hue.
    ''' </summary>
    Public MustInherit Class ColorAxesControl
        Inherits UserControl

        Private _DrawStyle As enumDrawStyle = enumDrawStyle.Hue
        Protected _HSB As New HsbColor(0, 1, 1)

        Protected Sub New()
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property DrawStyle() As enumDrawStyle
            Get
                Return _DrawStyle
            End Get
            Set(ByVal value As enumDrawStyle)
                _DrawStyle = value
                Me.Invalidate()
            End Set
        End Property

        Public Property HSB() As HsbColor
            Get
                Return ColorAxes.Copy(_HSB)
            End Get
            Set(ByVal value As HsbColor)
                _HSB = ColorAxes.Copy(value)
                Me.Invalidate()
            End Set
        End Property

        Public Property RGB() As Color
            Get
                Return _HSB.ToRGB
            End Get
            Set(ByVal value As Color)
                Me.HSB = HsbColor.FromRGB(value)
            End Set
        End Property

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left Then MoveTo(e.Location)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If e.Button = MouseButtons.Left Then MoveTo(e.Location)
        End Sub

        ''' <summary>
        ''' Takes this control's axes of the colour from a point in it.
        ''' </summary>
        Protected MustOverride Sub MoveTo(ByVal pt As Point)

    End Class
End Namespace
