' Base for objects that rescale one control, and through a tree of child sizers its descendants,
' relative to the bounds and font size recorded at construction. The constructor snapshots the
' control and reads its flags from ResizeManager.SizingExceptions. It then builds a sizer for each
' direct child through ResizeManager.GetControlSizer, which recurses down the control tree. Resize
' sets this control's bounds and font from a scale. When ScaleOnLayout is on, a later Layout event
' on the control compares its current size with its original size and passes that scale to each
' child sizer, so scaling moves down one level per layout pass.
Imports Misario.Utility
Imports System.Drawing
Imports System.Windows.Forms

Namespace Controls.ControlSizers
    Public MustInherit Class ControlSizer

        ''' <summary>
        ''' Declared WithEvents so the control's Layout event drives child scaling; the top-level
        ''' subclass also handles its Disposed event.
        ''' </summary>
        Protected WithEvents _Control As Control = Nothing

        ''' <summary>
        ''' Holds one sizer per direct child control, filled in the constructor unless the
        ''' DontResizeChildren flag is set.
        ''' </summary>
        Protected _Sizers As New List(Of ControlSizer)
        Protected _AspectRatio As Single
        ''' <summary>
        ''' Scales are always applied to these construction-time values rather than to the current
        ''' ones, so rounding does not pile up over repeated resizes.
        ''' </summary>
        Protected _OriginalBounds As Rectangle
        Protected _OriginalFontPtSize As Single
        Protected _NewPosition As Point
        Protected _NewSize As Size
        Protected _NewFontPtSize As Single
        ''' <summary>
        ''' When False, Layout events no longer pass scaling to children; the top-level subclass
        ''' turns it off and drives scaling itself.
        ''' </summary>
        Protected _ScaleOnLayout As Boolean = True
        Protected _MaintainAspectRatio As Boolean
        ''' <summary>
        ''' Bit flags read once at construction, so later changes to ResizeManager.SizingExceptions
        ''' are not seen by this sizer.
        ''' </summary>
        Protected _Exceptions As enumSizerException = enumSizerException.None

#Region " Properties "

        Public ReadOnly Property MaintainAspectRatio() As Boolean
            Get
                Return _MaintainAspectRatio
            End Get
        End Property
        Public Property ScaleOnLayout() As Boolean
            Get
                Return _ScaleOnLayout
            End Get
            Set(ByVal value As Boolean)
                _ScaleOnLayout = value
            End Set
        End Property

        Public ReadOnly Property Control() As Control
            Get
                Return _Control
            End Get
        End Property
        Public ReadOnly Property ChildSizers() As List(Of ControlSizer)
            Get
                Return _Sizers
            End Get
        End Property
        Public ReadOnly Property OriginalBounds() As Rectangle
            Get
                Return _OriginalBounds
            End Get
        End Property
        Public ReadOnly Property OriginalFontPtSize() As Single
            Get
                Return _OriginalFontPtSize
            End Get
        End Property
        Public ReadOnly Property NewPosition() As Point
            Get
                Return _NewPosition
            End Get
        End Property
        Public ReadOnly Property NewSize() As Size
            Get
                Return _NewSize
            End Get
        End Property
        Public ReadOnly Property NewFontPtSize() As Single
            Get
                Return _NewFontPtSize
            End Get
        End Property

#End Region

#Region " Event Invokers "
        Protected Overridable Sub OnResize(ByVal scale As PointF)
            'maintain current aspect ratio
            Dim lFactor As Single = IIf(scale.X < scale.Y, scale.X, scale.Y)

            'Initalize new position and size to current
            'position and size
            _NewPosition = _Control.Location
            _NewSize = _Control.Size
            _NewFontPtSize = _Control.Font.SizeInPoints

            'maintain original aspect ratio if need be
            If _MaintainAspectRatio Then
                ' Example: original bounds (10, 20, 100, 40) with scale (2, 1.5) become (15, 30,
                ' 150, 60) when the aspect ratio is kept, and (20, 30, 200, 60) when it is not.
                scale = New PointF(lFactor, lFactor)
            End If

            'Compute new bounds
            Dim rctNewBounds As New Rectangle(_OriginalBounds.X * scale.X, _
                _OriginalBounds.Y * scale.Y, _
                _OriginalBounds.Width * scale.X, _
                _OriginalBounds.Height * scale.Y)

            'process exceptions
            If (_Exceptions And enumSizerException.KeepOriginalSize) = enumSizerException.KeepOriginalSize Then
                ' Keep flags take precedence over DontModify flags. Keep restores the value from
                ' construction, DontModify keeps the control's current value, and otherwise the
                ' scaled value is used.
                _NewSize = _OriginalBounds.Size
            ElseIf (_Exceptions And enumSizerException.DontModifySize) = enumSizerException.DontModifySize Then
                _NewSize = _Control.Size
            Else
                _NewSize = rctNewBounds.Size
            End If

            If (_Exceptions And enumSizerException.KeepOriginalPosition) = enumSizerException.KeepOriginalPosition Then
                _NewPosition = _OriginalBounds.Location
            ElseIf (_Exceptions And enumSizerException.DontModifyPosition) = enumSizerException.DontModifyPosition Then
                _NewPosition = _Control.Location
            Else
                _NewPosition = rctNewBounds.Location
            End If

            If (_Exceptions And enumSizerException.KeepOriginalFontSize) = enumSizerException.KeepOriginalFontSize Then
                _NewFontPtSize = _OriginalFontPtSize
            ElseIf (_Exceptions And enumSizerException.DontModifyFontSize) = enumSizerException.DontModifyFontSize Then
                _NewFontPtSize = _Control.Font.SizeInPoints
            Else
                ' Example: a 9 pt original font with factor 1.5 becomes 13.5 pt.
                _NewFontPtSize = _OriginalFontPtSize * lFactor
            End If

            ' Layout is suspended so the bounds and font changes land together, and ResumeLayout
            ' lays the control out once.
            _Control.SuspendLayout()

            'Resize child control accordingly
            If Not ((_Exceptions And enumSizerException.DontModifyPosition) = enumSizerException.DontModifyPosition And _
                    (_Exceptions And enumSizerException.DontModifySize) = enumSizerException.DontModifySize) Then
                'only resize if proper
                If _NewSize.Width > 0 AndAlso _NewSize.Height > 0 Then
                    ' Bounds stay untouched only when both DontModify flags are set. A size that
                    ' is not positive, such as one from a zero scale passed by a parent with empty
                    ' original bounds, skips SetBounds.
                    _Control.SetBounds(_NewPosition.X, _NewPosition.Y, _NewSize.Width, _NewSize.Height)
                End If
            End If

            'Set the new font if need be
            If _NewFontPtSize > 0 Then
                ' A zero font size, which a zero scale produces, leaves the font unchanged; Font
                ' rejects sizes that are not positive.
                _Control.Font = New Font(_Control.Font.FontFamily, _NewFontPtSize, _Control.Font.Style, GraphicsUnit.Point)
            End If

            _Control.ResumeLayout()

            'Do not resize children controls here - let the OnLayout event manage that
        End Sub

        ''' <summary>
        ''' Reached from the control's Layout handler: a layout of this control rescales its
        ''' children to match its current size.
        ''' </summary>
        Protected Overridable Sub OnControlLayout()
            'determine if the control should resize when the control raises the OnLayout event
            If _ScaleOnLayout Then
                'pass on the layout request to children controls
                ScaleAndResizeChildren()
            End If
        End Sub

        ''' <summary>
        ''' Example: an original width of 200 that is now 300 gives an X factor of 1.5. An original
        ''' dimension of 0 yields a factor of 0 for that axis instead of a division. The same scale
        ''' goes to every direct child sizer.
        ''' </summary>
        Protected Overridable Sub OnScaleAndResizeChildren()
            'pass on the layout request to children controls
            Dim scale As New PointF( _
                IIf(_OriginalBounds.Width > 0, _Control.Width / _OriginalBounds.Width, 0), _
                IIf(_OriginalBounds.Height > 0, _Control.Height / _OriginalBounds.Height, 0))

            For Each Sizer In _Sizers
                ' Setting a child's bounds makes it lay out, which lets its own sizer carry the
                ' scaling one level further down.
                Sizer.Resize(scale)
            Next
        End Sub

#End Region

#Region " API "

        Public Sub Resize(ByVal scale As PointF)
            OnResize(scale)
        End Sub

        Public Sub ScaleAndResizeChildren()
            OnScaleAndResizeChildren()
        End Sub

#End Region

#Region " Event Handlers "

        Private Sub _Control_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles _Control.Layout
            OnControlLayout()
        End Sub

#End Region

#Region " Constructors "

        Public Sub New(ByVal ctl As Control, ByVal bMaintainAspectRatio As Boolean)
            Dim bResizeChildren As Boolean = True

            'cache the control
            _Control = ctl

            'initialize variables
            _OriginalBounds = ctl.Bounds
            _OriginalFontPtSize = ctl.Font.SizeInPoints
            ' Width over height, for example 400x300 gives about 1.33; the top-level subclass uses
            ' it to restore proportions.
            _AspectRatio = ctl.Size.Width / ctl.Size.Height
            _MaintainAspectRatio = bMaintainAspectRatio

            ' Flags must be registered, keyed by control instance, before the sizer is built.
            If ResizeManager.SizingExceptions.ContainsKey(ctl) Then
                _Exceptions = ResizeManager.SizingExceptions(ctl)
            End If

            'resize children controls if need be
            If ((_Exceptions And enumSizerException.DontResizeChildren) = enumSizerException.DontResizeChildren) Then
                bResizeChildren = False
            End If

            If bResizeChildren Then
                ' The loop variable reuses the ctl parameter, so from here on ctl no longer refers
                ' to the constructor's argument.
                For Each ctl In _Control.Controls
                    'add sizer to the collection
                    Dim Sizer As ControlSizer = ResizeManager.GetControlSizer(ctl, bMaintainAspectRatio)
                    ' Children are anchored top-left and undocked so that WinForms anchoring and
                    ' docking do not fight the bounds their sizers set.
                    ctl.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                    ctl.Dock = DockStyle.None

                    'add the sizers to the collection
                    _Sizers.Add(Sizer)
                Next
            End If
        End Sub

#End Region


    End Class

End Namespace
