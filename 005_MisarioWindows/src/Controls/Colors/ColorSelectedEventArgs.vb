Namespace Controls.Colors
    ''' <summary>
    ''' Event data of ColorSelectedEventHandler: the colour that was picked.
    ''' </summary>
    Public Class ColorSelectedEventArgs
        Inherits EventArgs

        Private _Color As Color

        Public Sub New(ByVal c As Color)
            _Color = c
        End Sub

        Public ReadOnly Property Color() As Color
            Get
                Return _Color
            End Get
        End Property
    End Class
End Namespace
