' Contract that moves an assigned control, returns a Boolean from each move, and can restore it.
Namespace Controls.Animation
	Public Interface IControlMover
		ReadOnly Property Control() As Control
		Function Move() As Boolean
		Sub Restore()
		Sub SetControl(ByVal ctl As Control)
	End Interface

End Namespace
