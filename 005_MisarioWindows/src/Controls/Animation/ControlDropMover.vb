' Makes a control fall straight down at a fixed random speed, one step per frame. It stops once
' the next step would leave the parent's client area.
Imports System.Drawing

Namespace Controls.Animation
Public Class ControlDropMover
    Inherits ControlMover

#Region " Fields "
    Private _MoveX As Integer = 0
    ''' <summary>
    ''' Step of 0 to 11 pixels per frame, because Next excludes 12; a step of 0 leaves the control
    ''' still. _Rnd is ready here because base initializers run first.
    ''' </summary>
    Private _MoveY As Integer = _Rnd.Next(0, 12)
#End Region


    Public Overrides Function Move() As Boolean
        Try
            If _Control.Handle = IntPtr.Zero Then

            End If

            If _Control.Visible Then
                Dim oOffSet As New Point(_Control.Left + _MoveX, _Control.Top + _MoveY)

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
End Class
End Namespace
