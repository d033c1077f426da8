''' <summary>
''' Describes one enumerated item by its position, deriving display text and name from the stored
''' index and object, with image index 0.
''' </summary>
Friend Class EnumeratedObjectInfo
    Inherits ObjectInfo

    Dim _Index As Integer

    Public Sub New(ByVal index As Integer, ByVal enumeratedObj As Object)
        _Index = index
        _Object = enumeratedObj
        _ImageIndex = 0
        ' Called last because Refresh reads both _Index and _Object.
        Refresh()
    End Sub

    Public Overrides Sub Refresh()
        ' Index 3 holding 42 gives Text "[3] {42}" and Name "[3]"; Nothing shows "(null)".
        _Text = "[" & _Index & "] {" & If(_Object IsNot Nothing, _Object.ToString(), "(null)") & "}"
        _Name = "[" & _Index & "]"
    End Sub
End Class
