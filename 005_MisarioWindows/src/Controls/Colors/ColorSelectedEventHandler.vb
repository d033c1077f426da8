' Handler signature for events that pass a ColorSelectedEventArgs along with the sender.
Namespace Controls.Colors
	Public Delegate Sub ColorSelectedEventHandler(ByVal sender As Object, ByVal e As ColorSelectedEventArgs)

End Namespace
