' Panel that holds only buttons and lines them up along its bottom edge. The constructor wraps the
' panel's Controls collection in a Buttons object for the designer. It also prepares a
' visual-style renderer for the tab body when visual styles are available. Non-buttons are
' rejected in OnControlAdded. Layout events, visibility changes of buttons and, for centred
' alignment, Resize events all lead to LayoutButtons, which places visible buttons left, centred
' or right with ButtonSpacing between them whenever AutoLayout is on.
Imports System.ComponentModel
Imports Misario.Utility
Imports System.Windows.Forms
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Controls
    Public Class ctlButtonStrip
        Inherits Panel

#Region " Variables "

        ''' <summary>
        ''' Built once over Me.Controls in the constructor; the property is read-only and hidden
        ''' from serialization, so the designer edits this one collection in place.
        ''' </summary>
        Private _Buttons As Buttons
        ''' <summary>
        ''' Right alignment is the default.
        ''' </summary>
        Private _HorizontalAlignment As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Right
        ''' <summary>
        ''' Pixels between neighbouring visible buttons, used by all three alignments; a negative
        ''' value makes buttons overlap.
        ''' </summary>
        Private _ButtonSpacing As Int32 = 5
        Private _AutoLayout As Boolean = True

        ''' <summary>
        ''' True only when the constructor could create the renderer; OnPaintBackground also
        ''' requires UseTheming.
        ''' </summary>
        Private _ThemesEnabled As Boolean = False
        Private _Renderer As System.Windows.Forms.VisualStyles.VisualStyleRenderer
        Private _UseTheming As Boolean = False
        ''' <summary>
        ''' The tab body element supplies the themed background, and it is checked for availability
        ''' both here and on every paint.
        ''' </summary>
        Private _VisualStyleElement As System.Windows.Forms.VisualStyles.VisualStyleElement = System.Windows.Forms.VisualStyles.VisualStyleElement.Tab.Body.Normal

#End Region

#Region " Constructors "

        Public Sub New()
            ' Visual styles are checked only here, so if they were off at construction this
            ' instance never themes, even when UseTheming is set later.
            _Buttons = New Buttons(Me.Controls)

            'Initialize theming if possible
            If Application.RenderWithVisualStyles AndAlso System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsElementDefined(_VisualStyleElement) Then
                _Renderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(_VisualStyleElement)
                _ThemesEnabled = True
            End If
        End Sub

#End Region

#Region " Properties "

        <Category("Behavior")> _
        <Description("Determines if the control will use O/S theming to render.")> _
        Public Property UseTheming() As Boolean
            Get
                Return _UseTheming
            End Get
            Set(ByVal value As Boolean)
                ' Setting this does not invalidate the control, so the change shows at the next
                ' repaint.
                _UseTheming = value
            End Set
        End Property

        <Category("Behavior")> _
        <Description("Determines if the control will automatically layout buttons on the strip.")> _
        <DefaultValue(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property AutoLayout() As Boolean
            Get
                Return _AutoLayout
            End Get
            Set(ByVal value As Boolean)
                If _AutoLayout <> value Then
                    _AutoLayout = value
                    ' Calls the base OnLayout directly, which raises Layout and so reaches
                    ' LayoutButtons; turning AutoLayout off leaves the buttons where they are.
                    MyBase.OnLayout(New LayoutEventArgs(Me, "AutoLayout"))
                End If
            End Set
        End Property

        <Category("Layout")> _
        <Description("The collection of buttons on the strip.")> _
        <EditorAttribute(GetType(CollectionEditor), GetType(Drawing.Design.UITypeEditor))> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Buttons() As Buttons
            Get
                Return _Buttons
            End Get
        End Property

        <Category("Appearance")> _
        <Description("The horizontal alignment of buttons on the strip in AutoLayout mode.")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property HorizontalAlignment() As System.Windows.Forms.HorizontalAlignment
            Get
                Return _HorizontalAlignment
            End Get
            Set(ByVal value As System.Windows.Forms.HorizontalAlignment)
                If _HorizontalAlignment <> value Then
                    _HorizontalAlignment = value
                    ' Relays out at once through the Layout handler.
                    Me.OnLayout(New LayoutEventArgs(Me, "HorizontalAlignment"))
                End If
            End Set
        End Property

        <Category("Layout")> _
        <Description("The distance between each button on the strip in AutoLayout mode.")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ButtonSpacing() As Int32
            Get
                Return _ButtonSpacing
            End Get
            Set(ByVal value As Int32)
                If _ButtonSpacing <> value Then
                    _ButtonSpacing = value
                    ' Same path as HorizontalAlignment: only a real change triggers a layout.
                    Me.OnLayout(New LayoutEventArgs(Me, "ButtonSpacing"))
                End If
            End Set
        End Property

#End Region

#Region " Event Invokers "

        Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

            'If the tab exists and has some transparency in it... then paint it 
            If _ThemesEnabled AndAlso _UseTheming AndAlso Application.RenderWithVisualStyles AndAlso System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsElementDefined(_VisualStyleElement) Then
                ' The themed background is drawn only when all four conditions hold; otherwise the
                ' panel paints its normal background.
                Dim rect As Rectangle = MyBase.ClientRectangle
                _Renderer.DrawBackground(e.Graphics, rect)
            Else
                MyBase.OnPaintBackground(e)
            End If

        End Sub

        Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
            ' Only buttons may stay on the strip; LayoutButtons skips anything else meanwhile.
            If TypeOf e.Control Is Button Then
                ' The handler is removed in OnControlRemoved, so a button moved elsewhere no
                ' longer triggers layouts here.
                AddHandler CType(e.Control, Button).VisibleChanged, AddressOf Button_VisibleChanged
                MyBase.OnControlAdded(e)
            Else
                ' The child is already in the collection here; it is taken out again so the strip
                ' keeps only buttons.
                Me.Controls.Remove(e.Control)
                ' The caller of Controls.Add receives this exception, and because the base
                ' OnControlAdded is skipped, no ControlAdded event is raised for the rejected
                ' child.
                Throw New ArgumentException("This control can only contain Button controls.")
            End If
        End Sub

        Protected Overrides Sub OnControlRemoved(ByVal e As System.Windows.Forms.ControlEventArgs)
            If TypeOf e.Control Is Button Then
                ' The check mirrors OnControlAdded, since only buttons ever got the handler.
                RemoveHandler CType(e.Control, Button).VisibleChanged, AddressOf Button_VisibleChanged
            End If
            MyBase.OnControlRemoved(e)
        End Sub

#End Region

#Region " Events "

        Private Sub ctlButtonPanel_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
            LayoutButtons()
        End Sub

        Private Sub ctlButtonPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
            ' Centred layout sets no Anchor, so buttons are placed again whenever the strip's size
            ' changes.
            If _HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center Then LayoutButtons()
        End Sub

        Private Sub Button_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            LayoutButtons()
        End Sub

#End Region

#Region "Behavior"

        ''' <summary>
        ''' Places visible buttons in the index order of Me.Controls; hidden buttons and non-buttons
        ''' take no space. Each button's Top puts its bottom Padding.Bottom above the strip's bottom
        ''' edge. Nothing happens when AutoLayout is off.
        ''' </summary>
        Private Sub LayoutButtons()
            If _AutoLayout Then
                Dim iLocation As Int32 = 0
                Dim btn As Button

                Select Case _HorizontalAlignment
                    Case System.Windows.Forms.HorizontalAlignment.Center
                        'figure out the total width of the buttons
                        Dim iWidth As Int32 = 0
                        Dim bCounted As Boolean = False

                        ' First pass sums the widths of visible buttons, counting spacing only
                        ' between them: buttons 75 and 90 wide with spacing 5 give 170.
                        For index As Int32 = 0 To MyBase.Controls.Count - 1
                            btn = TryCast(Me.Controls.Item(index), Button)
                            If btn IsNot Nothing AndAlso btn.Visible = True Then
                                iWidth += btn.Width
                                If bCounted Then iWidth += _ButtonSpacing
                                bCounted = True
                            End If
                        Next

                        'reset location based on the width of the buttons
                        iLocation = (MyBase.Width \ 2) - (iWidth \ 2)

                        'Layout the buttons from left to right
                        For index As Int32 = 0 To MyBase.Controls.Count - 1
                            ' With a 300-wide strip and a total of 170, the first button starts at
                            ' 150 - 85 = 65 and the next at 65 + 75 + 5 = 145. Integer division
                            ' drops halves, and Padding is ignored when centring.
                            btn = TryCast(Me.Controls.Item(index), Button)
                            If btn IsNot Nothing AndAlso btn.Visible = True Then
                                btn.Left = iLocation
                                iLocation += (btn.Width + _ButtonSpacing)
                                btn.Top = MyBase.Height - btn.Height - Me.Padding.Bottom
                            End If
                        Next
                    Case System.Windows.Forms.HorizontalAlignment.Left
                        ' Starts at Padding.Left; the Left and Bottom anchor keeps each button's
                        ' offset when the strip resizes.
                        iLocation = Me.Padding.Left

                        'Layout the buttons from left to right
                        For index As Int32 = 0 To MyBase.Controls.Count - 1
                            btn = TryCast(Me.Controls.Item(index), Button)
                            If btn IsNot Nothing AndAlso btn.Visible = True Then
                                btn.Left = iLocation
                                iLocation += (btn.Width + _ButtonSpacing)
                                btn.Top = MyBase.Height - btn.Height - Me.Padding.Bottom
                                btn.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
                            End If
                        Next
                    Case System.Windows.Forms.HorizontalAlignment.Right
                        ' Walks Controls from last to first, so the last button ends at the right
                        ' edge. With width 300, Padding.Right 0, spacing 5 and buttons 75 and 90
                        ' wide, the last goes to Left 210 and the one before it to 130.
                        iLocation = MyBase.Width - Me.Padding.Right

                        'Layout buttons from right to left
                        For index As Int32 = MyBase.Controls.Count - 1 To 0 Step -1
                            btn = TryCast(Me.Controls.Item(index), Button)
                            If btn IsNot Nothing AndAlso btn.Visible = True Then
                                btn.Left = iLocation - btn.Width
                                iLocation = btn.Left - _ButtonSpacing
                                btn.Top = MyBase.Height - btn.Height - Me.Padding.Bottom
                                btn.Anchor = AnchorStyles.Right Or AnchorStyles.Bottom
                            End If
                        Next
                End Select
            End If
        End Sub

#End Region

    End Class
End Namespace
