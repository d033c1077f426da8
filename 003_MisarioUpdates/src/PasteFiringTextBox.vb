Imports System
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Raises ClipboardPaste before a paste happens; a handler that sets Handled to True stops the
''' control's own paste.
''' </summary>
Public Class PasteFiringTextBox
    Inherits TextBox

    ''' <summary>
    ''' 770 is 0x0302, the Windows paste message.
    ''' </summary>
    Private Const WM_PASTE As Integer = 770

    Public Event ClipboardPaste As System.ComponentModel.HandledEventHandler

    Protected Overridable Sub OnClipboardPaste(ByVal e As System.ComponentModel.HandledEventArgs)
        RaiseEvent ClipboardPaste(Me, e)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' this allows us to prevent paste from getting executed if handled=true
        Dim bHandle As Boolean = False
        Try
            Select Case m.Msg

                Case WM_PASTE
                    Dim e As New HandledEventArgs
                    OnClipboardPaste(e)
                    ' The message is passed on below only when no handler set Handled.
                    bHandle = e.Handled

                Case Else

            End Select
        Catch ex As Exception
            ' If a handler throws, bHandle stays False and the paste proceeds.
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try

        If Not bHandle Then MyBase.WndProc(m)

    End Sub

    ' Mono's text box pastes Ctrl+V and Shift+Insert itself, with no WM_PASTE message.
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As Keys) As Boolean
        ' Catches both paste shortcuts on the keyboard path. Returning True consumes the key; when
        ' the event is not handled, the base class handles the key as usual.
        If keyData = (Keys.Control Or Keys.V) OrElse keyData = (Keys.Shift Or Keys.Insert) Then
            Dim e As New HandledEventArgs
            OnClipboardPaste(e)
            If e.Handled Then Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
