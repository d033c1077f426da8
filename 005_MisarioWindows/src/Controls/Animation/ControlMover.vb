' Serves as the base for the movers. SetControl records a control's location, size, anchor, dock
' and parent client area, then frees the control from docking so subclasses can set Location in
' Move. Restore puts the recorded layout back.
Imports System.Windows.Forms
Imports System.Drawing

Namespace Controls.Animation
Public MustInherit Class ControlMover
    Implements IControlMover

#Region " Fields "
    Protected _Control As Control

    Protected _OriginalLocation As New Point
    Protected _OriginalDock As DockStyle

    Protected _OriginalAnchor As AnchorStyles = AnchorStyles.None
    Protected _OriginalSize As New Drawing.Size

    ''' <summary>
    ''' Seeded per instance from a GUID, so movers built in one loop don't move in lockstep.
    ''' </summary>
    Protected _Rnd As New Random(BitConverter.ToInt32(Guid.NewGuid().ToByteArray, 0))

    ''' <summary>
    ''' Captured once in SetControl, so the bounds checks never see a later resize of the parent.
    ''' </summary>
    Protected _ParentClientRectangle As New Rectangle

#End Region


#Region " Properties & Events "
    Public ReadOnly Property Control As Control Implements IControlMover.Control
        Get
            Return _Control
        End Get
    End Property

#End Region

#Region " Methods "
    Public Sub Restore() Implements IControlMover.Restore
        _Control.Location = _OriginalLocation
        If _OriginalSize.Width > 0 AndAlso _OriginalSize.Height > 0 Then
            _Control.Size = _OriginalSize
        End If

        _Control.Anchor = _OriginalAnchor
        ' Dock is set after Anchor because in WinForms setting either one resets the other; this
        ' order lets a recorded dock win.
        _Control.Dock = _OriginalDock
    End Sub

    Public Sub SetControl(ctl As Control) Implements IControlMover.SetControl
        Me._Control = ctl

        Me._OriginalDock = ctl.Dock
        Me._OriginalLocation = ctl.Location
        Me._OriginalAnchor = ctl.Anchor
        Me._OriginalSize = ctl.Size
        If Me._Control.Parent IsNot Nothing Then
            Me._ParentClientRectangle = Me._Control.Parent.ClientRectangle
        End If
        ' Without this step, docking or anchoring layout would override the positions that Move
        ' assigns.
        ctl.Dock = DockStyle.None
        ctl.Anchor = AnchorStyles.Left Or AnchorStyles.Top
    End Sub


    Public MustOverride Function Move() As Boolean Implements IControlMover.Move


#End Region

End Class
End Namespace
