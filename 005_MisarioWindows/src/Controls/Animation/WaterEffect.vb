' Draws a water-ripple distortion over a picture box image. Two Int16 height grids alternate each
' frame, with one cell per 2^Scale pixels. ProcessWaves computes the next grid from the current
' and previous ones. OnRefresh then shifts each pixel of the original bitmap by the local height
' slope into the working bitmap and redraws. Mouse movement drops ripples through PutDrop, and a
' click stops the effect.
Imports System.Drawing.Imaging
Imports Misario.Windows.Forms
Imports Misario.Utility
Imports System.Drawing

Namespace Controls.Animation
Public Class WaterEffect
    Inherits PictureBoxEffect


    ''' <summary>
    ''' Indexed as (x, y, buffer). Buffers 0 and 1 hold two successive frames, and _ActiveBuffer
    ''' names the current one. Border cells are never written, so they stay zero.
    ''' </summary>
    Private _Waves(,,) As Int16
    Private _WaveWidth As Integer
    Private _WaveHeight As Integer
    Private _ActiveBuffer As Integer = 0
    Private _IsWaves As Boolean

    Private _Scale As Integer = 1
    ''' <summary>
    ''' Shift applied to pixel coordinates: 1 halves them, giving one wave cell per 2x2 pixels.
    ''' OnStart sizes the grid from it and OnRefresh reads it every frame, so the two agree only
    ''' while it is unchanged after start.
    ''' </summary>
    Public Property Scale() As Integer
        Get
            Return _Scale
        End Get
        Set(ByVal value As Integer)
            _Scale = value
        End Set
    End Property

    Protected Overrides Sub OnRefresh()
        Try

            If _FastBitmapWorking Is Nothing OrElse _
                _FastBitmapOriginal Is Nothing Then
                Me.Stop()
                Exit Sub
            End If

            ProcessWaves()

            Dim xOffset, yOffset As Integer
            For xx As Integer = 1 To _FastBitmapWorking.Width - 2
                For yy As Integer = 1 To _FastBitmapWorking.Height - 2

                    ' Maps the pixel to its wave cell, then clamps the cell to the interior so the
                    ' neighbour reads below stay in range.
                    Dim x As Integer = xx >> _Scale
                    Dim y As Integer = yy >> _Scale

                    If x <= 0 Then
                        x = 1
                    End If
                    If y <= 0 Then
                        y = 1
                    End If

                    If x >= _WaveWidth - 1 Then
                        x = _WaveWidth - 2
                    End If
                    If y >= _WaveHeight - 1 Then
                        y = _WaveHeight - 2
                    End If

                    ' The slope across the cell sets the refraction. Left 80 and right 16 give 64
                    ' >> 3 = 8, so this pixel takes the original pixel 8 columns to the right.
                    xOffset = (_Waves(x - 1, y, _ActiveBuffer) - _Waves(x + 1, y, _ActiveBuffer)) >> 3
                    yOffset = (_Waves(x, y - 1, _ActiveBuffer) - _Waves(x, y + 1, _ActiveBuffer)) >> 3

                    ' Pixels over flat water take the original pixel unshifted.
                    If xOffset <> 0 OrElse yOffset <> 0 Then

                        ' These clamps keep the source inside the bitmap: an offset that runs past
                        ' the edge is cut so that xx + xOffset lands on column Width - 1.
                        If xx + xOffset >= _FastBitmapWorking.Width - 1 Then
                            xOffset = _FastBitmapWorking.Width - xx - 1
                        End If

                        If yy + yOffset >= _FastBitmapWorking.Height - 1 Then
                            yOffset = _FastBitmapWorking.Height - yy - 1
                        End If

                        If xx + xOffset < 0 Then
                            xOffset = -xx
                        End If

                        If yy + yOffset < 0 Then
                            yOffset = -yy
                        End If

                        ' Indices are pixel positions times four. Both bitmaps are indexed with
                        ' the working bitmap's width, so they must share its size.
                        _FastBitmapWorking.PixelArgb(4 * (xx + yy * _FastBitmapWorking.Width)) = _
                        _FastBitmapOriginal.PixelArgb(4 * (xx + xOffset + (yy + yOffset) * _FastBitmapWorking.Width))

                    Else
                        _FastBitmapWorking.PixelArgb(4 * (xx + yy * _FastBitmapWorking.Width)) = _
                        _FastBitmapOriginal.PixelArgb(4 * (xx + yy * _FastBitmapWorking.Width))
                    End If

                Next
            Next

            If _PictureBox IsNot Nothing Then
                _FastBitmapWorking.Flush()
                _PictureBox.Refresh()
            End If

            _Timer.Start()


        Catch ex As Exception
            Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub ProcessWaves()
        Try

            ' ibtmp is the other buffer. It still holds the frame before the current one, and it
            ' is overwritten with the next.
            Dim ibtmp As Integer = CType(IIf(_ActiveBuffer = 0, 1, 0), Integer)

            Dim bIsWaves As Boolean = False
            For x As Integer = 1 To _WaveWidth - 2
                For y As Integer = 1 To _WaveHeight - 2

                    ' Get height based on surrounding points
                    Try
                        ' Takes a quarter of the eight neighbours' sum, minus this cell's height
                        ' two frames back: neighbours of 100 and an old 50 give 800 >> 2 - 50 =
                        ' 150. A conversion that throws leaves the older value in place.
                        _Waves(x, y, ibtmp) = CType(((_Waves(x - 1, y - 1, _ActiveBuffer) + _
                                                    _Waves(x, y - 1, _ActiveBuffer) + _
                                                    _Waves(x + 1, y - 1, _ActiveBuffer) + _
                                                    _Waves(x - 1, y, _ActiveBuffer) + _
                                                    _Waves(x + 1, y, _ActiveBuffer) + _
                                                    _Waves(x - 1, y + 1, _ActiveBuffer) + _
                                                    _Waves(x, y + 1, _ActiveBuffer) + _
                                                    _Waves(x + 1, y + 1, _ActiveBuffer)) >> 2) - _Waves(x, y, ibtmp), Int16)
                    Catch
                    End Try


                    ' Damping
                    If _Waves(x, y, ibtmp) <> 0 Then
                        Try
                            ' Damping removes a sixteenth each frame, turning 150 into 141, so
                            ' ripples die out. Any nonzero cell marks the water as still moving.
                            _Waves(x, y, ibtmp) -= CType(_Waves(x, y, ibtmp) >> 4, Int16)
                        Catch
                        End Try
                        bIsWaves = True
                    End If
                Next
            Next

            _IsWaves = bIsWaves
            _ActiveBuffer = ibtmp
        Catch ex As Exception

        End Try
    End Sub

    Public Sub PutDrop(ByVal x As Integer, ByVal y As Integer, ByVal height As Int16)
        Try
            ' Scales control coordinates to grid cells: x 100 in a 400-wide box with a 200-wide
            ' grid gives cell 50.
            x = CType((x / _PictureBox.ClientRectangle.Width) * _WaveWidth, Integer)
            y = CType((y / _PictureBox.ClientRectangle.Height) * _WaveHeight, Integer)


            _IsWaves = True
            Dim xx As Integer
            Dim yy As Integer
            Dim radius As Integer = 10
            Dim distance As Double

            For xx = -radius To radius
                For yy = -radius To radius
                    ' The border rows and columns are excluded.
                    If x + xx >= 1 AndAlso x + xx < _WaveWidth - 1 AndAlso y + yy >= 1 AndAlso y + yy < _WaveHeight - 1 Then
                        distance = System.Math.Sqrt(xx * xx + yy * yy)
                        If distance < radius Then
                            ' Overwrites cells within the radius with a cosine profile: full
                            ' height at the centre, 0 at distance 5 and close to -height at the
                            ' rim.
                            _Waves(x + xx, y + yy, _ActiveBuffer) = CType(System.Math.Cos(distance * System.Math.PI / radius) * height, Int16)
                        End If
                    End If
                Next
            Next

        Catch ex As Exception
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Protected Overrides Sub OnStart()

        Try

            ' The overlay is added hidden and filled with a snapshot of the client area. It is
            ' then docked and shown above the control's children.
            If _Control IsNot Nothing Then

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


            ' Grid size is the original bitmap's size shifted by Scale; ReDim's last bound of 1
            ' creates the two buffers.
            _WaveWidth = _FastBitmapOriginal.Width >> _Scale
            _WaveHeight = _FastBitmapOriginal.Height >> _Scale

            ReDim _Waves(_WaveWidth - 1, _WaveHeight - 1, 1)

        Catch ex As Exception
            Exceptions.ExceptionHandler.HandleException(ex)

        End Try

    End Sub

    Protected Overrides Sub OnStop()
        Try
            If _Control IsNot Nothing AndAlso _PictureBox IsNot Nothing Then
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
            Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub _PictureBox_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles _PictureBox.MouseDown
        Me.Stop()
    End Sub

    Private Sub _PictureBox_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles _PictureBox.MouseMove
        PutDrop(e.X, e.Y, 200)
    End Sub

    Private _Control As Control = Nothing

    Public Sub New(ctl As Control)
        _Control = ctl
    End Sub

    ''' <summary>
    ''' A picture box passed in directly is attached as it is. Because _Control stays Nothing,
    ''' OnStop leaves that box in place.
    ''' </summary>
    Public Sub New(pb As PictureBox)
        MyBase.New()
        AttachPictureBox(pb)
    End Sub


End Class
End Namespace
