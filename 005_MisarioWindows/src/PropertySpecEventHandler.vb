''' <summary>
''' Declared in Misario.Windows, not Misario.Windows.Forms like the other files in this folder.
''' </summary>
Public Delegate Sub PropertySpecEventHandler(ByVal sender As Object, ByVal e As PropertySpecEventArgs)
