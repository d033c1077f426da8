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

    <Fact>
    Public Sub MultiIconReplacesAnImageInPlace()
        Dim mi As New MultiIcon(IconFile())
        Using bmp As New Bitmap(16, 16)
            bmp.SetPixel(0, 0, Color.Red)
            mi.SetIconBySize(New Size(16, 16), bmp)
        End Using
        Using bmp As New Bitmap(12, 12)
            mi.SetIconBySize(MultiIcon.enumIconSizes._12x12, bmp)
        End Using
        Dim bytes() As Byte = mi.GetBytes
        ' 1024 colour bytes and 16 mask rows of 4 bytes; the rows run bottom-up, so the top-left
        ' pixel starts the last row.
        Assert.Equal(1024 + 64, BitConverter.ToInt32(bytes, 38 + 20))
        Assert.Equal(Color.Red.ToArgb, BitConverter.ToInt32(bytes, 38 + 40 + 15 * 64))
        Assert.Equal(CByte(240), bytes(1165))
        Assert.Equal(576 + 48, BitConverter.ToInt32(bytes, 1166 + 20))
    End Sub

    ''' <summary> An icon file with a 16x16 and a 12x12 image at 32 bits, all pixels zero. </summary>
    Private Shared Function IconFile() As Byte()
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms)
        w.Write(CShort(0)) : w.Write(CShort(1)) : w.Write(CShort(2))
        Dim offset As Integer = 38
        For Each n As Integer In {16, 12}
            w.Write(CByte(n)) : w.Write(CByte(n)) : w.Write(CShort(0)) : w.Write(CShort(1)) : w.Write(CShort(32))
            w.Write(40 + n * n * 4 + n * 4) : w.Write(offset)
            offset += 40 + n * n * 4 + n * 4
        Next
        For Each n As Integer In {16, 12}
            w.Write(40) : w.Write(n) : w.Write(n * 2) : w.Write(CShort(1)) : w.Write(CShort(32))
            w.Write(New Byte(24 + n * n * 4 + n * 4 - 1) {})
        Next
        Return ms.ToArray
    End Function
End Class
