' Fills a colour list box with every public shared Color property of System.Drawing.Color, ordered
' by hue, then saturation, then brightness. The constructor gathers the values by reflection and
' sorts them with the nested comparer before adding them to Items in one call.
Imports System.Reflection
Imports Misario.Utility.Exceptions

Namespace Controls.Colors
Public Class NamedColorsListBox
    Inherits ColorsListBox

#Region "Nested Types"

    Private Class HsbColorComparer
        Inherits ColorComparer

        Public Overrides Function Compare(ByVal c1 As Color, ByVal c2 As Color) As Integer
            On Error GoTo PROC_ERR

            ' Colours judged equal by ColorsEqual tie at once. Otherwise each later key only
            ' decides when the earlier keys are equal.
            If Misario.Utility.Graphics.GraphicsHelpers.ColorsEqual(c1, c2) Then Return 0

            Dim hue1 As Single = c1.GetHue
            Dim hue2 As Single = c2.GetHue


            If hue1 < hue2 Then
                Return -1
            ElseIf hue1 > hue2 Then
                Return 1
            End If


            Dim sat1 As Single = c1.GetSaturation
            Dim sat2 As Single = c2.GetSaturation


            If sat1 < sat2 Then
                Return -1
            ElseIf sat1 > sat2 Then
                Return 1
            End If


            Dim bri1 As Single = c1.GetBrightness
            Dim bri2 As Single = c2.GetBrightness


            If bri1 < bri2 Then
                Return -1
            ElseIf bri1 > bri2 Then
                Return 1
            Else
                Return 0
            End If


PROC_EXIT:
            Exit Function
PROC_ERR:
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry : Resume
                Case MsgBoxResult.Ignore : Resume Next
            End Select

        End Function


    End Class

#End Region

    Public Sub New()
        On Error GoTo PROC_ERR

        Dim colorList As New ArrayList()

        Dim t As Type = GetType(Color)

        Dim pis() As PropertyInfo = t.GetProperties(BindingFlags.Static Or _
                                    BindingFlags.Public)

        For Each pi As PropertyInfo In pis
            ' Only properties of type Color are kept; the target argument is ignored for shared
            ' properties.
            If pi.PropertyType.Equals(t) Then
                colorList.Add(CType(pi.GetValue(t, Nothing), Color))
            End If
        Next

        ' Greys and white have hue 0 and saturation 0, so they sort ahead of the reds.
        colorList.Sort(New HsbColorComparer())

        Items.AddRange(colorList.ToArray())

PROC_EXIT:
        Exit Sub
PROC_ERR:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select

    End Sub


End Class
End Namespace
