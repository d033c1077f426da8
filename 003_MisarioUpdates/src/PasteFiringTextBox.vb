Imports System
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class PasteFiringTextBox
    Inherits TextBox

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
                    bHandle = e.Handled

                Case Else

            End Select
        Catch ex As Exception
        End Try

        If Not bHandle Then MyBase.WndProc(m)

    End Sub
End Class
