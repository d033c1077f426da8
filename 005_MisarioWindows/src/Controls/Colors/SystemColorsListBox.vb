' Fills a list box with the value of every public static Color property of SystemColors, found
' through reflection once when the control is constructed.
Imports System.Drawing
Imports Misario.Utility

Namespace Controls.Colors
    Public Class SystemColorsListBox
        Inherits ColorsListBox

#Region "Constructors"

        Public Sub New()
            MyBase.New()
            On Error GoTo ErrHandler

            'Get properties for the SystemColors class
            Dim alSystemColors As New ArrayList
            Dim oSystemColorsType As Type = GetType(SystemColors)
            ' Only public static members are requested, and the loop then keeps those whose
            ' property type is exactly Color.
            Dim aProperties() As Reflection.PropertyInfo = oSystemColorsType.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            Dim oProperty As Reflection.PropertyInfo

            For Each oProperty In aProperties
                If oProperty.PropertyType.Equals(GetType(Color)) Then
                    ' For a static property the target argument is ignored, so passing the Type
                    ' object works; the value is read as it stands at construction time.
                    alSystemColors.Add(oProperty.GetValue(oSystemColorsType, Nothing))
                End If
            Next
            'Add system colors to the list
            Items.AddRange(alSystemColors.ToArray)

            Exit Sub
ErrHandler:
            ' Retry re-runs the failing statement and Ignore continues after it; any other answer
            ' leaves the Select and the constructor returns.
            Select Case Exceptions.basErrors.HandleError(Err(), True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select
        End Sub

#End Region

    End Class

End Namespace
