Namespace Controls
    ''' <summary>
    ''' A skinned pop-up that slides up above the task bar, stays, and slides away again, in
    ''' the manner of a mail notifier. The skin is a background bitmap and a strip of three close
    ''' button images (normal, hot, pressed) side by side, each with a transparency key. Title
    ''' and text are drawn in their rectangles and can be made clickable.
    ''' </summary>
    Public Class ctlTaskBarNotifier
        Inherits Form

        Public Event CloseClick(ByVal sender As Object, ByVal e As EventArgs)
        Public Event TitleClick(ByVal sender As Object, ByVal e As EventArgs)
        Public Event ContentClick(ByVal sender As Object, ByVal e As EventArgs)

        Private Enum enumTaskbarStates
            Hidden
            Appearing
            Visible
            Disappearing
        End Enum

        Private WithEvents _Timer As New Timer
        Private _Clock As New Stopwatch
        Private _State As enumTaskbarStates = enumTaskbarStates.Hidden
        Private _ShowMs, _StayMs, _HideMs As Integer
        Private _Title As String = ""
        Private _Text As String = ""
        Private _Background As Bitmap
        Private _CloseStrip As Bitmap
        Private _ClosePosition As Point
        Private _MouseOver, _MouseDown, _OverClose, _OverTitle, _OverText As Boolean

        Public Property CloseButtonClickEnabled() As Boolean = True
        Public Property TitleClickEnabled() As Boolean = False
        Public Property TextClickEnabled() As Boolean = True
        Public Property DrawTextFocusRect() As Boolean = True
        Public Property KeepVisibleOnMouseOver() As Boolean = True
        Public Property ReShowOnMouseOver() As Boolean = False
        Public Property TitleRectangle() As Rectangle
        Public Property TextRectangle() As Rectangle
        Private _TitleFont As New Font("Arial", 11, FontStyle.Bold)

        Public Sub New()
            Me.FormBorderStyle = FormBorderStyle.None
            Me.ShowInTaskbar = False
            Me.TopMost = True
            Me.StartPosition = FormStartPosition.Manual
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            _Timer.Interval = 10
        End Sub

        Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The pop-up takes the size of the skin; its key colour is left out of the window.
        ''' </summary>
        Public Sub SetBackgroundBitmap(ByVal bmp As Bitmap, ByVal transparencyKey As Color)
            _Background = bmp
            Me.Size = bmp.Size
            Me.TransparencyKey = transparencyKey
            bmp.MakeTransparent(transparencyKey)
            Me.Invalidate()
        End Sub

        Public Sub SetCloseBitmap(ByVal bmp As Bitmap, ByVal transparencyKey As Color, ByVal position As Point)
            _CloseStrip = bmp
            _CloseStrip.MakeTransparent(transparencyKey)
            _ClosePosition = position
            Me.Invalidate()
        End Sub

        Private ReadOnly Property CloseRectangle() As Rectangle
            Get
                If _CloseStrip Is Nothing Then Return Rectangle.Empty
                Return New Rectangle(_ClosePosition, New Size(_CloseStrip.Width \ 3, _CloseStrip.Height))
            End Get
        End Property

        ''' <summary>
        ''' Slides the pop-up in over showMs, keeps it for stayMs and slides it out over hideMs.
        ''' Called while it shows, it stays on screen for a fresh stayMs with the new text.
        ''' </summary>
        Public Overloads Sub Show(ByVal title As String, ByVal text As String, ByVal showMs As Integer, ByVal stayMs As Integer, ByVal hideMs As Integer)
            _Title = title
            _Text = text
            _ShowMs = Math.Max(1, showMs)
            _StayMs = Math.Max(0, stayMs)
            _HideMs = Math.Max(1, hideMs)
            Dim wa As Rectangle = Screen.PrimaryScreen.WorkingArea
            Select Case _State
                Case enumTaskbarStates.Hidden
                    Me.Location = New Point(wa.Right - Me.Width - 1, wa.Bottom - 1)
                    MyBase.Show()
                    SetState(enumTaskbarStates.Appearing)
                Case enumTaskbarStates.Disappearing
                    SetState(enumTaskbarStates.Appearing)
                Case Else
                    SetState(enumTaskbarStates.Visible)
            End Select
            Me.Invalidate()
        End Sub

        Public Overloads Sub Hide()
            _Timer.Stop()
            _State = enumTaskbarStates.Hidden
            MyBase.Hide()
        End Sub

        Private Sub SetState(ByVal state As enumTaskbarStates)
            _State = state
            _Clock.Restart()
            _Timer.Start()
        End Sub

        Private Sub _Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _Timer.Tick
            Dim wa As Rectangle = Screen.PrimaryScreen.WorkingArea
            Dim shown As Integer = wa.Bottom - Me.Height
            Dim ms As Long = _Clock.ElapsedMilliseconds
            Select Case _State
                Case enumTaskbarStates.Appearing
                    Me.Top = Math.Max(shown, Me.Top - CInt(Math.Ceiling(Me.Height * _Timer.Interval / _ShowMs)))
                    If Me.Top <= shown Then SetState(enumTaskbarStates.Visible)
                Case enumTaskbarStates.Visible
                    If ms >= _StayMs AndAlso Not (KeepVisibleOnMouseOver AndAlso _MouseOver) Then SetState(enumTaskbarStates.Disappearing)
                Case enumTaskbarStates.Disappearing
                    If ReShowOnMouseOver AndAlso _MouseOver Then
                        SetState(enumTaskbarStates.Appearing)
                    Else
                        Me.Top += CInt(Math.Ceiling(Me.Height * _Timer.Interval / _HideMs))
                        If Me.Top >= wa.Bottom Then Me.Hide()
                    End If
            End Select
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            If _Background IsNot Nothing Then g.DrawImage(_Background, 0, 0, _Background.Width, _Background.Height)
            If _CloseStrip IsNot Nothing Then
                Dim frame As Integer = If(_OverClose, If(_MouseDown, 2, 1), 0)
                Dim r As Rectangle = CloseRectangle
                g.DrawImage(_CloseStrip, r, New Rectangle(frame * r.Width, 0, r.Width, r.Height), GraphicsUnit.Pixel)
            End If
            Dim sf As New StringFormat With {.Trimming = StringTrimming.EllipsisWord}
            Using tb As New SolidBrush(Me.ForeColor), f As New Font(Me.Font, If(_OverText AndAlso TextClickEnabled, FontStyle.Underline, FontStyle.Regular))
                g.DrawString(_Title, _TitleFont, tb, TitleRectangle, sf)
                g.DrawString(_Text, f, tb, TextRectangle, sf)
            End Using
            If DrawTextFocusRect AndAlso TextClickEnabled AndAlso _OverText Then ControlPaint.DrawFocusRectangle(g, TextRectangle)
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
            _MouseOver = True
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            _MouseOver = False
            _OverClose = False : _OverTitle = False : _OverText = False
            Me.Invalidate()
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            _MouseOver = True
            _OverClose = CloseButtonClickEnabled AndAlso CloseRectangle.Contains(e.Location)
            _OverTitle = TitleClickEnabled AndAlso TitleRectangle.Contains(e.Location)
            _OverText = TextClickEnabled AndAlso TextRectangle.Contains(e.Location)
            Me.Cursor = If(_OverClose OrElse _OverTitle OrElse _OverText, Cursors.Hand, Cursors.Default)
            Me.Invalidate()
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            _MouseDown = True
            Me.Invalidate()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            _MouseDown = False
            If _OverClose Then
                Me.Hide()
                RaiseEvent CloseClick(Me, EventArgs.Empty)
            ElseIf _OverTitle Then
                RaiseEvent TitleClick(Me, EventArgs.Empty)
            ElseIf _OverText Then
                RaiseEvent ContentClick(Me, EventArgs.Empty)
            End If
            Me.Invalidate()
            MyBase.OnMouseUp(e)
        End Sub

    End Class
End Namespace
