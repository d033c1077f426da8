' Shows a tray icon through a wrapped WinForms NotifyIcon, either as one fixed icon or as a
' looping sequence of frames, each held for its own number of milliseconds. The frames live in one
' list that SetIcon and SetAnimation empty and refill after stopping the timer. StartAnim then
' arms a one-shot System.Timers.Timer, and the Elapsed handler moves to the next frame and re-arms
' it. Elapsed runs on a thread-pool thread, so SetAnimation, Elapsed and Dispose all lock on the
' frame list. Balloon tips can carry a context object that comes back in the shown, closed and
' clicked events, and click and mouse events are passed on with this wrapper as sender.
Imports System.Timers
Imports Misario.Utility.Graphics

Namespace Controls.Animation

    Public Class AnimatedNotifyIcon

        Implements IDisposable

#Region " Fields and properties "

        ''' <summary>
        ''' Icon that is animated
        ''' </summary>
        Private WithEvents _NotifyIcon As New NotifyIcon

        ''' <summary>
        ''' Timer of the animation
        ''' </summary>
        Private WithEvents _AnimationTimer As New Timers.Timer

        ''' <summary>
        ''' Frames of the animated icon
        ''' </summary>
        Private _Frames As New List(Of AnimationFrameIcon)

        ''' <summary>
        ''' Index of the current frame
        ''' </summary>
        Private _CurrentIcon As Integer = 0

        ''' <summary>
        ''' Balloon tip Context
        ''' </summary>
        Private _BalloonTipContext As Object = Nothing

        ''' <summary>
        ''' Animation is running
        ''' </summary>
        Private _IsRunning As Boolean = False

#End Region

#Region "Events"

        Public Event Click As EventHandler
        Public Event DoubleClick As EventHandler
        Public Event MouseClick As System.Windows.Forms.MouseEventHandler
        Public Event MouseDoubleClick As System.Windows.Forms.MouseEventHandler

        Public Event BalloonTipShown As BalloonTipEventHandler
        Public Event BalloonTipClosed As BalloonTipEventHandler
        Public Event BalloonTipClicked As BalloonTipEventHandler

        Protected Overridable Overloads Sub OnBalloonTipShown(ByVal e As BalloonTipEventArgs)
            ' BalloonTipShownEvent is the delegate field VB declares implicitly for the event; it
            ' is Nothing while no handler is attached.
            If Not BalloonTipShownEvent Is Nothing Then
                RaiseEvent BalloonTipShown(Me, e)
            End If
        End Sub
        Protected Overridable Overloads Sub OnBalloonTipClosed(ByVal e As BalloonTipEventArgs)
            If Not BalloonTipClosedEvent Is Nothing Then
                RaiseEvent BalloonTipClosed(Me, e)
            End If
        End Sub
        Protected Overridable Overloads Sub OnBalloonTipClicked(ByVal e As BalloonTipEventArgs)
            If Not BalloonTipClickedEvent Is Nothing Then
                RaiseEvent BalloonTipClicked(Me, e)
            End If
        End Sub

        Protected Overridable Overloads Sub OnClick(ByVal e As System.EventArgs)
            ' Being Protected Overridable, these On methods let a subclass act on a passed-on
            ' event before or instead of the subscribers.
            If Not IsNothing(ClickEvent) Then RaiseEvent Click(Me, e)
        End Sub
        Protected Overridable Overloads Sub OnDoubleClick(ByVal e As System.EventArgs)
            If Not IsNothing(DoubleClickEvent) Then RaiseEvent DoubleClick(Me, e)
        End Sub
        Protected Overridable Overloads Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)
            If Not IsNothing(MouseClickEvent) Then RaiseEvent MouseClick(Me, e)
        End Sub
        Protected Overridable Overloads Sub OnMouseDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs)
            If Not IsNothing(MouseDoubleClickEvent) Then RaiseEvent MouseDoubleClick(Me, e)
        End Sub

#End Region

#Region "Balloon"

        ''' <summary>
        ''' Event data for the balloon events; Context is the object given to the five-argument
        ''' ShowBalloonTip, or Nothing after the other overloads.
        ''' </summary>
        Public Class BalloonTipEventArgs

            Inherits EventArgs

            Private _Context As Object = Nothing

            Public ReadOnly Property Context() As Object
                Get
                    Return _Context
                End Get
            End Property

            Public Sub New()
                MyBase.New()
            End Sub

            Public Sub New(ByVal oContext As Object)
                MyBase.New()
                _Context = oContext
            End Sub

        End Class

        Public Delegate Sub BalloonTipEventHandler(ByVal sender As Object, ByVal e As BalloonTipEventArgs)

        Public ReadOnly Property BalloonTipContext() As Object
            Get
                Return _BalloonTipContext
            End Get
        End Property

        Public Property Visible() As Boolean
            Get
                Return _NotifyIcon.Visible
            End Get
            Set(ByVal value As Boolean)
                _NotifyIcon.Visible = value
            End Set
        End Property

        Public Property ContextMenuStrip() As ContextMenuStrip
            Get
                Return _NotifyIcon.ContextMenuStrip
            End Get
            Set(ByVal value As ContextMenuStrip)
                _NotifyIcon.ContextMenuStrip = value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return _NotifyIcon.Text
            End Get
            Set(ByVal value As String)
                ' Left keeps at most 63 characters, so a 70-character value is cut to its first 63
                ' before it reaches the NotifyIcon.
                _NotifyIcon.Text = Left(value, 63)
            End Set
        End Property

        Public Property Tag() As Object
            Get
                Return _NotifyIcon.Tag
            End Get
            Set(ByVal value As Object)
                _NotifyIcon.Tag = value
            End Set
        End Property

        Public Property BalloonTipIcon() As ToolTipIcon
            Get
                Return _NotifyIcon.BalloonTipIcon
            End Get
            Set(ByVal value As ToolTipIcon)
                _NotifyIcon.BalloonTipIcon = value
            End Set
        End Property
        Public Property BalloonTipText() As String
            Get
                Return _NotifyIcon.BalloonTipText
            End Get
            Set(ByVal value As String)
                _NotifyIcon.BalloonTipText = value
            End Set
        End Property
        Public Property BalloonTipTitle() As String
            Get
                Return _NotifyIcon.BalloonTipTitle
            End Get
            Set(ByVal value As String)
                _NotifyIcon.BalloonTipTitle = value
            End Set
        End Property

        Public Overloads Sub ShowBalloonTip(ByVal timeout As Integer)
            ' Clearing the context here stops a later balloon event from reporting the context of
            ' an earlier, unrelated show.
            _BalloonTipContext = Nothing
            _NotifyIcon.ShowBalloonTip(timeout)
        End Sub
        Public Overloads Sub ShowBalloonTip(ByVal timeout As Integer, ByVal tipTitle As String, ByVal tipText As String, ByVal tipIcon As System.Windows.Forms.ToolTipIcon)
            _BalloonTipContext = Nothing
            _NotifyIcon.ShowBalloonTip(timeout, tipTitle, tipText, tipIcon)
        End Sub
        Public Overloads Sub ShowBalloonTip(ByVal timeout As Integer, ByVal tipTitle As String, ByVal tipText As String, ByVal tipIcon As System.Windows.Forms.ToolTipIcon, ByVal Context As Object)
            ' The context is stored before the tip is shown, because the shown, closed and clicked
            ' handlers read it when the NotifyIcon raises them.
            _BalloonTipContext = Context
            _NotifyIcon.ShowBalloonTip(timeout, tipTitle, tipText, tipIcon)
        End Sub

#End Region

#Region " Functions "

        ''' <summary>
        ''' Set the icon
        ''' </summary>
        ''' <param name="ico">Icon</param>
        Public Sub SetIcon(ByVal ico As Drawing.Icon)

            ' Stops any running animation and empties the list, then stores the icon as one 0 ms
            ' frame and shows it; the timer is not restarted, so the icon stays still.
            StopAnim()
            DisposeIcons()
            _Frames.Add(New AnimationFrameIcon(ico, 0))
            SetIcon(0)

        End Sub
        Private Sub SetIcon(ByVal index As Integer)
            ' Bounds check: with 3 frames an index of 3 fails (3 >= 4 is False), so the displayed
            ' icon and _CurrentIcon stay as they were.
            If _Frames.Count >= index + 1 Then
                _NotifyIcon.Icon = _Frames.Item(index).Icon
                _CurrentIcon = index
            End If
        End Sub

        ''' <summary>
        ''' Set the animation
        ''' </summary>
        ''' <param name="frames">List of icons</param>
        Public Sub SetAnimation(ByVal frames As List(Of AnimationFrameIcon))

            ' Locked so a tick on the timer thread cannot read the list while it is being cleared
            ' and refilled.
            SyncLock _Frames
                StopAnim()
                DisposeIcons()
                ' ToArray copies the list of references, so later changes to the caller's list do
                ' not change the animation, but the frame objects themselves are shared.
                _Frames.AddRange(frames.ToArray)
                StartAnim()
            End SyncLock

        End Sub

        ''' <summary>
        ''' Release the icons
        ''' </summary>
        Private Sub DisposeIcons()
            ' Frames are cleared of their Icon rather than disposed; because SetAnimation adds the
            ' caller's own frame objects, this also clears Icon on frames the caller still holds.
            For Each frame In _Frames
                frame.Icon = Nothing
            Next
            _Frames.Clear()
        End Sub

        ''' <summary>
        ''' Start Animation
        ''' </summary>
        Private Sub StartAnim()

            ' Cancels a pending tick before the interval and the first frame are set again.
            StopAnim()
            If _Frames.Count >= 1 Then SetIcon(0)
            ' Set even when the list is empty, but then no timer is started, so nothing changes on
            ' screen.
            _IsRunning = True
            If _Frames.Count >= 1 Then
                ' Each frame in an animation needs Milliseconds above zero, because Timer.Interval
                ' throws ArgumentException for zero or less.
                _AnimationTimer.Interval = _Frames(0).Milliseconds
                _AnimationTimer.AutoReset = False
                _AnimationTimer.Start()
            End If

        End Sub

        ''' <summary>
        ''' Stop Animation
        ''' </summary>
        Private Sub StopAnim()

            ' The flag is cleared before the timer stops, so a tick already running on the timer
            ' thread sees it and does not restart the timer.
            _IsRunning = False
            _AnimationTimer.Stop()

        End Sub

#End Region

#Region " Events handling "

        ''' <summary>
        ''' Show next animation icon
        ''' </summary>
        Private Sub _AnimationTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _AnimationTimer.Elapsed
            ' Holds the same lock as SetAnimation and Dispose, so the list and the NotifyIcon
            ' cannot change during a step.
            SyncLock _Frames
                ' A tick that was already queued when Dispose ran finds the NotifyIcon gone and
                ' leaves without touching it.
                If _NotifyIcon Is Nothing Then Exit Sub
                ' Wraps after the last frame: with frames of 100, 200 and 300 ms, frame 0 shows
                ' for 100 ms, the tick shows frame 1 and sets 200 ms, then frame 2 for 300 ms,
                ' then back to frame 0.
                If _CurrentIcon = _Frames.Count - 1 Then
                    SetIcon(0)
                Else
                    SetIcon(_CurrentIcon + 1)
                End If
                If _IsRunning Then
                    ' The interval taken is that of the frame just shown, so each frame stays up
                    ' for its own duration.
                    _AnimationTimer.Interval = _Frames(_CurrentIcon).Milliseconds
                    _AnimationTimer.Start()
                End If
            End SyncLock
        End Sub

        Private Sub _NotifyIcon_BalloonTipClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles _NotifyIcon.BalloonTipClicked
            ' The three balloon handlers wrap the plain EventArgs into BalloonTipEventArgs
            ' carrying the context stored when the tip was shown.
            OnBalloonTipClicked(New BalloonTipEventArgs(_BalloonTipContext))
        End Sub
        Private Sub _NotifyIcon_BalloonTipClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _NotifyIcon.BalloonTipClosed
            OnBalloonTipClosed(New BalloonTipEventArgs(_BalloonTipContext))
        End Sub
        Private Sub _NotifyIcon_BalloonTipShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles _NotifyIcon.BalloonTipShown
            OnBalloonTipShown(New BalloonTipEventArgs(_BalloonTipContext))
        End Sub

        Private Sub _NotifyIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _NotifyIcon.Click
            ' The NotifyIcon's own event args are passed on unchanged, but the sender becomes this
            ' wrapper.
            OnClick(e)
        End Sub
        Private Sub _NotifyIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _NotifyIcon.DoubleClick
            OnDoubleClick(e)
        End Sub
        Private Sub _NotifyIcon_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _NotifyIcon.MouseClick
            OnMouseClick(e)
        End Sub
        Private Sub _NotifyIcon_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _NotifyIcon.MouseDoubleClick
            OnMouseDoubleClick(e)
        End Sub

#End Region

#Region "New/Dispose"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="text">Text for the Notifications</param>
        Public Sub New(ByVal text As String)

            ' Truncated the same way as the Text property, and made visible at once, before any
            ' icon has been set.
            _NotifyIcon.Text = Left(text, 63)
            _NotifyIcon.Visible = True
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="text">Text for the Notifications</param>
        ''' <param name="ico">Normal Icon (not animated)</param>
        Public Sub New(ByVal text As String, ByVal ico As Drawing.Icon)

            ' Chained first so the NotifyIcon already has its text and is visible when the icon is
            ' applied.
            Me.New(text)
            SetIcon(ico)

        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="text">Text for the Notifications</param>
        ''' <param name="frames">List of Icons to show (animated icon)</param>
        Public Sub New(ByVal text As String, ByVal frames As List(Of AnimationFrameIcon))

            Me.New(text)
            ' The animation starts at once; the rules of SetAnimation apply, so every frame needs
            ' a positive duration.
            SetAnimation(frames)

        End Sub

        ''' <summary>
        ''' Dispose resources
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            ' Guarded by disposedValue so repeated calls do nothing; the work runs under the frame
            ' lock so no tick can run halfway through it.
            If Not Me.disposedValue Then
                If disposing Then
                    ' Dispose managed resources here.
                    SyncLock _Frames
                        StopAnim()
                        _NotifyIcon.Icon = Nothing
                        _NotifyIcon.Visible = False
                        _NotifyIcon.Dispose()
                        ' The field is set to Nothing after disposal, which is what the Elapsed
                        ' handler checks before using it.
                        _NotifyIcon = Nothing
                        DisposeIcons()
                    End SyncLock
                End If
            End If
            ' Set even when disposing is False, so a later Dispose(True) will not release the
            ' NotifyIcon or frames.
            Me.disposedValue = True

        End Sub

#End Region

#Region " IDisposable Support "

        ' To detect redundant calls
        Private disposedValue As Boolean = False

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        ''' <summary>
        ''' Dispose
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Pairs an Image with a display time in milliseconds; Dispose disposes the image, so the frame
    ''' takes ownership of whatever image it is given.
    ''' </summary>
    Public Class AnimationFrameImage

        Implements IDisposable

#Region "Fields and properties"

        Private _Image As Image = Nothing
        Private _Milliseconds As Integer = 0

        Public Property Image() As Image
            Get
                Return _Image
            End Get
            Set(ByVal value As Image)
                _Image = value
            End Set
        End Property
        Public Property Milliseconds() As Integer
            Get
                Return _Milliseconds
            End Get
            Set(ByVal value As Integer)
                _Milliseconds = value
            End Set
        End Property

#End Region

#Region "New/Dispose"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="img">Transparent Bitmap</param>
        ''' <param name="milliseconds">Time that the image is displayed</param>
        Public Sub New(ByVal img As Bitmap, ByVal milliseconds As Integer)

            ' The Bitmap overload stores the bitmap as the Image, with the same ownership as the
            ' Image overload.
            _Image = img
            _Milliseconds = milliseconds

        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="img">Image</param>
        ''' <param name="milliseconds">Time that the image is displayed</param>
        Public Sub New(ByVal img As Image, ByVal milliseconds As Integer)

            _Image = img
            _Milliseconds = milliseconds

        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="ico">Normal Icon (will be converted in transparent bitmap)</param>
        ''' <param name="milliseconds">Time that the icon is displayed</param>
        Public Sub New(ByVal ico As Icon, ByVal milliseconds As Integer)

            ' Stores the image returned by IconFactory.IconToAlphaBitmap instead of the icon, so
            ' Dispose releases that image and the caller keeps the icon.
            _Image = IconFactory.IconToAlphaBitmap(ico)
            _Milliseconds = milliseconds

        End Sub

        ''' <summary>
        ''' Dispose _Image
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                ' The image is disposed whatever the disposing flag says, and the field is set to
                ' Nothing so the Image property then returns Nothing.
                If _Image IsNot Nothing Then
                    _Image.Dispose()
                    _Image = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

#End Region

#Region " IDisposable Support "

        Private disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti

        ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Non modificare il codice qui. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class
    ''' <summary>
    ''' Pairs an Icon with a display time; it is not disposable, and AnimatedNotifyIcon only sets
    ''' its Icon to Nothing, so disposing the icon is up to whoever created it.
    ''' </summary>
    Public Class AnimationFrameIcon

#Region "Fields and properties"

        Private _Icon As Icon = Nothing
        Private _Milliseconds As Integer = 0

        Public Property Icon() As Icon
            Get
                Return _Icon
            End Get
            Set(ByVal value As Icon)
                _Icon = value
            End Set
        End Property
        Public Property Milliseconds() As Integer
            Get
                Return _Milliseconds
            End Get
            Set(ByVal value As Integer)
                _Milliseconds = value
            End Set
        End Property

#End Region

#Region "New"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="ico">Icon</param>
        ''' <param name="milliseconds">Time that the image is displayed</param>
        Public Sub New(ByVal ico As Icon, ByVal milliseconds As Integer)

            _Icon = ico
            _Milliseconds = milliseconds

        End Sub

#End Region

    End Class
End Namespace
