' Draws an animated fire over a picture. A grid of heat values is seeded with random hot runs
' along one row each frame, smoothed upward by averaging neighbours, and mapped through a black,
' red, yellow and white palette onto the working bitmap, mixed with the untouched copy. When built
' from a Control, OnStart overlays a new PictureBox holding a snapshot of that control's client
' area, and OnStop removes and disposes it; when built from a PictureBox, frames go straight into
' that box. OnStart must size the grid and build the palette before the first OnRefresh, which the
' base Start ensures by calling them in that order.
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Graphics

Namespace Controls.Animation
Public Class FireEffect
    Inherits PictureBoxEffect
#Region " Member Variables "
    Private _Control As Control
    Private _Width As Integer = 0
    Private _Height As Integer = 0
    ''' <summary>
    ''' Heat grid indexed (column, row). Rows grow upward in the picture: rows 0 to 2 lie below the
    ''' visible area, row 3 is drawn on the bottom pixel row and the last row on the top one.
    ''' </summary>
    Private _FireBits(,) As Byte
    ''' <summary>
    ''' Row that SetHotSpots seeds each frame; it is never drawn.
    ''' </summary>
    Private _FireSourceLine As Integer = 2
    ''' <summary>
    ''' Percent chance, at each column step, that a hot run begins.
    ''' </summary>
    Private _FireChance As Integer = 5
    Private _FlameHeight As Integer = 50
    ''' <summary>
    ''' Weight passed to BlendColors when mixing a flame colour with the original pixel.
    ''' </summary>
    Private _Alpha As Single = 0.75F
    ''' <summary>
    ''' Exclusive upper bound for a run length, so runs are 1 to 34 columns wide.
    ''' </summary>
    Private _AvgFlameWidth As Integer = 35
    ''' <summary>
    ''' 255 entries, indexes 0 to 254, filled by InitPalette and indexed by heat value.
    ''' </summary>
    Private _Palette(254) As Color
#End Region

#Region " Base Class Overrides "
    Protected Overrides Sub OnRefresh()
        Dim x As Integer = 0
        Dim y As Integer = 0
        Try
            'verify that working / original fastbitmaps are allocated
            If _FastBitmapWorking Is Nothing OrElse _FastBitmapOriginal Is Nothing Then
                ' No bitmap is attached, so the effect shuts itself down instead of drawing.
                [Stop]()
                Exit Sub
            End If
            'each loop through, drop 1 line of the fire
            SetHotSpots()
            MakeLines()

            ' y walks pixel rows from the bottom (_Height - 4, because _Height carries three extra
            ' rows) to the top. The grid row read is _Height - 1 - y, so the bottom pixel row
            ' reads grid row 3 and pixel row 0 reads the last grid row.
            For y = _Height - 4 To 0 Step -1
                For x = 0 To _Width - 1
                    Dim colour As Color = _Palette(_FireBits(x, _Height - 4 - y + 3))
                    ' make the flames slightly translucent
                    _FastBitmapWorking.PixelColor(x, y) = GraphicsHelpers.BlendColors(colour, _
                                                                        _FastBitmapOriginal.PixelColor(x, y), _
                                                                        _Alpha)
                Next x
            Next y
            If Not _PictureBox Is Nothing Then
                _FastBitmapWorking.Flush()
                _PictureBox.Refresh()
            End If
            ' The base timer has AutoReset off, so rearming it only after a finished frame keeps
            ' frames from overlapping. If an exception skips this line, no further frames are
            ' drawn.
            _Timer.Start()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    'Creates the palette from the base colours
    Private Sub InitPalette()
        '1. make a gradient between colours listed above
        '2. fill gap between top of this and FlameHeight % of the bitmap in Black
        Dim BaseColours() As Color = New Color() {Color.Black, Color.Red, Color.Yellow, Color.White}
        Dim startColour As Color
        Dim endColour As Color
        Dim rDiff As Integer
        Dim gDiff As Integer
        Dim bDiff As Integer
        Dim numDivisions As Integer
        Dim nextPos As Single
        Dim rStep As Single
        Dim gStep As Single
        Dim bStep As Single
        Try
            'First, create a gradient
            Dim sectionLength As Integer = _Palette.Length \ (BaseColours.Length - 1)
            For colourpos As Integer = 1 To BaseColours.Length - 1

                'all in this loop handles going from one basecolour to the 
                'next. It should end up with 2 colours per loop pass, 
                'adjcant colours have the same value at the end of one loop
                'and start of the next
                startColour = BaseColours(colourpos - 1)
                endColour = BaseColours(colourpos)
                rDiff = endColour.R - startColour.R
                gDiff = endColour.G - startColour.G
                bDiff = endColour.B - startColour.B
                numDivisions = Math.Max(Math.Abs(rDiff), _
                    Math.Max(Math.Abs(gDiff), Math.Abs(bDiff)))
                nextPos = sectionLength / CType(numDivisions, Single)

                rStep = CType(rDiff, Single) / CType(numDivisions, Single)
                gStep = CType(gDiff, Single) / CType(numDivisions, Single)
                bStep = CType(bDiff, Single) / CType(numDivisions, Single)

                'reinit before looping again
                rDiff = startColour.R
                gDiff = startColour.G
                bDiff = startColour.B
                'Within the loop, it sets both the position on the palette
                'to the new colour, and iterates along the arc
                For iColour As Integer = 0 To numDivisions - 1
                    ' The Single arguments are rounded to Integer. For example, step 100 of Red to
                    ' Yellow gives green 100 and lands at slot 85 + CInt(33.33) = 118.
                    Dim newColour As Color = Color.FromArgb(rDiff + rStep * iColour, _
                                                            gDiff + gStep * iColour, _
                                                            bDiff + bStep * iColour)
                    Dim newPosition As Integer = CType(iColour * nextPos, Integer) + (colourpos - 1) * sectionLength
                    If newPosition < _Palette.Length Then
                        _Palette(newPosition) = newColour
                    End If
                Next
            Next

            'Then, we fade the top of the flame from the top colour to black
            startColour = BaseColours(0)
            endColour = BaseColours(1)

          
            ' dropSize grows with the picture, up to one section. A 100-pixel picture gives
            ' _FlameHeight 34 and 68 black entries at the cold end of the palette.
            Dim dropSize As Integer = Math.Min(_FlameHeight * 2, sectionLength)
            ' This overwrites the cold end of the gradient just built.
            For i As Integer = 0 To dropSize - 1
                _Palette(i) = Color.Black
            Next

            rDiff = endColour.R - startColour.R
            gDiff = endColour.G - startColour.G
            bDiff = endColour.B - startColour.B
            numDivisions = Math.Max(Math.Abs(rDiff), _
                    Math.Max(Math.Abs(gDiff), Math.Abs(bDiff)))
            ' nextPos packs the 255 black-to-red steps into sectionLength - dropSize slots.
            nextPos = (sectionLength - dropSize) / CType(numDivisions, Single)

            rStep = CType(rDiff, Single) / CType(numDivisions, Single)
            gStep = CType(gDiff, Single) / CType(numDivisions, Single)
            bStep = CType(bDiff, Single) / CType(numDivisions, Single)

            'reinit before looping again
            rDiff = startColour.R
            gDiff = startColour.G
            bDiff = startColour.B
            'Within the loop, it sets both the position on the palette
            'to the new colour, and iterates along the arc
            For iColour As Integer = 0 To numDivisions - 1
                Dim newColour As Color = Color.FromArgb(rDiff + rStep * iColour, _
                                                        gDiff + gStep * iColour, _
                                                        bDiff + bStep * iColour)
                ' In the 100-pixel case nextPos is 17 / 255, so newPosition runs from 0 to 17 and
                ' the writes land on indexes 17 to 34.
                Dim newPosition As Integer = CType(iColour * nextPos, Integer)
                ' When dropSize equals sectionLength there are no slots, so every write is
                ' skipped.
                If dropSize < sectionLength Then
                    _Palette(newPosition + (sectionLength - dropSize)) = newColour
                End If
            Next
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Protected Overrides Sub OnStart()
        Try
            If Not _Control Is Nothing Then
                ' Overlay a picture box holding a snapshot of the control's client area, so the
                ' fire is drawn over what the control currently shows. AttachPictureBox then
                ' copies that snapshot into the working and original bitmaps.
                Dim pb As New PictureBox
                pb.Size = _Control.ClientSize
                pb.Location = New Point(0, 0)
                pb.Visible = False
                _Control.Controls.Add(pb)
                pb.BringToFront()
                pb.Image = Forms.FormsHelpers.ClientAreaToBitmap(_Control)
                pb.Dock = DockStyle.Fill
                pb.Visible = True
                AttachPictureBox(pb)
            End If
            ' The grid is sized from the attached bitmap, so with the Control constructor this
            ' must follow AttachPictureBox. The three extra rows hold the hidden seed rows.
            _Width = _FastBitmapWorking.Width
            _Height = _FastBitmapWorking.Height + 3
            ReDim _FireBits(_Width - 1, _Height - 1)
            ' InitPalette reads _FlameHeight, so it is set first.
            _FlameHeight = _Height \ 3
            InitPalette()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        Try
            ' Only a picture box created from a Control is removed; one passed to the PictureBox
            ' constructor stays. Clearing _PictureBox also makes the base Stop skip restoring
            ' _OriginalImage, which is disposed just below.
            If Not _Control Is Nothing AndAlso Not _PictureBox Is Nothing Then
                _Control.Controls.Remove(_PictureBox)
                _PictureBox.Dispose()
                _PictureBox = Nothing
                ' The snapshot taken in OnStart belongs to this effect alone.
                If _OriginalImage IsNot Nothing Then
                    _OriginalImage.Dispose()
                    _OriginalImage = Nothing
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
#End Region

#Region " Middle Layer "
    ''' <summary>
    ''' Rebuilds the seed row. Each visited column is cleared to 0, and at _FireChance percent odds
    ''' a run of 255-valued columns starts there, advancing w by its own length.
    ''' </summary>
    Private Sub SetHotSpots()
        Try
            Dim w As Integer = 0
            While w < _Width
                _FireBits(w, _FireSourceLine) = 0
                If _Rnd.Next(0, 100) < _FireChance Then
                    ' _Rnd.Next(1, 35) yields 1 to 34, and the inner guard cuts a run short at the
                    ' right edge.
                    For i As Integer = 0 To _Rnd.Next(1, _AvgFlameWidth) - 1
                        If w < _Width Then
                            _FireBits(w, _FireSourceLine) = 255
                            w += 1
                        End If
                    Next
                End If
                w += 1
            End While
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Heat moves up one row at a time: every cell above the seed row becomes the average around
    ''' the cell beneath it, so heat fades as it rises. Columns run left to right, so cells two
    ''' columns to the left already hold this frame's values when they are read.
    ''' </summary>
    Private Sub MakeLines()
        Try
            For x As Integer = 0 To _Width - 1
                ' y stops at _Height - 2 because the loop writes row y + 1.
                For y As Integer = _FireSourceLine To _Height - 2
                    _FireBits(x, y + 1) = Average(x, y)
                Next
            Next
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mean of seven samples around (x, y): rows y - 1 and y + 1 in the same column, the cell
    ''' itself, columns x - 2 and x + 2 on row y, and columns x - 1 and x + 1 on row y - 1. Near an
    ''' edge, a missing sample is replaced by the cell itself or by (x, y - 1).
    ''' </summary>
    Private Function Average(ByVal x As Integer, ByVal y As Integer) As Byte
        Try
            Dim below As Integer
            Dim above As Integer
            Dim current As Integer
            Dim left As Integer
            Dim right As Integer
            Dim upperLeft As Integer
            Dim upperRight As Integer
            If y = _Height Then
                below = _FireBits(x, y - 1)
            Else
                below = _FireBits(x, y + 1)
            End If
            above = _FireBits(x, y - 1)
            current = _FireBits(x, y)
            'get left and right
            If x > 1 Then
                left = _FireBits(x - 2, y)
            Else
                left = current
            End If
            If x > 0 Then
                upperLeft = _FireBits(x - 1, y - 1)
            Else
                upperLeft = above
            End If
            If x < _Width - 2 Then
                upperRight = _FireBits(x + 1, y - 1)
            Else
                upperRight = above
            End If
            If x < _Width - 3 Then
                right = _FireBits(x + 2, y)
            Else
                right = current
            End If
            ' The quotient is a Double that CType rounds to Byte; for example, a sum of 1000 gives
            ' 142.86, which is stored as 143.
            Return CType((below + above + current + left + right + _
                upperLeft + upperRight) / 7, Byte)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Any mouse press on the picture stops the effect, which with the Control constructor also
    ''' removes the overlay.
    ''' </summary>
    Private Sub _PictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _PictureBox.MouseDown
        [Stop]()
    End Sub
    ''' <summary>
    ''' The picture box is only created in OnStart, so nothing is drawn before Start.
    ''' </summary>
    Public Sub New(ByVal ctl As Control)
        _Control = ctl
    End Sub
    Public Sub New(ByVal pb As PictureBox)
        MyBase.New()
        AttachPictureBox(pb)
    End Sub
End Class
End Namespace
