Imports Misario.Utility.IO

Namespace Graphics

    Public Class GraphicsHelpers

        ''' <summary>
        ''' Compares the ARGB values only, so a named and an unnamed colour of the same value match.
        ''' </summary>
        Public Shared Function ColorsEqual(ByVal c1 As Color, ByVal c2 As Color) As Boolean
            Return c1.ToArgb = c2.ToArgb
        End Function

        ''' <summary>
        ''' Mixes two colours; c1 gets the weight alpha (0 to 1) and c2 the rest.
        ''' </summary>
        Public Shared Function BlendColors(ByVal c1 As Color, ByVal c2 As Color, ByVal alpha As Single) As Color
            Dim b As Single = 1 - alpha
            Return Color.FromArgb(CInt(c1.A * alpha + c2.A * b), CInt(c1.R * alpha + c2.R * b), _
                                  CInt(c1.G * alpha + c2.G * b), CInt(c1.B * alpha + c2.B * b))
        End Function

        ''' <summary>
        ''' Black for light colours, white for dark ones.
        ''' </summary>
        Public Shared Function GetContrastingColor(ByVal c As Color) As Color
            If c.R * 299 + c.G * 587 + c.B * 114 >= 128000 Then Return Color.Black
            Return Color.White
        End Function

        ''' <summary>
        ''' An embedded image resource from type's assembly, or Nothing when there is none.
        ''' </summary>
        Public Shared Function GetBitmapResource(ByVal sName As String, Optional ByVal type As Type = Nothing) As Bitmap
            Dim s As System.IO.Stream = IOHelpers.GetResourceStream(sName, type)
            If s Is Nothing Then Return Nothing
            Return New Bitmap(s)
        End Function

    End Class

End Namespace
