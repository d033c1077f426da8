' Provides a Label and a Panel that paint themselves with a Windows visual-style element instead
' of the standard WinForms drawing. Each class keeps three pieces of state: the chosen element, a
' renderer built for it, and a flag that is set once, at construction, when visual styles were
' active and the element was defined. OnPaint uses the renderer only while that flag is set,
' visual styles are still on and the current element is still defined; otherwise it falls back to
' the base control's painting. Changing VisualStyleElement rebuilds the renderer but never sets
' the flag, so a control that could not theme itself when created stays unthemed.
Imports System.Windows.Forms.VisualStyles
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.ComponentModel

Namespace Controls


#Region " Themed Labels "
    ''' --------------------------------------------------------------------------------
    ''' <summary>[ThemedLabel] default class.</summary>
    ''' --------------------------------------------------------------------------------
    Public Class ThemedLabel
        Inherits Label

#Region " Private Variables "
        ''' --------------------------------------------------------------------------------
        ''' <summary>Specifies whether [VisualStyleRenderer] is enabled for the control.</summary>
        ''' --------------------------------------------------------------------------------
        Dim _ThemesEnabled As Boolean = False
        ''' --------------------------------------------------------------------------------
        ''' <summary>[VisualStyleRenderer] instance.</summary>
        ''' --------------------------------------------------------------------------------
        Dim _Renderer As VisualStyleRenderer
        ''' --------------------------------------------------------------------------------
        ''' <summary>Specifies the [VisualStyleElement] that will be used when rendering the control.</summary>
        ''' --------------------------------------------------------------------------------
        Dim _VisualStyleElement As VisualStyleElement = VisualStyleElement.ToolBar.Button.Hot
#End Region
#Region " Hidden Properties "
        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Hides the <c>BackColor</c> property so its value could not be changed by the user.
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        <Browsable(False)> _
        Private Shadows Property BackColor() As System.Drawing.Color
            Get
                ' Forwards straight to the base value; the wrapper only changes what the property
                ' grid shows, so code in this class that uses BackColor still reaches the Label's
                ' own property.
                Return MyBase.BackColor
            End Get
            Set(ByVal value As System.Drawing.Color)
                MyBase.BackColor = value
            End Set
        End Property
        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Hides the <c>AutoSize</c> property so its value could not be changed by the user.
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        <Browsable(False)> _
        Private Shadows Property AutoSize() As Boolean
            Get
                ' Reads and writes go directly to Label.AutoSize; Browsable(False) keeps it out of
                ' the property grid without changing its behavior.
                Return MyBase.AutoSize
            End Get
            Set(ByVal value As Boolean)
                MyBase.AutoSize = value
            End Set
        End Property
#End Region
#Region " Custom Properties "
        ''' --------------------------------------------------------------------------------
        ''' <summary>Specifies the [VisualStyleElement] that will be used when rendering the control.</summary>
        ''' --------------------------------------------------------------------------------
        <Browsable(False)> _
        Property VisualStyleElement() As VisualStyleElement
            Get
                Return _VisualStyleElement
            End Get
            Set(ByVal value As VisualStyleElement)
                ' Equals compares the new element with the current one, so assigning the same
                ' element again skips building another renderer.
                If value.Equals(_VisualStyleElement) = False Then
                    _VisualStyleElement = value
                    ' If visual styles are off or the theme lacks the new element, the old
                    ' renderer is kept while _VisualStyleElement already holds the new value;
                    ' OnPaint then fails its own checks and uses base painting instead of that
                    ' older renderer.
                    If Application.RenderWithVisualStyles = True Then
                        If VisualStyleRenderer.IsElementDefined(_VisualStyleElement) = True Then
                            _Renderer = New VisualStyleRenderer(_VisualStyleElement)
                        End If
                    End If
                End If
            End Set
        End Property
#End Region
#Region " On Paint "
        ''' --------------------------------------------------------------------------------
        ''' <summary>Raises the Paint Event [OnPaint]</summary>
        ''' --------------------------------------------------------------------------------
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            ' All three conditions are rechecked on every paint because visual styles can be
            ' switched off after construction; AndAlso short-circuits, so _Renderer is touched
            ' only when _ThemesEnabled shows SetupControl created it.
            If _ThemesEnabled = True AndAlso _
                Application.RenderWithVisualStyles = True AndAlso _
                VisualStyleRenderer.IsElementDefined(_VisualStyleElement) = True Then
                ' The element's background covers the whole client area, and the text is then
                ' drawn on top inside the padded rectangle.
                _Renderer.DrawBackground(e.Graphics, ClientRectangle)
                Dim _StringFormat As New StringFormat()
                ' Client area shrunk by Padding: a 100x30 client with Padding of 3 on every side
                ' gives Rectangle(3, 3, 94, 24).
                Dim _TextRectangle As New Rectangle( _
                        ClientRectangle.Left + Padding.Left, _
                        ClientRectangle.Top + Padding.Top, _
                        ClientRectangle.Width - (Padding.Left + Padding.Right), _
                        ClientRectangle.Height - (Padding.Top + Padding.Bottom))

                ' Maps the nine ContentAlignment values onto StringFormat, where LineAlignment is
                ' vertical placement and Alignment horizontal, Near meaning top or left and Far
                ' bottom or right; BottomRight, for example, becomes Far and Far.
                Select Case TextAlign
                    Case System.Drawing.ContentAlignment.BottomCenter
                        _StringFormat.LineAlignment = StringAlignment.Far
                        _StringFormat.Alignment = StringAlignment.Center
                    Case System.Drawing.ContentAlignment.BottomLeft
                        _StringFormat.LineAlignment = StringAlignment.Far
                        _StringFormat.Alignment = StringAlignment.Near
                    Case System.Drawing.ContentAlignment.BottomRight
                        _StringFormat.LineAlignment = StringAlignment.Far
                        _StringFormat.Alignment = StringAlignment.Far
                    Case System.Drawing.ContentAlignment.MiddleCenter
                        _StringFormat.LineAlignment = StringAlignment.Center
                        _StringFormat.Alignment = StringAlignment.Center
                    Case System.Drawing.ContentAlignment.MiddleLeft
                        _StringFormat.LineAlignment = StringAlignment.Center
                        _StringFormat.Alignment = StringAlignment.Near
                    Case System.Drawing.ContentAlignment.MiddleRight
                        _StringFormat.LineAlignment = StringAlignment.Center
                        _StringFormat.Alignment = StringAlignment.Far
                    Case System.Drawing.ContentAlignment.TopCenter
                        _StringFormat.LineAlignment = StringAlignment.Near
                        _StringFormat.Alignment = StringAlignment.Center
                    Case System.Drawing.ContentAlignment.TopLeft
                        _StringFormat.LineAlignment = StringAlignment.Near
                        _StringFormat.Alignment = StringAlignment.Near
                    Case System.Drawing.ContentAlignment.TopRight
                        _StringFormat.LineAlignment = StringAlignment.Near
                        _StringFormat.Alignment = StringAlignment.Far
                End Select
                ' Text uses the system WindowText brush, so ForeColor has no effect on the themed
                ' path; drawing into a rectangle lets long text wrap within the padded area.
                e.Graphics.DrawString(Me.Text, Me.Font, SystemBrushes.WindowText, _TextRectangle, _StringFormat)

                ' StringFormat wraps a GDI+ object, so it is released as soon as drawing is
                ' finished instead of waiting for finalization.
                _StringFormat.Dispose()
            Else
                ' Without themed drawing, the standard Label painting runs with its usual
                ' ForeColor and background.
                MyBase.OnPaint(e)
            End If

        End Sub
#End Region
#Region " Private Methods "
        ''' --------------------------------------------------------------------------------
        ''' <summary>Setup the control Themes.</summary>
        ''' --------------------------------------------------------------------------------

        Private Sub SetupControl()
            ' Turned off before theming so the label does not resize itself to fit its text; the
            ' themed background then fills whatever size the control is given.
            Me.AutoSize = False
            ' Renderer and flag are set together only when visual styles are active and the theme
            ' defines the element; otherwise the control paints as a plain Label for its whole
            ' lifetime.
            If Application.RenderWithVisualStyles = True AndAlso _
                VisualStyleRenderer.IsElementDefined(_VisualStyleElement) = True Then
                _Renderer = New VisualStyleRenderer(_VisualStyleElement)
                _ThemesEnabled = True
            End If
        End Sub
#End Region
#Region " Constructor "
        ''' --------------------------------------------------------------------------------
        ''' <summary>Creates a new instance of the control.</summary>
        ''' --------------------------------------------------------------------------------
        Sub New()
            ' Runs during construction, so whether themed drawing is possible is decided once,
            ' from the visual-style state at that moment.
            SetupControl()
        End Sub
#End Region

    End Class
#End Region
#Region " Themedd Panel "
    ''' --------------------------------------------------------------------------------
    ''' <summary>[ThemedPanel] default class.</summary>
    ''' --------------------------------------------------------------------------------
    Public Class ThemedPanel
        Inherits Panel

#Region " Private Variables "
        ''' --------------------------------------------------------------------------------
        ''' <summary>Specifies whether [VisualStyleRenderer] is enabled for the control.</summary>
        ''' --------------------------------------------------------------------------------
        Dim _ThemesEnabled As Boolean = False
        ''' --------------------------------------------------------------------------------
        ''' <summary>[VisualStyleRenderer] instance.</summary>
        ''' --------------------------------------------------------------------------------
        Dim _Renderer As VisualStyleRenderer
        ''' --------------------------------------------------------------------------------
        ''' <summary>Specifies the [VisualStyleElement] that will be used when rendering the control.</summary>
        ''' --------------------------------------------------------------------------------
        Dim _VisualStyleElement As VisualStyleElement = VisualStyleElement.Tab.Body.Normal
#End Region
#Region " Custom Properties "
        ''' --------------------------------------------------------------------------------
        ''' <summary>Specifies the [VisualStyleElement] that will be used when rendering the control.</summary>
        ''' --------------------------------------------------------------------------------
        <Browsable(False)> _
        Property VisualStyleElement() As VisualStyleElement
            Get
                Return _VisualStyleElement
            End Get
            Set(ByVal value As VisualStyleElement)
                ' Same rule as the label: the element is stored even when no renderer can be built
                ' for it, and OnPaint then falls back to base painting.
                If value.Equals(_VisualStyleElement) = False Then
                    _VisualStyleElement = value
                    If Application.RenderWithVisualStyles = True Then
                        If VisualStyleRenderer.IsElementDefined(_VisualStyleElement) = True Then
                            _Renderer = New VisualStyleRenderer(_VisualStyleElement)
                        End If
                    End If
                End If
            End Set
        End Property
#End Region
#Region " On Paint "
        ''' --------------------------------------------------------------------------------
        ''' <summary>Raises the Paint Event [OnPaint]</summary>
        ''' --------------------------------------------------------------------------------
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            ' Same gate as ThemedLabel.OnPaint; when it passes, only the background is drawn, and
            ' child controls, being separate windows, paint themselves on top of it.
            If _ThemesEnabled = True AndAlso _
                Application.RenderWithVisualStyles = True AndAlso _
                VisualStyleRenderer.IsElementDefined(_VisualStyleElement) = True Then
                ' The default Tab body element fills the whole client rectangle.
                _Renderer.DrawBackground(e.Graphics, ClientRectangle)
            Else
                MyBase.OnPaint(e)
            End If

        End Sub
#End Region
#Region " Private Methods "
        ''' --------------------------------------------------------------------------------
        ''' <summary>Setup the control Themes.</summary>
        ''' --------------------------------------------------------------------------------

        Private Sub SetupControl()
            ' Unlike the label, AutoSize is left untouched here; only the renderer and flag are
            ' set, and both only when the element is usable.
            If Application.RenderWithVisualStyles = True AndAlso _
                VisualStyleRenderer.IsElementDefined(_VisualStyleElement) = True Then
                _Renderer = New VisualStyleRenderer(_VisualStyleElement)
                _ThemesEnabled = True
            End If
        End Sub
#End Region
#Region " Constructor "
        ''' --------------------------------------------------------------------------------
        ''' <summary>Creates a new instance of the control.</summary>
        ''' --------------------------------------------------------------------------------
        Sub New()
            ' Fixes at construction time whether this panel can ever use themed drawing.
            SetupControl()
        End Sub
#End Region

    End Class
#End Region

End Namespace
