' Contract for animating a control at a settable frame rate, with explicit start and stop.
Namespace Controls.Animation
	Public Interface IControlAnimator
		Property FramesPerSecond() As Integer
		ReadOnly Property Control() As Control
		Sub Start()
		Sub [Stop]()
	End Interface

End Namespace
