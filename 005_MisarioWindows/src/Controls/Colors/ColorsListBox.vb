Namespace Controls.Colors
    ''' <summary>
    ''' An owner-drawn list of Color values: each row shows a swatch of the colour and its name.
    ''' </summary>
    Public Class ColorsListBox
        Inherits ListBox

        Public Sub New()
            MyBase.New()
            Me.DrawMode = DrawMode.OwnerDrawFixed
            Me.IntegralHeight = False
            Me.ItemHeight = 16
        End Sub

        ''' <summary>
        ''' The colour of the selected row, or Color.Empty when no row is selected.
        ''' </summary>
        Public ReadOnly Property SelectedColor() As Color
            Get
                If Me.SelectedIndex < 0 Then Return Color.Empty
                Return CType(Me.SelectedItem, Color)
            End Get
        End Property

        ''' <summary>
        ''' Selects the first row whose ARGB value matches; with none, the selection is cleared.
        ''' </summary>
        Public Sub SelectColor(ByVal c As Color)
            For i As Integer = 0 To Me.Items.Count - 1
                If CType(Me.Items(i), Color).ToArgb = c.ToArgb Then
                    Me.SelectedIndex = i
                    Return
                End If
            Next
            Me.SelectedIndex = -1
        End Sub

        ''' <summary>
        ''' Rows grow with the font, e.g. when ResizeManager scales the list.
        ''' </summary>
        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            Me.ItemHeight = System.Math.Max(16, Me.Font.Height + 2)
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 AndAlso e.Index < Me.Items.Count Then
                Dim c As Color = CType(Me.Items(e.Index), Color)
                Dim swatch As New Rectangle(e.Bounds.Left + 2, e.Bounds.Top + 2, 22, e.Bounds.Height - 4)
                Using b As New SolidBrush(c)
                    e.Graphics.FillRectangle(b, swatch)
                End Using
                e.Graphics.DrawRectangle(Pens.Black, swatch)
                Using tb As New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(c.Name, e.Font, tb, swatch.Right + 4, e.Bounds.Top + 1)
                End Using
            End If
            e.DrawFocusRectangle()
            MyBase.OnDrawItem(e)
        End Sub
    End Class
End Namespace
