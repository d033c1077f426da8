Imports System.Drawing
Imports Misario.Utility.Graphics

Public Class GraphicsTests

    <Fact>
    Public Sub FastBitmapWritesPixelsBackOnFlush()
        Using bmp As New Bitmap(3, 2)
            Dim fb As New FastBitmap(bmp)
            fb.PixelColor(2, 1) = Color.Red
            ' The byte-offset form addresses pixel (1, 1): 4 * (1 + 1 * Width).
            fb.PixelArgb(4 * (1 + 1 * fb.Width)) = Color.Blue.ToArgb
            Assert.Equal(0, bmp.GetPixel(2, 1).ToArgb)
            fb.Flush()
            Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(2, 1).ToArgb)
            Assert.Equal(Color.Blue.ToArgb, bmp.GetPixel(1, 1).ToArgb)
            Assert.Equal(Color.Red.ToArgb, New FastBitmap(bmp).PixelArgb(2, 1))
        End Using
    End Sub

    <Fact>
    Public Sub ColourHelpers()
        Assert.True(GraphicsHelpers.ColorsEqual(Color.Red, Color.FromArgb(255, 0, 0)))
        Assert.Equal(Color.FromArgb(255, 191, 0, 64).ToArgb, GraphicsHelpers.BlendColors(Color.Red, Color.Blue, 0.75F).ToArgb)
        Assert.Equal(Color.Black, GraphicsHelpers.GetContrastingColor(Color.Yellow))
        Assert.Equal(Color.White, GraphicsHelpers.GetContrastingColor(Color.Navy))
    End Sub
End Class
