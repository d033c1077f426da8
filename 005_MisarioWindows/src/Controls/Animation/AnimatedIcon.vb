Imports System.ComponentModel
Imports Misario.Utility.Graphics

Namespace Controls.Animation

    ''' <summary>
    ''' The picture-box counterpart of AnimatedNotifyIcon: shows one icon (SetIcon), one image
    ''' (SetImage) or a timed loop of frames (SetAnimation), each frame with its own duration.
    ''' After the last frame of each loop AnimationLoopComplete is raised; a handler that sets
    ''' Cancel ends the loop on that frame. The frames handed in are owned and disposed here.
    ''' </summary>
    Public Class AnimatedIcon
        Inherits PictureBox

        Public Event AnimationLoopComplete(ByVal sender As Object, ByVal e As CancelEventArgs)

        Private WithEvents _AnimationTimer As New Timers.Timer
        Private _Frames As New List(Of AnimationFrameImage)
        Private _CurrentFrame As Integer = 0
        Private _IsRunning As Boolean = False
        Private _Still As Image = Nothing
        ''' <summary>
        ''' Counts SetImage/SetAnimation calls, so a loop-complete handler that sets a new image
        ''' or animation is seen.
        ''' </summary>
        Private _Generation As Integer = 0

        Public Sub New()
            MyBase.New()
            ' One frame per start, so each frame can have its own duration.
            _AnimationTimer.AutoReset = False
        End Sub

        ''' <summary>
        ''' True while a loop of frames is playing.
        ''' </summary>
        Public ReadOnly Property IsAnimating() As Boolean
            Get
                Return _IsRunning
            End Get
        End Property

        Public Sub SetIcon(ByVal ico As Icon)
            SetImage(IconFactory.IconToAlphaBitmap(ico))
        End Sub

        Public Sub SetImage(ByVal img As Image)
            _Generation += 1
            StopAnim()
            DisposeFrames()
            ShowStill(img)
        End Sub

        Public Sub SetAnimation(ByVal frames As List(Of AnimationFrameImage))
            _Generation += 1
            StopAnim()
            DisposeFrames()
            _Frames.AddRange(frames)
            If _Frames.Count = 0 Then Return
            ShowFrame(0)
            _IsRunning = True
            _AnimationTimer.Interval = Math.Max(1, _Frames(0).Milliseconds)
            _AnimationTimer.Start()
        End Sub

        Private Sub ShowStill(ByVal img As Image)
            Dim old As Image = _Still
            _Still = img
            Me.Image = img
            If old IsNot Nothing AndAlso old IsNot img Then old.Dispose()
        End Sub

        Private Sub ShowFrame(ByVal index As Integer)
            _CurrentFrame = index
            Me.Image = _Frames(index).Image
        End Sub

        Private Sub StopAnim()
            _IsRunning = False
            _AnimationTimer.Stop()
        End Sub

        Private Sub DisposeFrames()
            For Each frame As AnimationFrameImage In _Frames
                If Me.Image Is frame.Image Then Me.Image = Nothing
                frame.Dispose()
            Next
            _Frames.Clear()
        End Sub

        Private Sub _AnimationTimer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles _AnimationTimer.Elapsed
            ' The timer ticks on a pool thread; frames are changed on the control's own thread.
            If Me.IsDisposed OrElse Not _IsRunning Then Return
            If Me.InvokeRequired Then
                Try
                    Me.BeginInvoke(New MethodInvoker(AddressOf NextFrame))
                Catch ex As InvalidOperationException
                    ' The handle is gone: the control is closing.
                End Try
            Else
                NextFrame()
            End If
        End Sub

        ''' <summary>
        ''' Moves to the next frame. After the last frame the loop is complete: a handler of
        ''' AnimationLoopComplete may cancel it, which stops the animation on that frame;
        ''' otherwise it starts again at the first frame.
        ''' </summary>
        Friend Sub NextFrame()
            If Not _IsRunning OrElse _Frames.Count = 0 Then Return
            If _CurrentFrame >= _Frames.Count - 1 Then
                Dim e As New CancelEventArgs(False)
                Dim generation As Integer = _Generation
                RaiseEvent AnimationLoopComplete(Me, e)
                ' A handler may have set a new image or animation; that one stands.
                If generation <> _Generation Then Return
                If e.Cancel Then
                    StopAnim()
                    Return
                End If
                ShowFrame(0)
            Else
                ShowFrame(_CurrentFrame + 1)
            End If
            _AnimationTimer.Interval = Math.Max(1, _Frames(_CurrentFrame).Milliseconds)
            _AnimationTimer.Start()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                StopAnim()
                _AnimationTimer.Dispose()
                DisposeFrames()
                ShowStill(Nothing)
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class
End Namespace
