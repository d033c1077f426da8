' Contract for a list box entry with text, tag, value and a three-state check.
Namespace Forms
    Public Interface IListboxItem
        Property Text() As String
        Property Tag() As Object
        Property Value() As Object
        Property Checked() As System.Windows.Forms.CheckState

        Function ToString() As String
    End Interface

End Namespace
