Option Explicit On
Option Strict On

''' <summary>
''' Asks for a new administration password, typed twice. The caller reads Password after an OK
''' result; an empty password means no password.
''' </summary>
Public Class frmPassword

    ''' <summary>
    ''' The password entered, valid once the dialog has returned DialogResult.OK.
    ''' </summary>
    Public ReadOnly Property Password() As String
        Get
            Return Me.txtPassword.Text
        End Get
    End Property

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' The two entries must match; otherwise the dialog stays open for another try.
        If Me.txtPassword.Text = Me.txtConfirm.Text Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            MsgBox("The passwords do not match.  Please try again.", MsgBoxStyle.Exclamation, Me.Text)
            Me.txtConfirm.Focus()
            Me.txtConfirm.SelectAll()
        End If
    End Sub

End Class
