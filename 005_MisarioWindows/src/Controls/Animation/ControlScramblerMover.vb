' Jitters a visible control by a random -4 to 4 pixels on each axis every frame. It skips any step
' that would push the control outside the parent client area recorded at SetControl.
Namespace Controls.Animation
Public Class ControlScramblerMover
    Inherits ControlMover

#Region " Methods "
    Public Overrides Function Move() As Boolean
        Try
            If _Control.Visible Then
                Dim iX As Integer = _Rnd.Next(0, 9) - 4
                Dim iY As Integer = _Rnd.Next(0, 9) - 4
                Dim oOffSet As New Drawing.Point(_Control.Left + iX,
                                            _Control.Top + iY)
                ' A skipped step keeps the old location and returns False by default; the next
                ' frame draws a fresh offset.
                If oOffSet.X >= _ParentClientRectangle.Left AndAlso
                    oOffSet.X + _Control.ClientSize.Width < _ParentClientRectangle.Right AndAlso
                    oOffSet.Y >= _ParentClientRectangle.Top AndAlso
                    oOffSet.Y + _Control.ClientSize.Height < _ParentClientRectangle.Bottom Then
                    _Control.Location = oOffSet
                    Return True
                End If
            End If
        Catch
        End Try

    End Function
#End Region

End Class
End Namespace
