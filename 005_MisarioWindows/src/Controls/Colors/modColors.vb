' Shows the colour dialog form and hands the chosen colour back, either to a ByRef variable or
' straight to a control's BackColor. The ChooseControlColor overloads for specific control types
' all funnel into the Control overload, which calls GetColorPicked; only an OK result changes
' anything. Errors go to HandleError, whose answer may retry or skip the failing statement.
Imports Misario.Utility.Exceptions

Namespace Controls.Colors
Friend Module modColors

#Region "Custom Color Dialog"


#Region "Color Picker Dialog using Color Property"

    Public Function GetColorPicked(ByRef clrPicked As Color, Optional ByVal CustomColorKey As String = "", Optional ByVal CallingForm As Form = Nothing, Optional ByVal bPerComputer As Boolean = False, Optional ByVal bPerUser As Boolean = False, Optional ByVal Caption As String = "") As Boolean
        On Error GoTo PROC_ERR

        Dim frm As New frmColorDialog
        Dim iColor As Integer
        Dim aPalette(15) As Color

        ' Empty and Transparent are not pushed into the dialog, which then opens with its own
        ' initial colour.
        If Not Misario.Utility.Graphics.GraphicsHelpers.ColorsEqual(clrPicked, System.Drawing.Color.Empty) AndAlso _
            Not Misario.Utility.Graphics.GraphicsHelpers.ColorsEqual(clrPicked, System.Drawing.Color.Transparent) Then

            frm.Color = clrPicked

        End If

        If Len(Caption) > 0 Then
            frm.Text = Caption
        End If

        ' Adds the prefix plus a bar unless the key already starts with it: "Recent" becomes
        ' "CUSTOMCLRS|Recent", and an empty key stays empty.
        If Len(CustomColorKey) > 0 Then
            If Not CustomColorKey.StartsWith("CUSTOMCLRS") Then
                CustomColorKey = "CUSTOMCLRS|" & CustomColorKey
            End If
        End If

        ' Cancel or any non-OK result leaves clrPicked exactly as passed in.
        If frm.ShowDialog(CallingForm) = DialogResult.OK Then
            clrPicked = frm.Color
            GetColorPicked = True
        Else
            GetColorPicked = False
        End If

        ' Dispose is needed because a form shown with ShowDialog is hidden, not disposed, when it
        ' closes.
        frm.Dispose()

PROC_EXIT:
        Exit Function
PROC_ERR:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select

    End Function

    Public Function ChooseControlColor(ByVal ctl As ColorPickerButton, Optional ByVal CustomColorKey As String = "", Optional ByVal ParentForm As Form = Nothing, Optional ByVal Caption As String = "") As Boolean

        ' The cast to Control makes overload resolution pick the general version rather than this
        ' one again.
        Return ChooseControlColor(CType(ctl, Control), CustomColorKey, ParentForm, Caption)

    End Function

    Public Function ChooseControlColor(ByVal ctl As System.Windows.Forms.Button, Optional ByVal CustomColorKey As String = "", Optional ByVal ParentForm As Form = Nothing, Optional ByVal Caption As String = "") As Boolean

        Return ChooseControlColor(CType(ctl, Control), CustomColorKey, ParentForm, Caption)

    End Function

    Public Function ChooseControlColor(ByVal ctl As System.Windows.Forms.PictureBox, Optional ByVal CustomColorKey As String = "", Optional ByVal ParentForm As Form = Nothing, Optional ByVal Caption As String = "") As Boolean

        Return ChooseControlColor(CType(ctl, Control), CustomColorKey, ParentForm, Caption)
    End Function
    Public Function ChooseControlColor(ByVal ctl As System.Windows.Forms.TextBox, Optional ByVal CustomColorKey As String = "", Optional ByVal ParentForm As Form = Nothing, Optional ByVal Caption As String = "") As Boolean

        Return ChooseControlColor(CType(ctl, Control), CustomColorKey, ParentForm, Caption)
    End Function
    Public Function ChooseControlColor(ByVal ctl As System.Windows.Forms.Label, Optional ByVal CustomColorKey As String = "", Optional ByVal ParentForm As Form = Nothing, Optional ByVal Caption As String = "") As Boolean

        Return ChooseControlColor(CType(ctl, Control), CustomColorKey, ParentForm, Caption)
    End Function
    Public Function ChooseControlColor(ByVal ctl As Control, Optional ByVal CustomColorKey As String = "", Optional ByVal ParentForm As Form = Nothing, Optional ByVal Caption As String = "") As Boolean
        On Error GoTo PROC_ERR

        Dim clrPicked As Color

        ' The current BackColor seeds the dialog, so the user starts from what the control shows.
        clrPicked = ctl.BackColor

        ' The per-computer and per-user flags are passed as False. When the dialog is not
        ' accepted, the function returns the Boolean default, False, and BackColor is left
        ' untouched.
        If GetColorPicked(clrPicked, CustomColorKey, ParentForm, False, False, Caption) Then
            ctl.BackColor = clrPicked
            ChooseControlColor = True
        End If

PROC_EXIT:
        Exit Function
PROC_ERR:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select

    End Function
#End Region

#End Region


End Module
End Namespace
