Option Explicit On
Option Strict On

Imports Misario.Utility
Public Class frmPasswordPrompt
    Dim _User As String = ""
    Dim _PasswordHashToMatch As String = ""

    ''' <summary>
    ''' Text to display in the label above the password prompt.
    ''' </summary>
    Public Property Prompt() As String
        Get
            Return Me.lblPrompt.Text
        End Get
        Set(ByVal value As String)
            Me.lblPrompt.Text = value
        End Set
    End Property


    ''' <summary>
    ''' Pass the username to use when checking the password.
    ''' </summary>
    Public WriteOnly Property User() As String
        Set(ByVal Value As String)
            _User = Value
        End Set
    End Property


    ''' <summary>
    ''' When the user hits 'OK' and the password matches, this form will return a value of DialogResult.OK.
    ''' After the form closes, call this to get the password entered by the user.
    ''' </summary>
    Public Property Password() As String
        Get
            Return Me.txtPassword.Text
        End Get
        Set(ByVal Value As String)
            Me.txtPassword.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Pass in the hash string to match.  When the password is entered into this form,
    ''' a hash will be created using the password entered and the username passed into this form.
    ''' If that hash matches the one passed in using this property, the password is
    ''' considered correct.
    ''' </summary>
    Public WriteOnly Property PasswordHashToMatch() As String
        Set(ByVal Value As String)
            _PasswordHashToMatch = Value
        End Set
    End Property

    Private Sub txtPassword_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtPassword.Enter
        ' Selecting all means typing replaces any text set through Password.
        Me.txtPassword.SelectAll()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If SaveForm() Then
            ' Setting DialogResult closes the modal dialog. A failed check leaves it open for
            ' another try.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Function SaveForm() As Boolean
        Try
            ' Both the user name and the typed password go into the hash, so User must be set
            ' before OK or Enter is pressed. The result is compared with HashesMatch rather than
            ' by plain string equality.
            Dim bPasswordMatched As Boolean = Crypto.CryptoHelpers.HashesMatch(Crypto.CryptoHelpers.CreateHashString(_User, Me.Password), _PasswordHashToMatch)
            If Not bPasswordMatched Then
                MsgBox("Invalid password.  Please try again.", MsgBoxStyle.Exclamation, "Invalid Password")
                Me.txtPassword.Focus()
                Me.txtPassword.SelectAll()
            End If
            Return bPasswordMatched
        Catch ex As Exception
            Exceptions.ExceptionHandler.HandleException(ex)
        End Try
        ' Reached only when the check threw. The error has been reported, and the dialog stays
        ' open because DialogResult is never set.
        Return False
    End Function

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub txtPassword_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown
        ' The form sets no AcceptButton, so Enter is caught here. Setting Handled stops the text
        ' box from processing the key any further.
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Return Then
            e.Handled = True
            If SaveForm() Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
    End Sub
End Class
