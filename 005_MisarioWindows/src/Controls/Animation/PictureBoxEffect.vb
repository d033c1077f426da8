' Common driver for picture-box animations. It copies a picture box's image into a 32-bit working
' bitmap plus an untouched clone, and runs a one-shot timer whose Elapsed handler calls Refresh,
' which hands each frame to the subclass's OnRefresh on the picture box's thread. Start resets
' through Stop, raises the running flag, lets the subclass set up, draws one frame and then shows
' the working bitmap. Stop halts the timer, lets the subclass tear down and puts the original
' image back. Because AutoReset is off, subclasses rearm _Timer at the end of each frame.
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Graphics

Namespace Controls.Animation
Public MustInherit Class PictureBoxEffect
    Implements IDisposable
    Implements IControlAnimator

#Region " Base Class Abstract Members "
    Protected MustOverride Sub OnRefresh()
    Protected MustOverride Sub OnStart()
    Protected MustOverride Sub OnStop()
#End Region

#Region " Base Class Members "
    Protected WithEvents _PictureBox As PictureBox
    Protected _Bitmap As Bitmap
    Protected _FastBitmapWorking As FastBitmap
    Protected _FastBitmapOriginal As FastBitmap
    ''' <summary>
    ''' Created at 20 ms; AttachPictureBox changes it to 25 ms through FramesPerSecond.
    ''' </summary>
    Protected WithEvents _Timer As New System.Timers.Timer(20)
    Protected _OriginalImage As Image
    ''' <summary>
    ''' Seeded from the first four bytes of a new Guid, so effects created within the same clock
    ''' tick do not share a random sequence.
    ''' </summary>
    Protected _Rnd As New Random(BitConverter.ToInt32(Guid.NewGuid.ToByteArray, 0))
    Protected _IsRunning As Boolean = False
#End Region

#Region " Base Class Properties "
    Public Property FramesPerSecond() As Integer Implements IControlAnimator.FramesPerSecond
        Get
            ' Reading back divides and rounds, so an interval of 30 ms reads as 33.
            Return CType(1000 / _Timer.Interval, Integer)
        End Get
        Set(ByVal value As Integer)
            ' For example, 40 frames per second gives 1000 / 40 = 25 ms.
            _Timer.Interval = 1000 / value
        End Set
    End Property

    Public ReadOnly Property Control() As Control Implements IControlAnimator.Control
        Get
            Return _PictureBox
        End Get
    End Property

    Public ReadOnly Property Bitmap() As Bitmap
        Get
            Return _Bitmap
        End Get
    End Property
#End Region

#Region " Base Class Methods "
    Protected Sub AttachPictureBox(ByVal pb As PictureBox)
        Try
            _PictureBox = pb
            _OriginalImage = pb.Image
            ' pb.Image must already be set. It is drawn unscaled into a 32bpp ARGB bitmap,
            ' whatever format the source had.
            _Bitmap = New Bitmap(pb.Image.Width, pb.Image.Height, Imaging.PixelFormat.Format32bppArgb)

            Dim g As Graphics = Graphics.FromImage(_Bitmap)
            g.DrawImageUnscaled(_OriginalImage, Point.Empty)
            g.Dispose()

            _FastBitmapWorking = New FastBitmap(_Bitmap)
            ' The working FastBitmap wraps _Bitmap, which Start puts on screen. The original wraps
            ' a separate clone, so pixels read for blending never contain earlier frames.
            _FastBitmapOriginal = New FastBitmap(CType(_Bitmap.Clone, Bitmap))
            FramesPerSecond = 40
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Delegate Sub RefreshDelegate()
    Public Sub Refresh()
        Try
            If _IsRunning Then
                ' System.Timers.Timer raises Elapsed on a pool thread, so the call re-enters
                ' itself on the picture box's thread before any drawing.
                If _PictureBox.InvokeRequired AndAlso Not _PictureBox.IsDisposed Then
                    Dim d As New RefreshDelegate(AddressOf Refresh)
                    _PictureBox.Invoke(d)
                Else
                    OnRefresh()
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Public Sub Start() Implements IControlAnimator.Start
        Try
            ' Stopping first lets Start be called again while running. _IsRunning must be true
            ' before Refresh, or Refresh does nothing.
            [Stop]()
            _IsRunning = True
            OnStart()
            ' The timer fires once per start and OnRefresh restarts it, so a slow frame delays the
            ' next one instead of overlapping it.
            _Timer.AutoReset = False
            Refresh()
            ' Set after OnStart, which may attach the picture box, and after the first frame is
            ' drawn.
            _PictureBox.Image = _Bitmap
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Delegate Sub StopDelegate()
    Public Sub [Stop]() Implements IControlAnimator.Stop
        Try
            If _IsRunning Then
                _Timer.Stop()
                If Not _PictureBox Is Nothing AndAlso _
                   Not _PictureBox.IsDisposed AndAlso _
                       _PictureBox.InvokeRequired Then
                    Dim d As New StopDelegate(AddressOf [Stop])
                    _PictureBox.Invoke(d)
                Else
                    ' OnStop may clear _PictureBox, in which case the image restore is skipped.
                    OnStop()
                    If Not _PictureBox Is Nothing Then
                        _PictureBox.Image = _OriginalImage
                    End If
                    _IsRunning = False
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub _Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _Timer.Elapsed
        Refresh()
    End Sub
#End Region

#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal pb As PictureBox)
        MyBase.New()
        AttachPictureBox(pb)
    End Sub
#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' Stop runs first, so the timer and the subclass teardown are finished before the
            ' bitmaps they draw into are released.
            [Stop]()
            _Timer.Dispose()

            If Not _FastBitmapWorking Is Nothing Then
                _FastBitmapWorking.Dispose()
                _FastBitmapWorking = Nothing
            End If

            If Not _FastBitmapOriginal Is Nothing Then
                _FastBitmapOriginal.Dispose()
                _FastBitmapOriginal = Nothing
            End If

            If Not _Bitmap Is Nothing Then
                _Bitmap.Dispose()
                _Bitmap = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region
End Class
End Namespace
