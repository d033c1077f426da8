' Moves a control like a bouncing ball. Each frame adds the velocity to the position, and the
' control reflects off the parent's client edges while losing speed. It slides with floor friction
' and gains gravity every frame until it settles.
Imports System.Drawing

Namespace Controls.Animation
Public Class ControlProjectileMover
    Inherits ControlMover

#Region " Fields "

    ''' <summary>
    ''' Starting velocities are whole values from -20 to 20 pixels per frame on each axis.
    ''' </summary>
    Private _XVelocity As Single = _Rnd.Next(0, 41) - 20
    Private _YVelocity As Single = _Rnd.Next(0, 41) - 20
    Private _XDrag As Single = 1
    Private _YDrag As Single = CSng(0.5)
    Private _Gravity As Single = 7

#End Region


#Region " Properties "

    Public Property XVelocity() As Single
        Get
            Return _XVelocity
        End Get
        Set(value As Single)
            _XVelocity = value
        End Set
    End Property

    Public Property YVelocity() As Single
        Get
            Return _YVelocity
        End Get
        Set(value As Single)
            _YVelocity = value
        End Set
    End Property

    Public Property XDrag() As Single
        Get
            Return _XDrag
        End Get
        Set(value As Single)
            _XDrag = value
        End Set
    End Property

    Public Property YDrag() As Single
        Get
            Return _YDrag
        End Get
        Set(value As Single)
            _YDrag = value
        End Set
    End Property

    Public Property Gravity() As Single
        Get
            Return _Gravity
        End Get
        Set(value As Single)
            _Gravity = value
        End Set
    End Property
#End Region

    Public Overrides Function Move() As Boolean
        Try
            If _Control.Visible Then
                Dim oOffSet As New PointF(_Control.Left + _XVelocity, _Control.Top + _YVelocity)

                ' A bounce clamps the control to the edge, turns the velocity away from it and
                ' takes off drag: hitting the left wall at -12 with XDrag 1 leaves 11.
                If oOffSet.X < _ParentClientRectangle.Left Then
                    oOffSet.X = _ParentClientRectangle.Left
                    If _XVelocity < 0 Then _XVelocity *= -1
                    _XVelocity -= _XDrag
                ElseIf oOffSet.X + _Control.ClientSize.Width > _ParentClientRectangle.Right Then
                    oOffSet.X = _ParentClientRectangle.Right - _Control.ClientSize.Width
                    If _XVelocity > 0 Then _XVelocity *= -1
                    _XVelocity += _XDrag
                End If
                If oOffSet.Y < _ParentClientRectangle.Top Then
                    oOffSet.Y = _ParentClientRectangle.Top
                    If _YVelocity < 0 Then _YVelocity *= -1
                    _YVelocity -= _YDrag
                ElseIf oOffSet.Y + _Control.ClientSize.Height > _ParentClientRectangle.Bottom Then
                    ' Floor contact also slows horizontal motion by XDrag toward zero without
                    ' crossing it, so 0.5 becomes 0 rather than -0.5.
                    oOffSet.Y = _ParentClientRectangle.Bottom - _Control.ClientSize.Height
                    If _YVelocity > 0 Then _YVelocity *= -1
                    _YVelocity += _YDrag

                    'Dragging control against floor
                    If _XVelocity > 0 Then
                        _XVelocity -= _XDrag
                        If _XVelocity < 0 Then _XVelocity = 0
                    ElseIf _XVelocity < 0 Then
                        _XVelocity += _XDrag
                        If _XVelocity > 0 Then _XVelocity = 0
                    End If
                End If

                'apply gravity
                _YVelocity += _Gravity * 1

                ' Speeds under 1 snap to zero so a resting control stops. On the floor, gravity
                ' gives 7, the next bounce turns that into -6.5, gravity brings it to 0.5, and
                ' this sets 0.
                If Math.Abs(_XVelocity) < 1 Then
                    _XVelocity = 0
                End If
                If Math.Abs(_YVelocity) < 1 Then
                    _YVelocity = 0
                End If

                ' Point.Round turns the fractional position into whole pixels. An invisible
                ' control is left alone, and the function then returns False by default.
                _Control.Location = Point.Round(oOffSet)
                Return True
            End If
        Catch
        End Try

    End Function

End Class
End Namespace
