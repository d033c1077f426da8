' Loads an icon file (a directory header followed by one entry per image) into an in-memory stream
' and lets callers read out or overwrite single images. Each constructor gathers the bytes and
' passes them to InitializeIcon, which parses the header and entries and fills _Sizes in the same
' order as _Icons, so an index into one list is valid in the other. Lookups by size and colour
' depth scan that list. GetIcon then builds a one-image icon from the matched entry, while SetIcon
' writes a bitmap header, pixels and mask over that entry's image data in the shared stream.
' GetBytes and Equals read the whole stream, so they include any images rewritten by SetIcon.
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Misario.Utility.Exceptions

Namespace Graphics
Public Class MultiIcon
    Implements IDisposable

#Region "Local Storage"
    ''' <summary>
    ''' Built over the loaded byte array, so it cannot grow. Entry ImageOffset values point into it,
    ''' and SetIcon overwrites image data in place.
    ''' </summary>
    Private _Stream As MemoryStream
    Private _Header As IconResourceHeader
    ''' <summary>
    ''' One entry per image, in file order. Index i here matches index i in _Sizes.
    ''' </summary>
    Private _Icons As New List(Of IconResourceEntry)
    Private _Sizes As New List(Of Size)
    ''' <summary>
    ''' Indexed by enumIconSizes values, so the order of the Adds in InitializeIcon must match the
    ''' enum, with 12x12 last at index 6.
    ''' </summary>
    Private _StandardSizes As New List(Of Size)

    ''' <summary>
    ''' Taken from the directory header. InitializeIcon reads exactly this many entries.
    ''' </summary>
    Public ReadOnly Property Count() As Short
        Get
            Return _Header.IconCount
        End Get
    End Property

    Public ReadOnly Property Sizes() As List(Of Size)
        Get
            Return _Sizes
        End Get
    End Property

    ''' <summary>
    ''' Each access builds a new Icon through GetIcon; nothing is cached.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal IconIndex As Integer) As Icon
        Get
            Return GetIcon(IconIndex)
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Parses the buffer as a six-byte header followed by sixteen-byte entries read back to back.
    ''' Errors go to HandleError: a Retry result re-runs the failing statement, Ignore skips it, and
    ''' any other result leaves the method with whatever was set up so far.
    ''' </summary>
    Private Sub InitializeIcon(ByVal buffer As Byte())
        On Error GoTo ErrorHandler
        _Stream = New MemoryStream(buffer)
        _Stream.Seek(0, SeekOrigin.Begin)

        _Header = New IconResourceHeader(_Stream)
        ' IconResourceEntry does not seek, so entry i starts where the previous reader stopped, at
        ' byte 6 + 16 * i.
        For i As Integer = 0 To _Header.IconCount - 1
            _Icons.Add(New IconResourceEntry(_Stream, i))
        Next

        _Sizes = GetSizeArray()

        _StandardSizes = New List(Of Size)
        With _StandardSizes
            .Add(New Size(16, 16))
            .Add(New Size(24, 24))
            .Add(New Size(32, 32))
            .Add(New Size(48, 48))
            .Add(New Size(64, 64))
            .Add(New Size(128, 128))
            .Add(New Size(12, 12))
        End With

        Exit Sub
ErrorHandler:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Returns every byte of the stream, including images rewritten by SetIcon. The stream position
    ''' is left at the end.
    ''' </summary>
    Public Function GetBytes() As Byte()
        _Stream.Seek(0, SeekOrigin.Begin)
        Return New BinaryReader(_Stream).ReadBytes(_Stream.Length)
    End Function

    ''' <summary>
    ''' Widths and heights come straight from the entry's single bytes, so each is in the range 0 to
    ''' 255.
    ''' </summary>
    Private Function GetSizeArray() As List(Of Size)
        On Error GoTo ErrorHandler
        Dim _list As New List(Of Size)
        For Each Icon As IconResourceEntry In _Icons
            _list.Add(New Size(Icon.Width, Icon.Height))
        Next
        Return _list
ErrorHandler:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function

    ''' <summary>
    ''' Copies the pixels as 32-bit ARGB, top row first, giving stride times height bytes. For a
    ''' 32x32 bitmap the stride is 128, so the result is 4096 bytes. The lock is released before
    ''' returning.
    ''' </summary>
    Private Function BitmapToByteArray(ByVal bmp As Bitmap) As Byte()
        On Error GoTo ErrorHandler
        Dim bmpData As Imaging.BitmapData = bmp.LockBits(New Rectangle(New Point(0, 0), bmp.Size), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        Dim byteCount As Integer = bmpData.Stride * bmp.Height
        Dim buffer(byteCount - 1) As Byte
        Marshal.Copy(bmpData.Scan0, buffer, 0, byteCount)
        bmp.UnlockBits(bmpData)
        Return buffer
ErrorHandler:
        Resume Next
    End Function

    Private Function BitmapToDIBBuffer(ByVal bmp As Bitmap) As Byte()
        Dim buffer() As Byte = BitmapToByteArray(bmp)

        Dim stride As Integer
        stride = ((bmp.Width * 32) + 31) \ 128 * 4
        Return Nothing
    End Function

    ''' <summary>
    ''' Overwrites the image data of entry index, starting at its ImageOffset, with a
    ''' BITMAPINFOHEADER, then the pixel rows bottom-up, then a mask. Each write starts where the
    ''' last one ended. Neither the directory entry nor BytesInRes is changed, so the bitmap must
    ''' match the entry's size for the data to fit. On Error Resume Next means a failing statement
    ''' is skipped and the later ones still run.
    ''' </summary>
    Private Sub SetIcon(ByVal index As Integer, ByVal bmp As Bitmap)
        On Error Resume Next
        Dim Icon As IconResourceEntry = _Icons(index)
        Dim buffer() As Byte
        Dim offset As Integer = Icon.ImageOffset

        Dim bih As BITMAPINFOHEADER = New BITMAPINFOHEADER()
        bih.biSize = Marshal.SizeOf(GetType(BITMAPINFOHEADER))
        bih.biWidth = bmp.Width
        ' An icon image stores colour and mask stacked in one bitmap, so the header height is
        ' twice the image height, for example 64 for a 32x32 icon.
        bih.biHeight = bmp.Height * 2
        bih.biPlanes = 1
        bih.biBitCount = Icon.BitCount
        bih.biCompression = 0       '  //BI_RGB
        bih.biSizeImage = 0         '  // Buffer size Needed 0 for BI_RGB Uncompressed
        bih.biXPelsPerMeter = 0     '  // Not Used
        bih.biYPelsPerMeter = 0     '  // Not Used
        bih.biClrUsed = 0           '  // Not Used
        bih.biClrImportant = 0      '  // Not Used


        ' The mask is one bit per pixel, and each mask row is padded to a whole 4 bytes. For 32x32
        ' at 32 bits this gives 1024 pixels, 4096 colour bytes and 128 mask bytes. For 16x16 a row
        ' of 2 bytes is padded to 4, so 64 mask bytes.
        Dim PixBufSize As Int32 = bmp.Width * bmp.Height
        Dim ColBufSize As Int32 = (PixBufSize * Icon.BitCount) \ 8
        Dim MaskBufSize As Int32 = ((bmp.Width + 31) \ 32) * 4 * bmp.Height

        ' Replaces the zero set above with the colour and mask byte counts, for example 4096 + 128
        ' = 4224 for 32x32 at 32 bits.
        bih.biSizeImage = ColBufSize + MaskBufSize

        ' Marshal.SizeOf gives 40 for this explicit layout, because the last field starts at
        ' offset 36 and is four bytes long.
        buffer = New Byte((Marshal.SizeOf(bih)) - 1) {}

        ' The structure is marshalled to unmanaged memory and copied back to get its bytes in
        ' layout order. That memory is freed straight after.
        Dim ptr As IntPtr = Marshal.AllocHGlobal(buffer.Length)
        Marshal.StructureToPtr(bih, ptr, False)
        Marshal.Copy(ptr, buffer, 0, buffer.Length)
        Marshal.FreeHGlobal(ptr)
        If IsNothing(buffer) = False Then
            _Stream.Seek(offset, SeekOrigin.Begin)
            _Stream.Write(buffer, 0, buffer.Length)
            offset += buffer.Length
        End If

        'Write the PixelBuffer
        buffer = BitmapToByteArray(bmp)
        If IsNothing(buffer) = False Then
            _Stream.Seek(offset, SeekOrigin.Begin)
            ' The header's positive height makes the rows bottom-up, so the bitmap's last row is
            ' written first.
            Dim rowLength As Integer = buffer.Length \ bmp.Height
            For row As Integer = bmp.Height - 1 To 0 Step -1
                _Stream.Write(buffer, row * rowLength, rowLength)
            Next
            offset += buffer.Length
        End If

        'Write the MaskBuffer
        buffer = New Byte(MaskBufSize - 1) {}
        For i As Integer = 0 To buffer.Length - 1
            buffer(i) = 240
        Next
        If IsNothing(buffer) = False Then
            _Stream.Seek(offset, SeekOrigin.Begin)
            _Stream.Write(buffer, 0, buffer.Length)
            offset += buffer.Length
        End If
    End Sub

    ''' <summary>
    ''' Builds a standalone one-image icon file in memory: a six-byte header with count 1, one
    ''' sixteen-byte entry, then this entry's image bytes copied from _Stream. It then loads the
    ''' result with the Icon class at the entry's size.
    ''' </summary>
    Private Function GetIcon(ByVal index As Integer) As Icon
        On Error Resume Next
        Dim Icon As IconResourceEntry = _Icons(index)
        Dim buffer(Icon.BytesInRes) As Byte

        Dim mstream As New System.IO.MemoryStream()
        Dim writer As New System.IO.BinaryWriter(mstream)

        Const icon_count As Short = 1
        ' The header is 6 bytes and the single entry is 16, so the image data starts at byte 22.
        Const icon_offset As Integer = 22


        'Write the Icon Header
        With writer
            ' BinaryWriter picks its overload by field type, so Short fields write two bytes and
            ' Byte fields write one, matching the directory layout.
            .Write(_Header.Reserved) 'iReserved
            .Write(_Header.Type) 'iType
            .Write(icon_count) 'iCount

            'Write the Icon Resource
            .Write(Icon.Width) 'iWidth
            .Write(Icon.Height) 'iHeight
            .Write(Icon.ColorCount) 'iColorCount
            .Write(Icon.Reserved) 'iReserved
            .Write(Icon.Planes) 'iPlanes
            .Write(Icon.BitCount) 'iBitCount
            .Write(Icon.BytesInRes) 'iBytesInRes
            .Write(icon_offset)

            _Stream.Seek(Icon.ImageOffset, SeekOrigin.Begin)
            _Stream.Read(buffer, 0, Icon.BytesInRes)
            .Write(buffer)

            .Flush()
        End With

        'Now read it back in using the Icon Class
        mstream.Seek(0, SeekOrigin.Begin)
        Dim Result As New Icon(mstream, Icon.Width, Icon.Height)
        writer.Close()
        mstream.Close()
        buffer = Nothing

        Return Result
    End Function

    ''' <summary>
    ''' Returns the first entry whose width, height and bit count all match, or Nothing if none
    ''' does. ColorDepth values compare directly with BitCount; for example, Depth32Bit is 32.
    ''' </summary>
    Public Function GetIconBySize(ByVal objSize As Size, Optional ByVal ColorDepth As ColorDepth = ColorDepth.Depth32Bit) As Icon
        On Error GoTo ErrorHandler
        Dim i As Integer = 0
        Dim objIconSize As Size
        Dim RetVal As Icon = Nothing
        For i = 0 To _Sizes.Count - 1
            objIconSize = _Sizes(i)
            If objIconSize.Width = objSize.Width AndAlso objIconSize.Height = objSize.Height Then
                If _Icons(i).BitCount = ColorDepth Then
                    RetVal = GetIcon(i)
                    Exit For
                End If
            End If
        Next

        Return RetVal
ErrorHandler:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function

    ''' <summary>
    ''' Writes bmp over the first entry that matches both size and bit count. With no match, nothing
    ''' is written and no error is raised.
    ''' </summary>
    Public Sub SetIconBySize(ByVal objSize As Size, ByVal bmp As Bitmap, Optional ByVal ColorDepth As ColorDepth = ColorDepth.Depth32Bit)
        On Error GoTo ErrorHandler
        Dim i As Integer = 0
        Dim objIconSize As Size
        For i = 0 To _Sizes.Count - 1
            objIconSize = _Sizes(i)
            If objIconSize.Width = objSize.Width AndAlso objIconSize.Height = objSize.Height Then
                If _Icons(i).BitCount = ColorDepth Then
                    SetIcon(i, bmp)
                    Exit Sub
                End If
            End If
        Next
        Exit Sub
ErrorHandler:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Sub

    Public Sub SetIconBySize(ByVal StandardSize As enumIconSizes, ByVal bmp As Bitmap, Optional ByVal ColorDepth As ColorDepth = ColorDepth.Depth32Bit)
        On Error GoTo ErrorHandler
        ' The enum value is used as the list index. For example, _48x48 = 3 gives Size(48, 48),
        ' and aliases such as Large share _32x32's index 2.
        Dim objsize As Size = _StandardSizes(StandardSize)
        SetIconBySize(objsize, bmp, ColorDepth)
        Exit Sub
ErrorHandler:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Sub

    Public Function GetIconBySize(ByVal StandardSize As enumIconSizes, Optional ByVal ColorDepth As ColorDepth = ColorDepth.Depth32Bit) As Icon
        On Error GoTo ErrorHandler
        Dim objsize As Size = _StandardSizes(StandardSize)
        Return GetIconBySize(objsize, ColorDepth)
ErrorHandler:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function

    Public Function SizeExists(ByVal StandardSize As enumIconSizes, Optional ByVal ColorDepth As ColorDepth = ColorDepth.Depth32Bit) As Boolean
        On Error GoTo ErrorHandler
        Dim objsize As Size = _StandardSizes(StandardSize)
        Return SizeExists(objsize, ColorDepth)
ErrorHandler:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function

    ''' <summary>
    ''' Uses the same matching as GetIconBySize, so True means GetIconBySize with the same arguments
    ''' finds an icon.
    ''' </summary>
    Public Function SizeExists(ByVal objSize As Size, Optional ByVal ColorDepth As ColorDepth = ColorDepth.Depth32Bit) As Boolean
        On Error GoTo ErrorHandler
        Dim objIconSize As Size
        Dim RetVal As Boolean = False
        For i As Integer = 0 To _Sizes.Count - 1
            objIconSize = _Sizes(i)
            If objIconSize.Width = objSize.Width AndAlso objIconSize.Height = objSize.Height Then
                If _Icons(i).BitCount = ColorDepth Then
                    RetVal = True
                    Exit For
                End If
            End If
        Next
        Return RetVal
ErrorHandler:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function

    ''' <summary>
    ''' Compares the full bytes of both streams, including rewritten images. A length difference
    ''' returns False without scanning. Its parameter is MultiIcon, so this overloads Object.Equals
    ''' rather than overriding it.
    ''' </summary>
    Public Function Equals(ByVal objIcon As MultiIcon) As Boolean
        Dim b1() As Byte = GetBytes()
        Dim b2() As Byte = objIcon.GetBytes()
        Dim RetVal As Boolean = False
        If b1.Length = b2.Length Then
            RetVal = True
            For i As Integer = 0 To b1.Length - 1
                If b1(i) <> b2(i) Then
                    RetVal = False
                    Exit For
                End If
            Next
        End If
        Return RetVal
    End Function
#End Region

#Region "New"
    ''' <summary>
    ''' Reads the whole file and closes it before parsing, so the icon no longer depends on the
    ''' file.
    ''' </summary>
    Public Sub New(ByVal filename As String)
        'Load the Icon and Write it back to memory
        Dim fs As New FileStream(filename, FileMode.Open, FileAccess.Read)
        Dim buffer(fs.Length) As Byte
        fs.Read(buffer, 0, fs.Length)
        fs.Close()
        InitializeIcon(buffer)
    End Sub

    Public Sub New(ByVal buffer As Byte())
        InitializeIcon(buffer)
    End Sub

    ''' <summary>
    ''' Reading starts at the stream's current position, so a stream that has already been partly
    ''' read supplies fewer bytes.
    ''' </summary>
    Public Sub New(ByVal stream As System.IO.Stream)
        Dim buffer(stream.Length) As Byte
        stream.Read(buffer, 0, buffer.Length)
        InitializeIcon(buffer)
    End Sub
#End Region

#Region "Dispose"
    ''' <summary>
    ''' Set after the first Dispose, so later calls do nothing.
    ''' </summary>
    Private disposing As Boolean
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not disposing Then
            Try
                ' A failure to close is swallowed so that Dispose still completes.
                _Stream.Close()
            Catch
                'Not ready to close yet
            End Try

            GC.SuppressFinalize(Me)
            disposing = True
        End If
    End Sub
#End Region

#Region "Classes"
    ''' <summary>
    ''' The directory header: reserved, type and image count, each a little-endian 16-bit value read
    ''' from the stream's current position.
    ''' </summary>
    Private Class IconResourceHeader
        Public Reserved As Short
        Public Type As Short
        Public IconCount As Short
        Public Sub New(ByVal s As MemoryStream)
            Dim reader As New BinaryReader(s)

            Reserved = reader.ReadInt16()
            Type = reader.ReadInt16()
            IconCount = reader.ReadInt16()
        End Sub
    End Class

    ''' <summary>
    ''' One sixteen-byte directory entry. ImageOffset and BytesInRes locate this image's data within
    ''' _Stream.
    ''' </summary>
    Private Class IconResourceEntry
        Public Width As Byte
        Public Height As Byte
        Public ColorCount As Byte
        Public Reserved As Byte
        Public Planes As Short
        Public BitCount As Short
        Public BytesInRes As Integer
        Public ImageOffset As Integer

        Public Sub New(ByVal s As MemoryStream, ByVal Index As Integer)

            Dim reader As New BinaryReader(s)

            Width = reader.ReadByte()
            Height = reader.ReadByte()
            ColorCount = reader.ReadByte()
            Reserved = reader.ReadByte()
            Planes = reader.ReadInt16()
            BitCount = reader.ReadInt16()
            BytesInRes = reader.ReadInt32()
            ImageOffset = reader.ReadInt32()
        End Sub
    End Class
#End Region

#Region "Windows Bitmap Structures"
    ''' <summary>
    ''' The explicit offsets give the forty-byte bitmap info header that SetIcon writes at the start
    ''' of an image.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Explicit)> _
    Public Structure BITMAPINFOHEADER
        <FieldOffset(0)> Public biSize As Int32
        <FieldOffset(4)> Public biWidth As Int32
        <FieldOffset(8)> Public biHeight As Int32
        <FieldOffset(12)> Public biPlanes As Int16
        <FieldOffset(14)> Public biBitCount As Int16
        <FieldOffset(16)> Public biCompression As Int32
        <FieldOffset(20)> Public biSizeImage As Int32
        <FieldOffset(24)> Public biXPelsPerMeter As Int32
        <FieldOffset(28)> Public biYPelsPerMeter As Int32
        <FieldOffset(32)> Public biClrUsed As Int32
        <FieldOffset(36)> Public biClrImportant As Int32
    End Structure

    <StructLayoutAttribute(LayoutKind.Explicit)> _
    Public Structure RGBQUAD
        <FieldOffset(0)> Public rgbBlue As Byte
        <FieldOffset(1)> Public rgbGreen As Byte
        <FieldOffset(2)> Public rgbRed As Byte
        <FieldOffset(3)> Public rgbReserved As Byte
    End Structure
#End Region


    ''' <summary>
    ''' Values 0 to 6 are indexes into _StandardSizes. The later names are aliases that share those
    ''' values.
    ''' </summary>
    <ComVisible(False)> _
    Public Enum enumIconSizes As Integer
        _16x16 = 0
        _24x24 = 1
        _32x32 = 2
        _48x48 = 3
        _64x64 = 4
        _128x128 = 5
        _12x12 = 6
        Small = _16x16
        SmallIcon = _16x16
        Size16x16 = _16x16
        i32 = _32x32
        LargeIcon = _32x32
        Medium = _24x24
        Large = _32x32
        ExtraLarge = _48x48
    End Enum

End Class
End Namespace
