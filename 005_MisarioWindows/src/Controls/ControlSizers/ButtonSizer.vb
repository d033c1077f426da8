' Scales a button's bounds and font like any control and also rescales its image. The constructor
' keeps a clone of the button's image as it was at construction. Each resize builds a thumbnail of
' that clone at the scaled size, puts it on the button and disposes of the thumbnail it replaces.
Imports Misario.Utility
Imports System.Drawing

Namespace Controls.ControlSizers
    Public Class ButtonSizer
        Inherits ControlSizer

        ''' <summary>
        ''' Every thumbnail is made from this clone, so repeated resizes do not compound scaling
        ''' loss.
        ''' </summary>
        Private _Image As Image
        Private _Button As Button
        Private _Thumbnail As Image

        Protected Overrides Sub OnResize(ByVal scale As System.Drawing.PointF)
            MyBase.OnResize(scale)

            'Resize and show button image
            If Not IsNothing(_Image) Then
                Dim oldThumbnail As Image = _Thumbnail
                ' Example: a 32x32 image with scale (1.5, 0.5) gives a 48x16 thumbnail, with the
                ' Single products converted to Integer.
                _Thumbnail = _Image.GetThumbnailImage( _
                    _Image.Width * scale.X, _
                    _Image.Height * scale.Y, _
                    AddressOf GetThumbnailCallback, _
                    IntPtr.Zero)
                _Button.Image = _Thumbnail
                ' The old thumbnail is disposed of only after the button holds the new one.
                If Not IsNothing(oldThumbnail) Then
                    oldThumbnail.Dispose()
                End If
            End If
        End Sub

        Private Function GetThumbnailCallback() As Boolean
            'do nothing with this
        End Function

#Region " Constructors "

        Public Sub New(ByVal btn As Button, ByVal bMaintainAspectRatio As Boolean)
            MyBase.New(btn, bMaintainAspectRatio)

            'cache the control
            _Button = btn

            'Clone image from button if need be
            If Not IsNothing(_Button.Image) Then
                _Image = CType(_Button.Image.Clone(), Image)
            End If
        End Sub

#End Region


    End Class

End Namespace
