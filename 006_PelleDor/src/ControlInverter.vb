' Shows a control's client area turned 180 degrees by putting a PictureBox over it and rebuilding
' that box's image from a stored original on each refresh. Built from a control, OnStart creates
' the box from a snapshot of the control and attaches it, and OnStop removes and disposes it.
' Built from a PictureBox, the box is attached at once. Clicking the attached box stops the
' effect.
Imports Misario.Utility.Exceptions
Imports Misario.Windows.Controls.Animation
Imports Misario.Windows.Forms

Public Class ControlInverter
    Inherits PictureBoxEffect

    Private _Control As Control = Nothing

    #Region "Public Properties"

        Private Sub _PictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _PictureBox.Click
            [Stop]()
        End Sub
    #End Region

    #Region "Overrides"

        Protected Overrides Sub OnRefresh()
            Try
                ' Without both the working and the original bitmap there is nothing to copy, so
                ' the effect stops itself instead of refreshing.
                If _FastBitmapWorking Is Nothing OrElse _FastBitmapOriginal Is Nothing Then
                    [Stop]()
                    Exit Sub
                End If

                ' Each pixel takes the original pixel diametrically opposite it, so in a 4x3
                ' bitmap (0,0) reads (3,2). The original is indexed by the working bitmap's size,
                ' so both bitmaps must have the same size.
                For x As Integer = 0 To _FastBitmapWorking.Width - 1
                    For y As Integer = 0 To _FastBitmapWorking.Height - 1
                        _FastBitmapWorking.PixelArgb(x, y) = _
                            _FastBitmapOriginal.PixelArgb(_FastBitmapWorking.Width - x - 1, _
                                                          _FastBitmapWorking.Height - y - 1)
                    Next
                Next

                If Not _PictureBox Is Nothing Then
                    ' Flush comes before Refresh so that the box repaints with the pixels just
                    ' written.
                    _FastBitmapWorking.Flush()
                    _PictureBox.Refresh()
                End If
            Catch ex As Exception
                ExceptionHandler.HandleException(ex)
            End Try
        End Sub

        Protected Overrides Sub OnStart()
            Try
                If Not _Control Is Nothing Then
                    ' The box stays hidden until it covers the client area and holds the snapshot,
                    ' and it is shown only after docking.
                    Dim pb As New PictureBox

                    pb.Size = _Control.ClientSize
                    pb.Location = New Point(0, 0)
                    pb.Visible = False
                    _Control.Controls.Add(pb)
                    pb.BringToFront()
                    pb.Image = FormsHelpers.ClientAreaToBitmap(_Control)
                    pb.SizeMode = PictureBoxSizeMode.StretchImage
                    pb.Dock = DockStyle.Fill
                    pb.Visible = True

                    AttachPictureBox(pb)
                End If
            Catch ex As Exception
                ExceptionHandler.HandleException(ex)
            End Try
        End Sub

        Protected Overrides Sub OnStop()
            Try
                ' Only the path built from a control has a box to remove. With the PictureBox
                ' constructor, _Control is Nothing and the box is left in place.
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

    #Region "Methods"

        Public Sub New(ByVal ctl As Control)
            _Control = ctl
        End Sub

        Public Sub New(ByVal pb As PictureBox)
            AttachPictureBox(pb)
        End Sub
    #End Region

End Class
