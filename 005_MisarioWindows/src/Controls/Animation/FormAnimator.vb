' Makes a form bounce around the screen's working area under gravity and drag, and lets the user
' throw it by dragging its title bar. A timer fires on a worker thread, and each tick calls Move,
' which marshals itself onto the form's thread and steps the position and velocities once. A
' WindowHook watches non-client mouse messages: pressing pauses movement, and releasing turns the
' drag distance and time into new velocities. Start must run before anything moves, and Stop puts
' the form back where it was when constructed.
Option Explicit On
Option Infer Off
Option Strict On

Imports Misario.Utility
Imports Misario.Utility.Win32

Namespace Controls.Animation

	Public Class FormAnimator
		Implements IControlAnimator

#Region " Private Delegates "

		Private Delegate Sub MoveDelegate()
		Private Delegate Sub StopDelegate()

#End Region

#Region " Private Members "

		Private WithEvents _Form As Form

		Private WithEvents _FormHook As WindowHook

		Private _MouseDown As Boolean = False
		Private _OriginalPosition As Point = Point.Empty
		''' <summary>
		''' 20 ms gives 50 frames per second; Start turns AutoReset off so that ticks never overlap.
		''' </summary>
		Private WithEvents _Timer As New Timers.Timer(20)
		Private _Rnd As New Random(BitConverter.ToInt32(Guid.NewGuid.ToByteArray, 0))
		''' <summary>
		''' Starting velocities are whole pixels per frame, from -20 to 20.
		''' </summary>
		Private _XVelocity As Single = _Rnd.Next(0, 41) - 20
		Private _YVelocity As Single = _Rnd.Next(0, 41) - 20
		Private _XDrag As Single = 1.0!
		Private _YDrag As Single = 0.5!
		Private _Gravity As Single = 7.0!
		''' <summary>
		''' Bounds used by Move, taken once in the constructor.
		''' </summary>
		Private _ParentClientRectangle As Rectangle = Rectangle.Empty
		Private _MouseDownTime As DateTime
		Private _MouseDownPosition As Point = Point.Empty
		Private _Running As Boolean = False

#End Region

#Region " Public Properties "

		Public ReadOnly Property Control() As System.Windows.Forms.Control Implements IControlAnimator.Control
			Get
				Return _Form
			End Get
		End Property

		Public Property FramesPerSecond() As Integer Implements IControlAnimator.FramesPerSecond
			Get
				' Example: Interval 20 gives 1000 / 20 = 50.
				Return CInt(1000 / _Timer.Interval)
			End Get
			Set(ByVal value As Integer)
				_Timer.Interval = 1000 / value
			End Set
		End Property

#End Region

#Region " Private Methods "

#Region " Control Move Logic "

		''' <summary>
		''' Collisions clamp the form to an edge, point the velocity away from that edge and take
		''' drag off it. Exceptions are swallowed, so a failed frame is skipped.
		''' </summary>
		Private Sub Move()
			Try
				If _Form IsNot Nothing AndAlso Not _MouseDown AndAlso _Running Then
					' Timer ticks arrive on a worker thread, so the form is only moved on its own
					' thread.
					If _Form.InvokeRequired Then
						Dim d As New MoveDelegate(AddressOf Move)
						_Form.Invoke(d)
						Return
					End If

					Dim newLocation As New PointF(_Form.Left + _XVelocity, _Form.Top + _YVelocity)

					' Example: Left 10 and XVelocity -15 give X -5, which clamps to 0; the
					' velocity flips to 15 and drag leaves 14.
					If newLocation.X < _ParentClientRectangle.Left Then
						newLocation.X = _ParentClientRectangle.Left
						If _XVelocity < 0.0 Then _XVelocity *= -1
						_XVelocity -= _XDrag
					End If
					If newLocation.X + _Form.Width > _ParentClientRectangle.Right Then
						newLocation.X = _ParentClientRectangle.Right - _Form.Width
						If _XVelocity > 0.0 Then _XVelocity *= -1
						_XVelocity += _XDrag
					End If
					If newLocation.Y < _ParentClientRectangle.Top Then
						newLocation.Y = _ParentClientRectangle.Top
						If _YVelocity < 0.0 Then _YVelocity *= -1
						_YVelocity -= _YDrag
					End If
					If newLocation.Y + _Form.Height > _ParentClientRectangle.Bottom Then
						newLocation.Y = _ParentClientRectangle.Bottom - _Form.Height
						If _YVelocity > 0.0 Then _YVelocity *= -1
						_YVelocity += _YDrag

						' Hitting the floor also acts as friction, pulling the horizontal speed
						' toward zero without letting it change sign.
						If _XVelocity > 0.0 Then
							_XVelocity -= _XDrag
							If _XVelocity < 0.0 Then _XVelocity = 0.0!
						ElseIf _XVelocity < 0.0 Then
							_XVelocity += _XDrag
							If _XVelocity > 0.0 Then _XVelocity = 0.0!
						End If
					End If
					_YVelocity += _Gravity

					' Snaps small speeds to zero so the form comes to rest instead of creeping.
					If System.Math.Abs(_XVelocity) < 1.0 Then _XVelocity = 0.0!
					If System.Math.Abs(_YVelocity) < 1.0 Then _YVelocity = 0.0!

					_Form.Location = Point.Round(newLocation)
				End If
			Catch ex As Exception
			End Try
		End Sub

		Private Sub _Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _Timer.Elapsed
			' The timer is restarted only after Move returns, so the next interval is counted from
			' the end of this frame, and Stop can end the loop.
			_Timer.Stop()
			Move()
			If _Running Then _Timer.Start()
		End Sub

#End Region

#Region " Mouse Control Logic "

		Protected Overridable Sub OnMouseDown()
			Try
				_MouseDownPosition = _Form.Location
				_MouseDownTime = DateTime.Now
			Catch ex As Exception
			End Try
		End Sub

		Protected Overridable Sub OnMouseUp()
			Try
				' Example: a 200 px drag to the right over 5,000,000 ticks gives 0.005, and at 50
				' fps that becomes 0.25; -(-200 / 0.25) / 10 = 80, which is clamped to 50.
				Dim secondsPassed As Double = (DateTime.Now.Ticks - _MouseDownTime.Ticks) / 1000000000.0
				Dim displacementX As Integer = _MouseDownPosition.X - _Form.Location.X
				Dim displacementY As Integer = _MouseDownPosition.Y - _Form.Location.Y

				secondsPassed *= FramesPerSecond

				_XVelocity = -CSng(displacementX / secondsPassed) / 10
				_YVelocity = -CSng(displacementY / secondsPassed) / 10
				' Zero displacement over zero time gives NaN, so the form is left still.
				If Single.IsNaN(_XVelocity) Then _XVelocity = 0.0!
				If Single.IsNaN(_YVelocity) Then _YVelocity = 0.0!

				' This clamp also catches the infinity produced by a nonzero displacement over
				' zero time.
				If _XVelocity > 50 Then _XVelocity = 50
				If _XVelocity < -50 Then _XVelocity = -50
				If _YVelocity > 50 Then _YVelocity = 50
				If _YVelocity < -50 Then _YVelocity = -50
			Catch ex As Exception
			End Try
		End Sub

		Private Sub _FormHook_PreFilterMessage(ByVal sender As Object, ByVal e As WindowHook.PreFilterMessageEventArgs) Handles _FormHook.PreFilterMessage
			Try
				Select Case CType(e.Message.Msg, WindowMessages)
					Case WindowMessages.NCMouseMove
						' Backup release check: a non-client move with the left button up ends a
						' drag whose button-up message was never seen.
						If (System.Windows.Forms.Control.MouseButtons And MouseButtons.Left) = MouseButtons.None Then
							If _MouseDown Then '**Just to be sure.
								_MouseDown = False
								OnMouseUp()
							End If
						End If

					Case WindowMessages.NCLButtonDown
						' While _MouseDown is set, Move does nothing, so the user's drag wins over
						' the animation.
						_MouseDown = True
						OnMouseDown()

					Case WindowMessages.NCLButtonUp, WindowMessages.LButtonUp, WindowMessages.ExitSizeMove
						_MouseDown = False
						OnMouseUp()
				End Select
			Catch ex As Exception
			End Try
		End Sub

#End Region

#End Region

#Region " Public Methods "

		Public Sub Start() Implements IControlAnimator.Start
			Try
				' Drops any earlier hook and timer first; this also snaps the form back to its
				' original position.
				[Stop]()

				_FormHook = New WindowHook(_Form)
				_FormHook.AddMessageFilter(WindowMessages.NCMouseMove)
				_FormHook.AddMessageFilter(WindowMessages.ExitSizeMove)
				_FormHook.AddMessageFilter(WindowMessages.NCLButtonUp)
				_FormHook.AddMessageFilter(WindowMessages.LButtonUp)
				_FormHook.AddMessageFilter(WindowMessages.NCLButtonDown)

				_Timer.AutoReset = False
				_Running = True
				_Timer.Start()
			Catch ex As Exception
			End Try
		End Sub

		Public Sub [Stop]() Implements IControlAnimator.Stop
			Try
				If _Form IsNot Nothing AndAlso _Form.InvokeRequired Then
					Dim d As New StopDelegate(AddressOf [Stop])
					_Form.Invoke(d)
					Return
				End If

				_Running = False
				_Timer.Stop()

				If _FormHook IsNot Nothing Then
					_FormHook.Dispose()
					_FormHook = Nothing
				End If

				' _OriginalPosition is captured in the constructor.
				_Form.Location = _OriginalPosition
			Catch ex As Exception
			End Try
		End Sub

#End Region

#Region " Constructors "

		Public Sub New(ByVal frm As Form)
			_Form = frm
			_OriginalPosition = frm.Location
			' Uses the working area of the screen that contains the point (0, 0).
			_ParentClientRectangle = Screen.GetWorkingArea(Point.Empty)
		End Sub

#End Region

	End Class

End Namespace
