' Animates a colour plasma over a picture. A grid of sine-based values, one per pixel, is offset
' by the millisecond tick count and looked up in a 256-colour palette, and the result is blended
' with the original pixels at weight 0.5 every frame. The palette is a dark-to-bright-to-dark ramp
' of one randomly chosen colour. Palette and grid are rebuilt together by a repeating two-second
' timer while running and by clicks on the picture. The constructor builds both, since OnStart
' only starts that timer.
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Graphics

Namespace Controls.Animation
Public Class PlasmaEffect
    Inherits PictureBoxEffect

#Region " Member Variables "
    ''' <summary>
    ''' The Palette property can replace this array; CreatePalette resizes it back to 256 entries.
    ''' </summary>
    Private _Palette(255) As Color
    Public Property Palette() As Color()
        Get
            Return _Palette
        End Get
        Set(ByVal Value As Color())
            _Palette = Value
        End Set
    End Property

    ''' <summary>
    ''' Per-pixel palette offsets from 0 to 255, indexed (x, y).
    ''' </summary>
    Private _Cloud(,) As Integer
    Private WithEvents _PaletteTimer As New System.Timers.Timer(2000)
#End Region

#Region " Base Class Overrides "
    Public Sub CreatePalette()
        Try
            Dim colors() As Color = New Color() { _
                                Color.Red, Color.Black, Color.Blue, _
                                Color.Green, Color.Cyan, Color.Pink, _
                                Color.Magenta, Color.DarkGreen, Color.Goldenrod, _
                                Color.SlateBlue, Color.Yellow, _
                                Color.Aquamarine, Color.Fuchsia, Color.Orange, Color.Tomato}
            Dim base As HsbColor = Misario.Utility.Graphics.HsbColor.FromRGB(colors(_Rnd.Next(0, colors.Length)))
            ReDim Preserve _Palette(255)
            For i As Integer = 0 To 127
                ' Brightness climbs from 0 at i = 0 to 254 / 255 at i = 127 (i = 64 gives about
                ' 0.50), while hue and saturation stay those of the chosen colour.
                base.B = i / 255.0 * 2
                _Palette(i) = base.ToRGB
            Next
            For j As Integer = 128 To 255
                ' Mirror the ramp (entry 128 copies 127, entry 255 copies 0), so the cycle is dark
                ' at both ends and wraps without a jump.
                _Palette(j) = _Palette(255 - j)
            Next
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Protected Overrides Sub OnRefresh()
        Try
            'verify that working / original fastbitmaps are allocated
            If _FastBitmapWorking Is Nothing OrElse _FastBitmapOriginal Is Nothing Then
                [Stop]()
                Exit Sub
            End If
            ' Adding the tick count shifts every pixel one palette slot per millisecond, which
            ' makes the bands flow, and Mod wraps the index into the palette.
            Dim iTime As Integer = Environment.TickCount
            'process this effect
            For x As Integer = 0 To _FastBitmapWorking.Width - 1
                For y As Integer = 0 To _FastBitmapWorking.Height - 1
                    'modify this bits color based on the plasma cloud
                    _FastBitmapWorking.PixelColor(x, y) = _
                        GraphicsHelpers.BlendColors(Palette((_Cloud(x, y) + iTime) Mod Palette.Length), _
                                                    _FastBitmapOriginal.PixelColor(x, y), _
                                                    0.5F)
                Next
            Next
            If Not _PictureBox Is Nothing Then
                _FastBitmapWorking.Flush()
                _PictureBox.Refresh()
            End If
            ' Rearmed only after drawing, because the base timer does not auto-reset.
            _Timer.Start()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Protected Overrides Sub OnStart()
        _PaletteTimer.AutoReset = True
        _PaletteTimer.Start()
    End Sub

    Protected Overrides Sub OnStop()
        _PaletteTimer.Stop()
    End Sub
#End Region

#Region " Middle Layer "
    Private Sub CreateCloud()
        Try
            'verify that working / original fastbitmaps are allocated
            If _FastBitmapWorking Is Nothing OrElse _FastBitmapOriginal Is Nothing Then
                [Stop]()
                Exit Sub
            End If

            ReDim Preserve _Cloud(_FastBitmapWorking.Width - 1, _FastBitmapWorking.Height - 1)
            ' iDev sets the wavelength: larger values give wider bands.
            Dim iDev As Integer = _Rnd.Next(1, 40)
            For x As Integer = 0 To _FastBitmapWorking.Width - 1
                For y As Integer = 0 To _FastBitmapWorking.Height - 1
                    'generate a pixel of the cloud based on a bunch of cool formula
                    _Cloud(x, y) = Convert.ToInt32((127.5 + 127.5 * Math.Sin(x / iDev)) + _
                        (127.5 + 127.5 * Math.Sin(y / iDev)) + _
                        (127.5 + 127.5 * Math.Sin(Math.Sqrt(x * x + y * y) / iDev))) \ 3
                Next
            Next
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
#End Region

#Region " Events "
    ''' <summary>
    ''' Fires on a pool thread every two seconds; OnStart and OnStop start and stop it.
    ''' </summary>
    Private Sub _PaletteTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _PaletteTimer.Elapsed
        CreatePalette()
        CreateCloud()
    End Sub

    ''' <summary>
    ''' A click picks a new colour and band width at once.
    ''' </summary>
    Private Sub _PictureBox_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _PictureBox.Click
        CreatePalette()
        CreateCloud()
    End Sub
#End Region

#Region " Constructors "
    Public Sub New(ByVal pb As PictureBox)
        MyBase.New(pb)
        Try
            CreatePalette()
            CreateCloud()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
#End Region
End Class
End Namespace
