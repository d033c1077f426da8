Namespace Controls.Colors
    ''' <summary>
    ''' Base of the colour sort orders: an IComparer over Color values, so a list of colours
    ''' can be sorted with ArrayList.Sort.
    ''' </summary>
    Public MustInherit Class ColorComparer
        Implements IComparer

        Public MustOverride Function Compare(ByVal c1 As Color, ByVal c2 As Color) As Integer

        Private Function IComparer_Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Return Compare(CType(x, Color), CType(y, Color))
        End Function
    End Class
End Namespace
