' A color picker dialog that keeps a slider panel, a swatch panel and a preview panel in step,
' with the preview's BackColor serving as the selected color. Moving the slider or the swatch
' copies the HSB value to the other panel and sets the preview color. The preview's
' BackColorChanged handler then rewrites the six RGB and HSB text boxes as percentages. Text typed
' into a box is normalized to a percentage on Validating, and on Validated all three boxes of that
' group are rebuilt into a color and pushed back through SelectedColor. One shared context menu
' switches the draw style of both panels at once.
#Region "Imports"

Imports Misario.Windows.Forms
Imports Misario.Utility.Exceptions

#End Region

Namespace Controls.Colors

Public Class frmColorSwatch

#Region "Members"

    Private _SelectedColor As Color = Color.Black
    ''' <summary>
    ''' One menu instance is shared by the form and both panels; WithEvents lets the Opening handler
    ''' refresh the check marks.
    ''' </summary>
    Private WithEvents _ContextMenu As New ContextMenuStrip

    Private WithEvents miHue As New ToolStripMenuItem("Pick by Hue")
    Private WithEvents miSaturation As New ToolStripMenuItem("Pick by Saturation")
    Private WithEvents miBrightness As New ToolStripMenuItem("Pick by Brightness")

#End Region

#Region "Constructors"

    Public Sub New()

        ' Initialize the component
        Me.InitializeComponent()

        ' Set up the form
        Me.SetupForm()

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Setting the same style again does nothing, so the child panels are only touched on an actual
    ''' change.
    ''' </summary>
    Private _DrawStyle As enumDrawStyle = enumDrawStyle.Hue
    Public Property DrawStyle() As enumDrawStyle
        Set(ByVal Value As enumDrawStyle)
            If Value <> Me._DrawStyle Then
                Me._DrawStyle = Value

                ' Update the child controls
                Me.pnlColorSlider.DrawStyle = Value
                Me.pnlColorSwatch.DrawStyle = Value
            End If
        End Set
        Get
            Return Me._DrawStyle
        End Get
    End Property

    ''' <summary>
    ''' The getter reads the preview panel rather than a field, so it returns whatever color the
    ''' last slider, swatch or text box change set. The setter assigns BackColor first; when the
    ''' value differs, this raises BackColorChanged, which rewrites the text boxes before both
    ''' panels receive the HSB conversion.
    ''' </summary>
    Public Property SelectedColor() As System.Drawing.Color
        Get
            Return Me.pnlSelectedColor.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Change the selected color
            Me.pnlSelectedColor.BackColor = Value

            ' Update the children
            Me.pnlColorSlider.HSB = HsbColor.FromRGB(Value)
            Me.pnlColorSwatch.HSB = HsbColor.FromRGB(Value)
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Called from the constructor after InitializeComponent, so the designer-created panels
    ''' already exist when the swatch is synced to the slider's starting HSB.
    ''' </summary>
    Private Sub SetupForm()

        ' On any error, HandleError's answer decides the outcome: Retry re-runs the failing
        ' statement, Ignore continues with the next one, and any other result falls out of the
        ' Select and leaves the Sub. The same pattern is used by each handler below.
        On Error GoTo L0

        ' Add the types to the context menu
        Me._ContextMenu.Items.Add(Me.miHue)
        Me._ContextMenu.Items.Add(Me.miSaturation)
        Me._ContextMenu.Items.Add(Me.miBrightness)

        ' Update the image
        Me.UpdateSwatch()

        Exit Sub
L0:
        Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' The slider acts as the source here: the swatch takes the slider's HSB, never the reverse.
    ''' </summary>
    Private Sub UpdateSwatch()
        Me.pnlColorSwatch.HSB = Me.pnlColorSlider.HSB
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Change the dialog result
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        ' Close the form
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Change the dialog result
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        ' Close the form
        Me.Close()
    End Sub

    ''' <summary>
    ''' The order matters because the preview color is read from the swatch, so the swatch must be
    ''' updated from the slider first.
    ''' </summary>
    Private Sub pnlColorSlider_ColorSliderScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlColorSlider.ColorSliderScroll

        ' Update the image
        Me.UpdateSwatch()

        ' Change the selected color
        Me.pnlSelectedColor.BackColor = Me.pnlColorSwatch.RGB
    End Sub

    ''' <summary>
    ''' Here the swatch is the source: the preview takes its RGB, then the slider is moved to match
    ''' its HSB.
    ''' </summary>
    Private Sub pnlColorSwatch_ColorSwatchScrolled(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlColorSwatch.ColorSwatchScrolled
        ' Change the selected color
        Me.pnlSelectedColor.BackColor = Me.pnlColorSwatch.RGB

        ' Update the slider
        Me.pnlColorSlider.HSB = Me.pnlColorSwatch.HSB
    End Sub

    Private Sub frmColorSwatch_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error GoTo L0

        Exit Sub
L0:
        Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Sub

    Private Sub frmColorSwatch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo L0

        ' Center the form
        FormsHelpers.CenterForm(Me)

        ' Apply the context menu strip
        Me.ContextMenuStrip = Me._ContextMenu
        ' Both panels get the menu as well, since they cover most of the form and would otherwise
        ' hide the form's own menu.
        Me.pnlColorSlider.ContextMenuStrip = Me._ContextMenu
        Me.pnlColorSwatch.ContextMenuStrip = Me._ContextMenu

        Exit Sub
L0:
        Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Assigning through the DrawStyle property, not the field, is what passes the new style on to
    ''' both panels.
    ''' </summary>
    Private Sub miHue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHue.Click
        ' Change the drawstyle
        Me.DrawStyle = enumDrawStyle.Hue
    End Sub

    Private Sub miBrightness_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBrightness.Click
        ' Change the drawstyle
        Me.DrawStyle = enumDrawStyle.Brightness
    End Sub

    Private Sub miSaturation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSaturation.Click
        ' Change the drawstyle
        Me.DrawStyle = enumDrawStyle.Saturation
    End Sub

    Private Sub _ContextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _ContextMenu.Opening
        ' Mark the menu items
        Me.miHue.Checked = Me.DrawStyle = enumDrawStyle.Hue
        Me.miSaturation.Checked = Me.DrawStyle = enumDrawStyle.Saturation
        Me.miBrightness.Checked = Me.DrawStyle = enumDrawStyle.Brightness
    End Sub

#Region "DataEntry Events"

    ''' <summary>
    ''' Normalizes whatever was typed into "0.0%" text before Validated reads it. A ratio such as
    ''' "128/255" gives 50.2%. A plain number up to 100 is a percent, so "50" gives 50.0%. From just
    ''' above 100 up to 255 it is read as a 0 to 255 channel value, so "200" gives 78.4% and "101"
    ''' gives 39.6%. Above 255 it becomes 100%, and below zero it becomes 0%. Unparseable text keeps
    ''' the starting fraction of 1 and shows 100.0%.
    ''' </summary>
    Private Sub txtHSB_RGB_Validating(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtH.Validating, txtS.Validating, txtB.Validating, txtRed.Validating, txtGreen.Validating, txtBlue.Validating
        On Error GoTo L0

        ' Accept
        Dim txt As TextBox = CType(sender, TextBox)
        Dim fraction As Single = 1

        ' Parse out the percentage sign if there is one.
        txt.Text = txt.Text.Replace("%", "")

        If txt.Text.Contains("/") = True Then
            ' Ratio entered (ie 128/255)
            Dim s() As String = txt.Text.Split("/"c)
            ' A ratio is only used when it has exactly two numeric parts, and the result is
            ' clamped to 0 to 1.
            If s IsNot Nothing AndAlso s.Length = 2 AndAlso IsNumeric(s(0)) = True AndAlso IsNumeric(s(1)) = True Then
                ' Get the values
                Dim Numerator As Single = CSng(Val(s(0)))
                Dim Denominator As Single = CSng(Val(s(1)))

                ' Calculate the value
                If Denominator <> 0 Then fraction = Math.Max(0, Math.Min(1, Numerator / Denominator))
            End If
        End If

        ' Check to see if the value was entered as a plain number
        If IsNumeric(txt.Text) = True Then
            fraction = CSng(Val(txt.Text)) / 100

            ' If this is a value of 100% or greater, then make sure it
            ' falls between a color value of 0 - 255.
            If fraction > 1 Then
                ' Example: "300" gives 3.0, and 300 is more than 255, so the value is forced to
                ' 100%.
                If fraction * 100 <= 255 Then
                    ' Value is a color value of 0 - 255
                    fraction = (fraction * 100) / 255
                Else
                    ' Override to a 100% value
                    fraction = 1
                End If
            End If

            If fraction < 0 Then fraction = 0

        End If

        ' The "%" format multiplies by 100, so 0.502 is shown as "50.2%".
        txt.Text = Format(fraction, "0.0%")

        Exit Sub
L0:
        Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Sub

    Private Sub txtHSB_RGB_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtH.Enter, txtS.Enter, txtB.Enter, txtRed.Enter, txtGreen.Enter, txtBlue.Enter
        On Error GoTo L0

        ' Select All
        Dim txt As TextBox = CType(sender, TextBox)
        ' Selecting the text lets typing replace the formatted percentage instead of appending to
        ' it.
        txt.SelectAll()

        Exit Sub
L0:
        Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Sub

    Private Sub txtRGB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRed.Validated, txtGreen.Validated, txtBlue.Validated
        On Error GoTo L0

        ' Accept
        Dim txt As TextBox = CType(sender, TextBox)

        ' Parse out the percentage if it is present
        Dim r As Integer = CInt((Val(txtRed.Text.Replace("%", "")) / 100) * 255)
        Dim g As Integer = CInt((Val(txtGreen.Text.Replace("%", "")) / 100) * 255)
        Dim b As Integer = CInt((Val(txtBlue.Text.Replace("%", "")) / 100) * 255)

        ' Create the color
        Dim c As Color = Color.FromArgb(255, r, g, b)

        ' Update the selected color
        Me.SelectedColor = c

        Exit Sub
L0:
        Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Sub

    Private Sub txtHSB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtH.Validated, txtS.Validated, txtB.Validated
        On Error GoTo L0

        ' Accept
        Dim txt As TextBox = CType(sender, TextBox)

        ' Create a new HsbColor based on the percentages
        Dim h As Single = CSng(Val(txtH.Text.Replace("%", "")) / 100)
        Dim s As Single = CSng(Val(txtS.Text.Replace("%", "")) / 100)
        Dim b As Single = CSng(Val(txtB.Text.Replace("%", "")) / 100)

        Dim hsb As New HsbColor(h, s, b)
        Dim c As Color = hsb.ToRGB()

        ' Update the selected color
        Me.SelectedColor = c

        Exit Sub
L0:
        Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Setting Text here does not raise Validating, so rewriting the boxes does not loop back into
    ''' the Validated handlers.
    ''' </summary>
    Private Sub pnlSelectedColor_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlSelectedColor.BackColorChanged
        On Error GoTo L0

        ' Get the selected color
        Dim cValue As Color = Me.pnlSelectedColor.BackColor
        Dim hsb As HsbColor = HsbColor.FromRGB(cValue)

        ' Set the percentages of the text boxes
        Me.txtRed.Text = Format(cValue.R / 255, "0.0%")
        Me.txtGreen.Text = Format(cValue.G / 255, "0.0%")
        Me.txtBlue.Text = Format(cValue.B / 255, "0.0%")

        Me.txtH.Text = Format(hsb.H, "0.0%")
        Me.txtS.Text = Format(hsb.S, "0.0%")
        Me.txtB.Text = Format(hsb.B, "0.0%")

        Exit Sub
L0:
        Select Case basErrors.HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Sub

#End Region

#End Region

End Class

End Namespace
