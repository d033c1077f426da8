Imports System.Runtime.InteropServices
Imports Misario.Utility.Win32
Imports Misario.Utility.IO
Imports Misario.Utility.Exceptions

Namespace Graphics

''' <summary>
''' Used to import icons from resources and other locations
''' </summary>
''' <remarks></remarks>
Public Class IconFactory


#Region " Public Shared Methods "

    ''' <summary>
    ''' Returns an instance of the icon with the specified size from resources
    ''' </summary>
    ''' <param name="IconName">Name of the icon to retrieve. Do not include the .ico extension</param>
    ''' <param name="size">Size of the icon instance to return</param>
    ''' <param name="type">An instance of a type in the calling assembly to act as an assembly reference.
    ''' If no type instance is passed the assembly that contains the IconFactory class will be used</param>
    ''' <returns>Returns an instance of System.Drawing.Icon</returns>
    ''' <remarks></remarks>
    Public Shared Function GetIconFromResource(ByVal IconName As String, ByVal size As MultiIcon.enumIconSizes, Optional ByVal type As Type = Nothing) As Icon
        On Error GoTo ErrorHandler
        ' Static, so the display depth is queried only on the first call in the process.
        Static IconColorDepth As ColorDepth = GetOptimumIconColorDepth()
        Dim mi As MultiIcon
        mi = GetMultiIconFromResource(IconName, type)
        ' Only a 32-bit instance of the requested size is returned. Any other case returns
        ' Nothing.
        If mi.SizeExists(size, ColorDepth.Depth32Bit) Then Return mi.GetIconBySize(size, ColorDepth.Depth32Bit)
        Return Nothing
' The handler is empty, so any error ends the function returning Nothing.
ErrorHandler:

    End Function

    ''' <summary>
    ''' Returns an instance of the icon with the specified name from resources
    ''' </summary>
    ''' <param name="IconName">Name of the icon to retrieve. Do not include the .ico extension</param>
    ''' <param name="type">An instance of a type in the calling assembly to act as an assembly reference.
    ''' If no type instance is passed the assembly that contains the IconFactory class will be used</param>
    ''' <returns>Returns an instance of System.Drawing.Icon</returns>
    ''' <remarks></remarks>
    Public Shared Function GetIconFromResource(ByVal IconName As String, Optional ByVal type As Type = Nothing) As Icon
        On Error GoTo ErrorHandler

        Dim stream As System.IO.Stream = GetIconStream(IconName, type)
        ' Any error, including a missing resource, is turned into a Nothing result instead of
        ' being raised.
        Return New Icon(stream)
ErrorHandler:
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns a stream object initialized to the manifest resource whose name matches the IconName parameter
    ''' </summary>
    ''' <param name="IconName">Name of the resource. Do not include the .ico extension</param>
    ''' <param name="type">An instance of a type in the calling assembly to act as an assembly reference.
    ''' If no type instance is passed the assembly that contains the IconFactory class will be used</param>
    ''' <returns>Returns an instance of System.IO.Stream</returns>
    ''' <remarks></remarks>
    Public Shared Function GetIconStream(ByVal IconName As String, Optional ByVal type As Type = Nothing) As System.IO.Stream
        On Error GoTo ErrorHandler
        ' A name that already ends in .ico, in any letter case, is left unchanged. Otherwise .ico
        ' is appended, so "open" becomes "open.ico".
        If Not IconName.ToUpper.EndsWith(".ICO") Then IconName += ".ico"
        Return IOHelpers.GetResourceStream(IconName, type)
ErrorHandler:
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an icon object from a stream object
    ''' </summary>
    ''' <param name="IconName">Name of the resource. Do not include the .ico extension</param>
    ''' <param name="type">An instance of a type in the calling assembly to act as an assembly reference.
    ''' If no type instance is passed, the assembly that contains the IconFactory class will be used</param>
    ''' <returns>Returns an instance of <seealso cref="MultiIcon"/></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMultiIconFromResource(ByVal IconName As String, Optional ByVal type As Type = Nothing) As MultiIcon
        On Error GoTo ErrorHandler
        Dim stream As System.IO.Stream = GetIconStream(IconName, type)
        Dim mi As New MultiIcon(stream)
        Return mi
ErrorHandler:
        ' Abort falls through and returns Nothing. Retry re-runs the failing line. Ignore resumes
        ' at the next line.
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Abort
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select

    End Function


    ''' <summary>
    ''' Returns the color depth with the highest color depth possible for icons
    ''' </summary>
    ''' <returns>An instance of System.Windows.Forms.ColorDepth</returns>
    ''' <remarks></remarks>
    Public Shared Function GetOptimumIconColorDepth() As ColorDepth
        Dim displaysupport As ColorDepth = GetDisplayColorDepth()
        Select Case displaysupport
            ' 4- and 8-bit displays map to 8-bit icons, and 16- to 32-bit displays map to 32-bit
            ' icons. Any other value is returned unchanged.
            Case ColorDepth.Depth4Bit, ColorDepth.Depth8Bit
                displaysupport = ColorDepth.Depth8Bit
            Case ColorDepth.Depth16Bit, ColorDepth.Depth24Bit, ColorDepth.Depth32Bit
                displaysupport = ColorDepth.Depth32Bit
        End Select
        Return displaysupport
    End Function

    ''' <summary>
    ''' Returns the color depth of the screen. Any color depth in excess
    ''' of 32 bits is set to 32 bits.
    ''' </summary>
    ''' <returns>An instance of System.Windows.Forms.ColorDepth</returns>
    ''' <remarks></remarks>
    Public Shared Function GetDisplayColorDepth() As ColorDepth
        Try
            ' A temporary control supplies a Graphics object and device context for the screen.
            ' The context is released before the Graphics object is disposed, as GetHdc requires.
            Dim ctl As New Control
            Dim g As System.Drawing.Graphics = ctl.CreateGraphics
            Dim dc As IntPtr = g.GetHdc()
            Try
                Return CType(Unmanaged.GetDeviceCaps(dc, Unmanaged.BITSPIXEL), ColorDepth)
            Finally
                ' Released also when GetDeviceCaps fails: a Graphics still holding its context
                ' cannot be finalized.
                g.ReleaseHdc(dc)
                g.Dispose()
                ctl.Dispose()
            End Try
        Catch
            ' Any failure here falls back to 32-bit.
            Return ColorDepth.Depth32Bit
        End Try
    End Function

    ''' <summary>
    ''' Converts an icon to a bitmap with an alpha channel
    ''' </summary>
    ''' <param name="ico">The instance of System.Drawing.Icon to be converted</param>
    ''' <returns>An in instance of <see>System.Drawing.Bitmap</see></returns>
    ''' <remarks></remarks>
    Public Shared Function IconToAlphaBitmap(ByVal ico As Icon) As Bitmap
        On Error GoTo ErrorHandler
        ' A Nothing icon gives a Nothing bitmap.
        If IsNothing(ico) Then Return Nothing

        Dim bmp As Bitmap
        Dim bData As System.Drawing.Imaging.BitmapData
        Dim newBmp As Bitmap
        Dim x As Integer, y As Integer
        Dim isAlpha As Boolean
        Dim ii As New ICONINFO

        'Get icon info
        If Unmanaged.GetIconInfo(ico.Handle, ii) Then
            'Convert HBitmap to Bitmap
            bmp = Bitmap.FromHbitmap(ii.hbmColor)

            'Free memory
            Unmanaged.DeleteObject(ii.hbmColor)
            ' The caller owns the color and mask bitmaps returned by GetIconInfo, so both are
            ' deleted once the color bitmap has been read.
            Unmanaged.DeleteObject(ii.hbmMask)

            'Make sure this is a 32ppp icon
            If Bitmap.GetPixelFormatSize(bmp.PixelFormat) < 32 Then
                ' Below 32 bits per pixel there is no alpha byte to keep, so the standard
                ' conversion is used instead.
                Return ico.ToBitmap
            End If

            'Lock bitmap bits and copy it to new 32bpp bitmap
            bData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), System.Drawing.Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat)
            ' newBmp is built over bmp's locked pixel memory and reads the same bytes as ARGB, so
            ' each pixel's fourth byte is taken as alpha.
            newBmp = New Bitmap(bData.Width, bData.Height, bData.Stride, System.Drawing.Imaging.PixelFormat.Format32bppArgb, bData.Scan0)
            If newBmp IsNot Nothing Then
                'Bitmap was successfully copied
                'Check for alpha channel
                isAlpha = False
                For y = 0 To bData.Height - 1
                    For x = 0 To bData.Width - 1
                        ' Pixels are 4 bytes wide and rows are Stride bytes apart. With stride 64,
                        ' pixel (3,2) starts at byte 64*2 + 4*3 = 140.
                        Dim pc As Color = Color.FromArgb(Marshal.ReadInt32(bData.Scan0, (bData.Stride * y) + (4 * x)))
                        ' Only partial alpha (1 to 254) counts. A bitmap whose pixels are all 0 or
                        ' 255 is handled as having no alpha channel.
                        If (pc.A > 0 And pc.A < 255) Then
                            isAlpha = True
                            Exit For
                        End If
                    Next x
                    ' The Exit For above leaves only the x loop, so this leaves the y loop.
                    If isAlpha Then Exit For
                Next y
                bmp.UnlockBits(bData)
                ii = Nothing

                'No alpha channel - Add it
                If Not isAlpha Then
                    'Add alpha layer (Fully visible)
                    Return New Bitmap(ico.ToBitmap)
                Else
                    ' The returned bitmap is a new Bitmap made from newBmp, which was built over
                    ' bmp's pixel memory.
                    Return New Bitmap(newBmp)
                End If
            Else
                'Bitmap copy failed: Icon most likely hasn't got an alpha layer
                Return New Bitmap(ico.ToBitmap)
            End If
        Else
            'Failed to get icon information
            ii = Nothing
        End If
        Return Nothing
ErrorHandler:
        ' Every error resumes at the next line, so later steps run with whatever state the failed
        ' step left.
        Resume Next
    End Function


    ''' <summary>
    ''' Loads icons from resources into an ImageList
    ''' </summary>
    ''' <param name="objImageList">Instance of System.Windows.Forms.ImageList to receive the icons</param>
    ''' <param name="IconNames">Array of strings containing the names of the icons to load</param>
    ''' <param name="LoadByIndex">If True, icons will be loaded by index on the image list. If the index at
    ''' a specific point contains an icon it will be replace by the importing icon. This is useful for controls 
    ''' which retrieve images for different states from the Imagelist. If False, icons will be loaded appended to 
    ''' the image list. </param>
    ''' <param name="type">An instance of a type in the calling assembly to act as an assembly reference.
    ''' If no type instance is passed the assembly that contains the IconFactory class will be used</param>
    ''' <remarks></remarks>
    Public Shared Sub LoadImageList(ByVal objImageList As ImageList, ByVal IconNames As String(), Optional ByVal LoadByIndex As Boolean = True, Optional ByVal type As Type = Nothing)
        On Error GoTo ErrorHandler
        ' The depth is set first because every lookup below asks for an icon instance at the
        ' list's ColorDepth.
        objImageList.ColorDepth = GetOptimumIconColorDepth()
        Dim strIcon As String
        Dim ico As Icon
        Dim mi As MultiIcon
        Dim intIndex As Integer

        If LoadByIndex Then
            'Load icons at index based position 
            For intIndex = 0 To IconNames.Length - 1
                strIcon = IconNames(intIndex)
                ' An empty name adds nothing for its slot. If the list is shorter than this index,
                ' later icons therefore land at lower indexes.
                If Len(strIcon) > 0 Then
                    mi = GetMultiIconFromResource(strIcon, type)
                    ico = mi.GetIconBySize(objImageList.ImageSize, objImageList.ColorDepth)
                    ' Existing slots are replaced with an alpha bitmap. Past the end the icon is
                    ' appended, so it lands at intIndex only when the list holds exactly intIndex
                    ' images.
                    If objImageList.Images.Count > intIndex AndAlso Not ico Is Nothing Then
                        objImageList.Images.Item(intIndex) = IconToAlphaBitmap(ico)
                    ElseIf Not ico Is Nothing Then
                        objImageList.Images.Add(ico)
                    Else
                        ' When the named icon has no instance of this size and depth, the "blank"
                        ' resource fills its slot instead.
                        strIcon = "blank"
                        mi = GetMultiIconFromResource(strIcon, type)
                        ico = mi.GetIconBySize(objImageList.ImageSize, objImageList.ColorDepth)
                        If objImageList.Images.Count > intIndex Then
                            objImageList.Images.Item(intIndex) = IconToAlphaBitmap(ico)
                        ElseIf Not ico Is Nothing Then
                            objImageList.Images.Add(ico)
                        End If
                    End If
                End If
            Next
        Else
            'Load icons at the end of the imagelist
            For Each strIcon In IconNames
                mi = GetMultiIconFromResource(strIcon, type)
                ico = mi.GetIconBySize(objImageList.ImageSize, objImageList.ColorDepth)
                ' Unlike index mode, this path has no check for empty names or missing icons.
                objImageList.Images.Add(ico)
            Next
        End If
        Exit Sub
ErrorHandler:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Abort
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

#End Region

End Class
End Namespace
