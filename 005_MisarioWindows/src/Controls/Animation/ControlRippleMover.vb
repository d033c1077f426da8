Imports System.Drawing

Namespace Controls.Animation
Public Class ControlRippleMover
    Inherits ControlMover

#Region " Methods "
    ''' <summary>
    ''' Jitters only vertically, by -4 to 4 px. A step leaving the parent is dropped, and Move
    ''' returns False.
    ''' </summary>
    Public Overrides Function Move() As Boolean
        Try
            If _Control.Visible Then
                Dim iX As Integer = 0
                ' Next excludes its upper bound, so it yields 0 to 8; subtracting 4 maps 0 to -4
                ' and 8 to +4.
                Dim iY As Integer = _Rnd.Next(0, 9) - 4
                Dim oOffSet As New Point(_Control.Left + iX,
                                            _Control.Top + iY)
                ' The right and bottom checks are strict, so with a parent Bottom of 100 and a
                ' client height of 20, a Y of 79 is accepted but 80 is rejected.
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
