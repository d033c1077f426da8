Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace Graphics

    ''' <summary>
    ''' Copies a bitmap's pixels into memory as 32-bit ARGB values for fast reading and writing.
    ''' Flush writes them back into the bitmap.
    ''' </summary>
    Public Class FastBitmap
        Implements IDisposable
        Private _Bitmap As Bitmap
        Private _Pixels As Integer()
        Private _Width As Integer
        Private _Height As Integer

        Public ReadOnly Property Width() As Integer
            Get
                Return _Width
            End Get
        End Property

        Public ReadOnly Property Height() As Integer
            Get
                Return _Height
            End Get
        End Property

        Public Property PixelArgb(ByVal x As Integer, ByVal y As Integer) As Integer
            Get
                Return _Pixels(x + y * _Width)
            End Get
            Set(ByVal value As Integer)
                _Pixels(x + y * _Width) = value
            End Set
        End Property

        ''' <summary>
        ''' The pixel at a byte offset, 4 * (x + y * Width).
        ''' </summary>
        Public Property PixelArgb(ByVal byteOffset As Integer) As Integer
            Get
                Return _Pixels(byteOffset \ 4)
            End Get
            Set(ByVal value As Integer)
                _Pixels(byteOffset \ 4) = value
            End Set
        End Property

        Public Property PixelColor(ByVal x As Integer, ByVal y As Integer) As Color
            Get
                Return Color.FromArgb(PixelArgb(x, y))
            End Get
            Set(ByVal value As Color)
                PixelArgb(x, y) = value.ToArgb
            End Set
        End Property

        Private Function LockBits(ByVal mode As ImageLockMode) As BitmapData
            Return _Bitmap.LockBits(New Rectangle(0, 0, _Width, _Height), mode, PixelFormat.Format32bppArgb)
        End Function

        Public Sub Flush()
            Dim bd As BitmapData = LockBits(ImageLockMode.WriteOnly)
            For y As Integer = 0 To _Height - 1
                Marshal.Copy(_Pixels, y * _Width, bd.Scan0 + y * bd.Stride, _Width)
            Next
            _Bitmap.UnlockBits(bd)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Pixels = Nothing
            _Bitmap = Nothing
        End Sub

        Public Sub New(ByVal bmp As Bitmap)
            _Bitmap = bmp
            _Width = bmp.Width
            _Height = bmp.Height
            ReDim _Pixels(_Width * _Height - 1)
            Dim bd As BitmapData = LockBits(ImageLockMode.ReadOnly)
            For y As Integer = 0 To _Height - 1
                Marshal.Copy(bd.Scan0 + y * bd.Stride, _Pixels, y * _Width, _Width)
            Next
            _Bitmap.UnlockBits(bd)
        End Sub
    End Class

End Namespace
