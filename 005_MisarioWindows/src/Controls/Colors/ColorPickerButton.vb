Namespace Controls.Colors
    ''' <summary>
    ''' A button that shows a colour as its face (its BackColor) and lets the user change it in
    ''' the colour dialog when clicked; BackColorChanged tells of a new colour.
    ''' </summary>
    Public Class ColorPickerButton
        Inherits Button

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            ChooseControlColor(Me, "", Me.FindForm, Me.Text)
        End Sub

    End Class
End Namespace
