' A dialog form that lets the user pick a color through an embedded picker control and shows the
' current choice in a preview panel. The panel's BackColor is the stored value behind Color.
' Picker selections flow into Color, a group change pushes Color back into the picker, and
' confirming or OK closes with OK while Cancel closes with Cancel. Handler errors go to
' basErrors.HandleError, whose Retry or Ignore answer decides where execution resumes.
Imports Misario.Utility.Exceptions
Imports Misario.Windows.Controls.ControlSizers

Namespace Controls.Colors
Public Class frmColorDialog
    ''' <summary>
    ''' Reads and writes pass straight through to the picker's custom-color page, so values set
    ''' before the form is shown land there.
    ''' </summary>
    Public Property CustomColors() As Color()
        Get
            Return picker.pickerCustom.CustomColors
        End Get
        Set(ByVal value As Color())
            picker.pickerCustom.CustomColors = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the preview panel, so it returns whatever was last set here or last chosen
    ''' in the picker.
    ''' </summary>
    Public Property Color() As Color
        Get
            Return pnlSelectedColor.BackColor
        End Get
        Set(ByVal value As Color)
            ' The picker and the panel are written together to keep them in step.
            picker.SelectedColor = value
            pnlSelectedColor.BackColor = value
        End Set
    End Property

    Private Sub SetupForm()
1:      On Error GoTo error_handler

        Exit Sub

' Retry reruns the failing statement and Ignore continues after it; any other answer leaves the
' Select, and the sub ends.
error_handler:
2:      Select Case basErrors.HandleError(Err)
            Case MsgBoxResult.Retry
3:              Resume
            Case MsgBoxResult.Ignore
4:              Resume Next
        End Select
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
5:      Me.DialogResult = System.Windows.Forms.DialogResult.OK

6:      Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
7:      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

8:      Me.Close()
    End Sub

    Private Sub frmColorDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
9:      On Error GoTo error_handler

        ' Static keeps the flag across activations, so it stays True after the first one.
        Static bln As Boolean

10:     If Not bln Then
11:         bln = True
12:     End If
        Exit Sub

error_handler:
13:     Select Case basErrors.HandleError(Err)
            Case MsgBoxResult.Retry
14:             Resume
            Case MsgBoxResult.Ignore
15:             Resume Next
        End Select
    End Sub

    Private Sub frmColorDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
16:     On Error GoTo error_handler

        Exit Sub
error_handler:
17:     Select Case basErrors.HandleError(Err)
            Case MsgBoxResult.Retry
18:             Resume
            Case MsgBoxResult.Ignore
19:             Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Load runs when the form is shown, after any Color set by the caller, so that color is
    ''' reapplied to the picker once the tab pages are rescaled and the custom colors refreshed.
    ''' </summary>
    Private Sub frmColorDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
20:     On Error GoTo error_handler

21:     ResizeManager.ParentControls(Me.picker.tpNamed).ScaleAndResizeChildren()
22:     ResizeManager.ParentControls(Me.picker.tpSystem).ScaleAndResizeChildren()
23:     picker.pickerCustom.RefreshCustomColors()
24:     Me.picker.SelectedColor = Me.Color
        Exit Sub

error_handler:
25:     Select Case basErrors.HandleError(Err)
            Case MsgBoxResult.Retry
26:             Resume
            Case MsgBoxResult.Ignore
27:             Resume Next
        End Select

    End Sub

    Private Sub picker_ColorConfirmed(ByVal sender As Object, ByVal e As System.EventArgs) Handles picker.ColorConfirmed
28:     Me.DialogResult = System.Windows.Forms.DialogResult.OK

29:     Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the picker's choice into the panel through the Color setter.
    ''' </summary>
    Private Sub picker_ColorSelected(ByVal sender As System.Object, ByVal e As ColorSelectedEventArgs) Handles picker.ColorSelected
30:     Me.Color = picker.SelectedColor

    End Sub

    ''' <summary>
    ''' After the picker changes group, the form's current color is pushed back so the selection is
    ''' kept.
    ''' </summary>
    Private Sub picker_GroupSelected(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picker.GroupSelected
31:     Me.picker.SelectedColor = Me.Color

    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
32:     InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
33:     SetupForm()
    End Sub

End Class

End Namespace
