Imports Misario.Utility
Imports System.Drawing
Imports System.Windows.Forms

Namespace Controls.ControlSizers
    ''' <summary>
    ''' Root of the sizer tree for an attached control. Inside a form it scales on form resize
    ''' events; without a form it scales on its own Layout.
    ''' </summary>
    Public Class TopLevelControlSizer
        Inherits ControlSizer

        Private _Resizing As Boolean
        Private _ResizingBackground As Panel
        Private _ParentForm As Form
        Private _OriginalSize As Size
        Private _PreviousSize As Size

#Region "Event Handlers"

#Region "Control Events"

#Region "Control Layout"

        ''' <summary>
        ''' With a form, layout events are ignored here. Scaling happens at ResizeEnd and on
        ''' maximize or restore, so dragging a border does not rescale on every step.
        ''' </summary>
        Protected Overrides Sub OnControlLayout()

            'if there are no parent forms, then we need to handle layout events
            'for the top level control
            If IsNothing(_ParentForm) Then
                TopLevelResize()
            End If

        End Sub


        Private Sub TopLevelResize()

            'maintain aspect ratio if need be
            If _MaintainAspectRatio Then
                ' The axis with the larger relative change drives, and the other follows the
                ' ratio. For example, previous 400x300 now 500x310 gives deltas 0.25 and 0.033, so
                ' the height becomes 500 / (4/3) = 375.
                Dim widthDelta As Single = System.Math.Abs(CSng(CDbl(_Control.Size.Width) / CDbl(_PreviousSize.Width) - 1))
                Dim heightDelta As Single = System.Math.Abs(CSng(CDbl(_Control.Size.Height) / CDbl(_PreviousSize.Height) - 1))

                If widthDelta < heightDelta Then
                    _Control.Size = New Size(_Control.Size.Height * _AspectRatio, _Control.Size.Height)
                Else
                    _Control.Size = New Size(_Control.Size.Width, _Control.Size.Width / _AspectRatio)
                End If

            End If

            ' Recorded after the aspect adjustment, so the next delta is measured from the size
            ' actually applied.
            _PreviousSize = _Control.Size

            ' Scales from the current size against the original bounds; _PreviousSize only steers
            ' the aspect adjustment.
            ScaleAndResizeChildren()

        End Sub


#End Region

#Region "Form Events"

        ''' <summary>
        ''' While dragging, the children are not rescaled. A stretched snapshot of the client area
        ''' covers them until ResizeEnd.
        ''' </summary>
        Private Sub Form_ResizeBegin(ByVal sender As Object, ByVal e As EventArgs)
            _Resizing = True

            'attach bitmap stretched to the parent control size
            'we do this to avoid the redraw that occurs when resizing a window
            If Not IsNothing(_ParentForm) Then
                'create a new background control if need be
                If IsNothing(_ResizingBackground) Then
                    _ResizingBackground = New Panel()
                End If

                'update background top-level control
                _ResizingBackground.BackgroundImage = Forms.FormsHelpers.ClientAreaToBitmap(_Control)
                ' Stretch makes the snapshot follow the drag, and anchoring on all four sides
                ' makes the panel grow and shrink with the form.
                _ResizingBackground.BackgroundImageLayout = ImageLayout.Stretch
                _ResizingBackground.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

                'set control location and size
                Dim rect As Rectangle = _Control.ClientRectangle
                ' Goes through screen coordinates because the control may be nested inside
                ' containers within the form.
                Dim ptAtControl As Point = _Control.PointToScreen(rect.Location)
                Dim ptControlLocationInForm As Point = _ParentForm.PointToClient(ptAtControl)
                _ResizingBackground.SetBounds(ptControlLocationInForm.X, ptControlLocationInForm.Y, rect.Width, rect.Height)

                'attach it to the form
                _ParentForm.Controls.Add(_ResizingBackground)
                ' Kept on top so the unscaled children stay hidden during the drag.
                _ResizingBackground.BringToFront()
            End If
        End Sub

        Private Sub Form_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs)
            'handle scaling events if a form is used
            If Not IsNothing(_ParentForm) Then
                ' The children are scaled before the snapshot is removed, so the final layout
                ' appears all at once.
                TopLevelResize()

                'detach form background
                _ParentForm.Controls.Remove(_ResizingBackground)
            End If

            _Resizing = False
        End Sub

        ''' <summary>
        ''' Covers the maximize and restore transitions, which rescale here and not through
        ''' ResizeBegin and ResizeEnd.
        ''' </summary>
        Private Sub Form_Resize(ByVal sender As Object, ByVal e As EventArgs)
            Dim oForm As Form = CType(sender, Form)
            ' A Static local in an instance method is kept per sizer instance between calls,
            ' starting at Normal.
            Static iPreviousStatus As FormWindowState = FormWindowState.Normal

            'Rescale when the form is maximized, or when it switches back to normal
            'from the maximized or minimized state
            If oForm.WindowState = FormWindowState.Maximized OrElse _
                ((iPreviousStatus = FormWindowState.Maximized OrElse iPreviousStatus = FormWindowState.Minimized) AndAlso _
                oForm.WindowState = FormWindowState.Normal) Then
                ' Restoring from minimized also rescales; entering the minimized state never does.
                TopLevelResize()
            End If
            iPreviousStatus = oForm.WindowState
        End Sub

#End Region

#End Region

        ''' <summary>
        ''' Unhooks the form handlers so the form stops calling into this sizer, then drops the
        ''' registry entry.
        ''' </summary>
        Private Sub Control_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles _Control.Disposed
            Dim ctl As Control = CType(sender, Control)

            'Unbind form events (if relevant) and remove the top level sizer
            UnbindForm()

            ResizeManager.Detach(ctl)

        End Sub

        ''' <summary>
        ''' Unhooks the form handlers, so a detached control is no longer rescaled with its form.
        ''' </summary>
        Friend Sub UnbindForm()
            If Not IsNothing(_ParentForm) Then
                RemoveHandler _ParentForm.ResizeBegin, AddressOf Form_ResizeBegin
                RemoveHandler _ParentForm.ResizeEnd, AddressOf Form_ResizeEnd
                RemoveHandler _ParentForm.Resize, AddressOf Form_Resize
            End If
        End Sub

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The base constructor builds the child sizer tree before the parent form is looked up.
        ''' </summary>
        Public Sub New(ByVal ctl As Control, ByVal bMaintainAspectRatio As Boolean)

            MyBase.New(ctl, bMaintainAspectRatio)
            Dim ctlParent As Control

            'cache variables - we do this to avoid fetching properties
            'for perofrmance reasons
            _OriginalSize = ctl.Size
            _PreviousSize = _OriginalSize
            ' The base layout path is turned off; the OnControlLayout override decides when to
            ' scale instead.
            _ScaleOnLayout = False    'do not scale on layout since we handle that in this case

            'find the parent form if one exists and bind resize events
            ctlParent = _Control
            ' Stops at the first Form, which may be the control itself, or at Nothing when no
            ' ancestor is a Form.
            Do Until ctlParent Is Nothing
                If TypeOf ctlParent Is Form Then
                    Exit Do
                End If

                ctlParent = ctlParent.Parent
            Loop

            If TypeOf ctlParent Is Form Then
                _ParentForm = CType(ctlParent, Form)
            End If

            'if we have a form, bind resize events to simulate a flicker free resize
            If Not IsNothing(_ParentForm) Then
                AddHandler _ParentForm.ResizeBegin, AddressOf Form_ResizeBegin
                AddHandler _ParentForm.ResizeEnd, AddressOf Form_ResizeEnd
                AddHandler _ParentForm.Resize, AddressOf Form_Resize
            End If

        End Sub

#End Region

    End Class
End Namespace
