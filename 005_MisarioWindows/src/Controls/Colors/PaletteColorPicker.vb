' Draws and runs an 8-by-8 colour grid control: forty-eight fixed palette swatches plus sixteen
' custom slots, held in m_aCells and painted from a cached bitmap, with the current selection
' marked on top. The constructor calls SetupControl, which fills m_cPalette and m_aCells and lays
' out cell bounds. OnResize recomputes those bounds, and RefreshBackBuffer must run again whenever
' bounds or cell colours change. Mouse, arrow keys and the Focused flag on the cells all share one
' selection. Changes made through the mouse, the keys, the colour dialog or a drop raise
' ColorSelected, but setting SelectedColor does not. Custom slots mirror m_aCustomColors by index
' and are edited through a colour dialog (right-click or Space) or by dropping another cell onto
' them.
Option Explicit On
Option Infer Off
Option Strict On
Imports Misario.Utility.Graphics
Imports Misario.Utility.Exceptions
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Namespace Controls.Colors
Partial Public Class PaletteColorPicker

    ''' <summary>
    ''' Matches the Win32 MSG layout field for field, with the POINT member split into two integers,
    ''' so PeekMessage can fill it in place.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> _
    Private Structure MSG
        Public hwnd As IntPtr
        Public message As Integer
        Public wParam As IntPtr
        Public lParam As IntPtr
        Public time As Integer
        Public pt_x As Integer
        Public pt_y As Integer
    End Structure

    ''' <summary>
    ''' Called with remove = 1, which takes each matching message off the thread's queue instead of
    ''' only looking at it.
    ''' </summary>
    Private Declare Auto Function PeekMessage Lib "user32.dll" (<[In](), Out()> ByRef lpMsg As MSG, ByVal hwnd As HandleRef, ByVal msgMin As Integer, ByVal msgMax As Integer, ByVal _
       remove As Integer) As Boolean

    ''' <summary>
    ''' Sixteen entries, one per custom slot, in the order described inside SetupControl. Custom
    ''' cells copy these colours at setup and on RefreshCustomColors, and edits made in the control
    ''' write back into this array.
    ''' </summary>
    Private m_aCustomColors() As Color = { _
        Color.White, Color.White, Color.White, Color.White, _
        Color.White, Color.White, Color.White, Color.White, _
        Color.White, Color.White, Color.White, Color.White, _
        Color.White, Color.White, Color.White, Color.White}

    ''' <summary>
    ''' Holds eight arrays of six colours, indexed by the grid row, and supplies the non-custom
    ''' cells in SetupControl.
    ''' </summary>
    Private m_cPalette As New List(Of Color())

    ''' <summary>
    ''' Gap in pixels around the grid edge and between neighbouring cells, used both in the size
    ''' formula and in the cell positions.
    ''' </summary>
    Private m_iSpacing As Integer = 5
    Private Const ROWS As Integer = 8
    Private Const COLS As Integer = 8

    ''' <summary>
    ''' Holds the borders and fills of every cell. OnPaint copies it unscaled, so it must match the
    ''' current client size and cell colours.
    ''' </summary>
    Private m_pBackBuffer As Bitmap
    Private m_cToolTip As New ToolTip()

    ''' <summary>
    ''' Area around the left-button press point that the pointer must leave before a drag starts.
    ''' Rectangle.Empty means no drag is pending.
    ''' </summary>
    Private m_pDragBox As Rectangle = Rectangle.Empty
    ''' <summary>
    ''' The cell pressed with the left button, which becomes the drag data and which OnDragOver
    ''' refuses as a drop target.
    ''' </summary>
    Private m_pDraggingCell As ColorCell = Nothing

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_CHAR As Integer = &H102
    Private Const WM_SYSCHAR As Integer = &H106
    Private Const WM_SYSKEYDOWN As Integer = &H104
    Private Const WM_SYSKEYUP As Integer = &H105
    Private Const WM_IME_CHAR As Integer = &H286

    ''' <summary>
    ''' Handles key messages here, before normal dialog-key processing, so the arrow keys reach
    ''' OnKeyDown. Returning True for a handled key stops MyBase from acting on it, for example by
    ''' moving focus to another control.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef m As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim e As KeyEventArgs = Nothing
        ' Character messages skip this block and go straight to MyBase. Only key-down and key-up
        ' messages are turned into events here.
        If m.Msg <> WM_CHAR AndAlso m.Msg <> WM_SYSCHAR AndAlso m.Msg <> WM_IME_CHAR Then
            e = New KeyEventArgs(keyData Or Control.ModifierKeys)
            If m.Msg = WM_KEYDOWN OrElse m.Msg = WM_SYSKEYDOWN Then
                Me.OnKeyDown(e)
            ElseIf m.Msg = WM_KEYUP OrElse m.Msg = WM_SYSKEYUP Then
                Me.OnKeyUp(e)
            End If

            ' A suppressed key must not also produce a character, so any WM_CHAR, WM_SYSCHAR or
            ' WM_IME_CHAR already queued for this window is discarded.
            If e.SuppressKeyPress Then
                Me.RemovePendingMessages(WM_CHAR, WM_CHAR)
                Me.RemovePendingMessages(WM_SYSCHAR, WM_SYSCHAR)
                Me.RemovePendingMessages(WM_IME_CHAR, WM_IME_CHAR)
            End If

            ' Unhandled keys fall through to MyBase.ProcessCmdKey so shortcuts and normal
            ' processing still work.
            If e.Handled Then Return e.Handled
        End If

        Return MyBase.ProcessCmdKey(m, keyData)
    End Function

    Protected Overrides Function ProcessKeyEventArgs(ByRef m As System.Windows.Forms.Message) As Boolean
        ' Key-down messages have already been passed to OnKeyDown in ProcessCmdKey.
        If m.Msg = WM_KEYDOWN OrElse m.Msg = WM_SYSKEYDOWN Then Return False
        ' Key-up and character messages still go through the normal path here.
        Return MyBase.ProcessKeyEventArgs(m)
    End Function

    ''' <summary>
    ''' Pulls every queued message in the range msgMin to msgMax for this control's window. The Do
    ''' loop has no body because each PeekMessage call removes one message, and the loop ends when
    ''' none is left. A disposed control is skipped because reading Handle would fail.
    ''' </summary>
    Private Sub RemovePendingMessages(ByVal msgMin As Integer, ByVal msgMax As Integer)
        If Not Me.IsDisposed Then
            Dim msgData As New MSG()
            Dim hwnd As IntPtr = Me.Handle
            Do
            Loop While PeekMessage(msgData, New HandleRef(Me, hwnd), msgMin, msgMax, 1)
        End If
    End Sub

    Public Event ColorSelected As ColorSelectedEventHandler

    ''' <summary>
    ''' Raises ColorSelected with the current SelectedColor, which is Color.Empty when no cell is
    ''' focused.
    ''' </summary>
    Protected Overridable Sub OnColorSelected()
        If ColorSelectedEvent IsNot Nothing Then
            RaiseEvent ColorSelected(Me, New ColorSelectedEventArgs(Me.SelectedColor))
        End If
    End Sub

    ''' <summary>
    ''' One swatch in the grid. Coordinates is fixed at construction as (row, col) into m_aCells,
    ''' while Bounds changes with layout and Color changes for custom slots.
    ''' </summary>
    Private Class ColorCell

        ''' <summary>
        ''' Stays -1 for palette cells, so IsCustom is False. Custom slots get their index into
        ''' m_aCustomColors, from 0 to 15.
        ''' </summary>
        Private m_iCustomIndex As Integer = -1

#Region "Properties"

        Public ReadOnly Property IsCustom() As Boolean
            Get
                Return (m_iCustomIndex > -1)
            End Get
        End Property

        Public Property CustomIndex() As Integer
            Get
                Return m_iCustomIndex
            End Get
            Set(ByVal value As Integer)
                m_iCustomIndex = value
            End Set
        End Property

        Private m_pColor As Color
        Private m_pLocation As Point = Point.Empty
        Private m_pSize As Size = Size.Empty
        ''' <summary>
        ''' X is the outer index into m_aCells and Y the inner one. SetupControl draws X
        ''' horizontally and Y vertically, so Up and Down change Y.
        ''' </summary>
        Private m_pCoordinates As Point = Point.Empty
        Private _Focused As Boolean = False

        Public Property Focused() As Boolean
            Get
                Return _Focused
            End Get
            Set(ByVal value As Boolean)
                _Focused = value
            End Set
        End Property

        Public Property Size() As Size
            Get
                Return m_pSize
            End Get
            Set(ByVal value As System.Drawing.Size)
                m_pSize = value
            End Set
        End Property

        ''' <summary>
        ''' Built from Location and Size on each read. Hit testing, painting and the back buffer all
        ''' use it, so it is only right after SetupControl or OnResize has set both.
        ''' </summary>
        Public Property Bounds() As Rectangle
            Get
                Return New Rectangle(m_pLocation.X, m_pLocation.Y, m_pSize.Width, m_pSize.Height)
            End Get
            Set(ByVal value As Rectangle)
                m_pLocation = value.Location
                m_pSize = value.Size
            End Set
        End Property

        Public ReadOnly Property Coordinates() As Point
            Get
                Return m_pCoordinates
            End Get
        End Property

        Public Property Location() As Point
            Get
                Return m_pLocation
            End Get
            Set(ByVal value As System.Drawing.Point)
                m_pLocation = value
            End Set
        End Property

        Public Property Color() As Color
            Get
                Return m_pColor
            End Get
            Set(ByVal value As System.Drawing.Color)
                m_pColor = value
            End Set
        End Property

#End Region

        Public Sub New(ByVal coords As Point)
            m_pCoordinates = coords
        End Sub

        Public Sub New(ByVal c As Color, ByVal coords As Point)
            m_pColor = c
            m_pCoordinates = coords
        End Sub

    End Class

    ''' <summary>
    ''' Eight outer slots, each Nothing until SetupControl gives it an eight-cell array. Every grid
    ''' loop in this class assumes all 64 cells exist.
    ''' </summary>
    Private m_aCells(7)() As ColorCell

    ''' <summary>
    ''' The getter returns the first focused cell in row-then-column order, or Nothing when none is
    ''' focused.
    ''' </summary>
    Private Property SelectedCell() As ColorCell
        Get
            Dim sel As ColorCell = Nothing
            For row As Integer = 0 To 7
                For col As Integer = 0 To 7
                    If m_aCells(row)(col).Focused = True Then
                        sel = m_aCells(row)(col)
                        Return sel
                    End If
                Next
            Next
            Return sel
        End Get
        Set(ByVal value As ColorCell)
            ' Focuses the cell whose Coordinates match value and clears the rest. Passing Nothing
            ' clears all of them. It only repaints and never raises ColorSelected.
            For row As Integer = 0 To 7
                For col As Integer = 0 To 7
                    If If(value Is Nothing, False, row = value.Coordinates.X AndAlso col = value.Coordinates.Y) Then
                        m_aCells(row)(col).Focused = True
                    Else
                        m_aCells(row)(col).Focused = False
                    End If
                Next
            Next
            Me.Invalidate()
        End Set
    End Property

    Public Property SelectedColor() As Color
        Get
            ' Assigning to the property name sets the getter's return value, so Color.Empty is
            ' returned unless a cell is selected.
            SelectedColor = Color.Empty
            Dim sel As ColorCell = Me.SelectedCell
            If sel IsNot Nothing Then SelectedColor = sel.Color
        End Get
        Set(ByVal value As System.Drawing.Color)

            ' If value already matches the selection, nothing changes, so selecting a colour that
            ' two cells share keeps whichever of them is already focused.
            If GraphicsHelpers.ColorsEqual(value, Me.SelectedColor) Then Return

            ' Scans in row-then-column order and takes the first match. For example, white is
            ' found at (0, 0) before any of the white custom slots. A colour not in the grid
            ' clears the selection.
            Dim cell As ColorCell
            For row As Integer = 0 To 7
                For col As Integer = 0 To 7
                    cell = m_aCells(row)(col)
                    If GraphicsHelpers.ColorsEqual(value, cell.Color) Then
                        Me.SelectedCell = cell
                        Me.Focus()
                        Return
                    End If
                Next
            Next

            'if we got this far, the color wasn't found in our palette
            Me.SelectedCell = Nothing

        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid and from designer code. The getter hands out the field itself,
    ''' so edits to the returned array, or a new array given to the setter, reach the cells only
    ''' after RefreshCustomColors.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property CustomColors() As Color()
        Get
            Return m_aCustomColors
        End Get
        Set(ByVal value As Color())
            m_aCustomColors = value
        End Set
    End Property

    ''' <summary>
    ''' Runs once from the constructor. It must finish before any painting, resizing or input,
    ''' because those walk m_aCells without checks.
    ''' </summary>
    Private Sub SetupControl()

        On Error GoTo HandleError
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.SupportsTransparentBackColor, True)
        Me.Capture = True
        Me.AllowDrop = True

        'setup the base palette as eight rows of six colors in rgb format
        m_cPalette.Add(New Color() { _
            Color.FromArgb(255, 255, 255), Color.FromArgb(224, 224, 224), Color.FromArgb(192, 192, 192), _
            Color.FromArgb(128, 128, 128), Color.FromArgb(64, 64, 64), Color.FromArgb(0, 0, 0)})

        m_cPalette.Add(New Color() { _
            Color.FromArgb(255, 192, 192), Color.FromArgb(255, 128, 128), Color.FromArgb(255, 0, 0), _
            Color.FromArgb(192, 0, 0), Color.FromArgb(128, 0, 0), Color.FromArgb(64, 0, 0)})

        m_cPalette.Add(New Color() { _
            Color.FromArgb(255, 224, 192), Color.FromArgb(255, 192, 128), Color.FromArgb(255, 128, 0), _
            Color.FromArgb(192, 64, 0), Color.FromArgb(128, 64, 0), Color.FromArgb(128, 64, 64)})

        m_cPalette.Add(New Color() { _
            Color.FromArgb(255, 255, 192), Color.FromArgb(255, 255, 128), Color.FromArgb(255, 255, 0), _
            Color.FromArgb(192, 192, 0), Color.FromArgb(128, 128, 0), Color.FromArgb(64, 64, 0)})

        m_cPalette.Add(New Color() { _
            Color.FromArgb(192, 255, 192), Color.FromArgb(128, 255, 128), Color.FromArgb(0, 255, 0), _
            Color.FromArgb(0, 192, 0), Color.FromArgb(0, 128, 0), Color.FromArgb(0, 64, 0)})

        m_cPalette.Add(New Color() { _
            Color.FromArgb(192, 255, 255), Color.FromArgb(128, 255, 255), Color.FromArgb(0, 255, 255), _
            Color.FromArgb(0, 192, 192), Color.FromArgb(0, 128, 128), Color.FromArgb(0, 64, 64)})

        m_cPalette.Add(New Color() { _
            Color.FromArgb(192, 192, 255), Color.FromArgb(128, 128, 255), Color.FromArgb(0, 0, 255), _
            Color.FromArgb(0, 0, 192), Color.FromArgb(0, 0, 128), Color.FromArgb(0, 0, 64)})

        m_cPalette.Add(New Color() { _
            Color.FromArgb(255, 192, 255), Color.FromArgb(255, 128, 255), Color.FromArgb(255, 0, 255), _
            Color.FromArgb(192, 0, 192), Color.FromArgb(128, 0, 128), Color.FromArgb(64, 0, 64)})

        'calculate element dimensions
        Dim cellWidth As Integer = ((Me.Width - m_iSpacing) \ COLS) - m_iSpacing
        ' Splits the client size into eight equal steps and leaves one gap per step. For example,
        ' Width 200 gives ((200 - 5) \ 8) - 5 = 19, and Height 120 gives ((120 - 5) \ 8) - 5 = 9.
        Dim cellHeight As Integer = ((Me.Height - m_iSpacing) \ ROWS) - m_iSpacing

        Dim init As New Point(m_iSpacing, m_iSpacing)

        Dim cellLoc As Point
        Dim customCount As Integer = 0
        For row As Integer = 0 To 7

            ' Each outer slot gets its own eight-cell array before its cells are created.
            Me.m_aCells(row) = New ColorCell(7) {}

            For col As Integer = 0 To 7

                Dim cellColor As Color
                If col <= 5 Then
                    cellColor = m_cPalette(row)(col)
                Else
                    ' Custom slots take m_aCustomColors in outer-then-inner order, so the slot at
                    ' (row, col) holds index row * 2 + (col - 6). For example, (3, 7) is index 7.
                    ' RefreshCustomColors walks the same order and must stay in step with this.
                    cellColor = m_aCustomColors(customCount)
                    customCount += 1
                End If

                Dim cell As New ColorCell(cellColor, New Point(row, col))
                ' customCount has already been incremented for this slot, so the index is one
                ' less. For example, the first custom cell (0, 6) gets 0.
                If col > 5 Then cell.CustomIndex = customCount - 1

                cell.Size = New Size(cellWidth, cellHeight)
                ' The outer index sets the horizontal position and the inner index the vertical
                ' one. Each six-colour palette row is therefore drawn as a vertical strip, and the
                ' custom slots form the bottom two screen rows. With a 19-pixel cell and a 5-pixel
                ' gap, cell (2, 1) sits at (5 + 2 * 24, 5 + 1 * 24) = (53, 29).
                cellLoc = New Point(init.X + (row * (cellWidth + m_iSpacing)), init.Y + (col * (cellHeight + m_iSpacing)))
                cell.Location = cellLoc

                Me.m_aCells(row)(col) = cell

            Next

        Next

        ' Draws the new cells into the cached bitmap so the first paint has content.
        Me.RefreshBackBuffer()
        Exit Sub
HandleError:
        ' HandleError decides the outcome. Retry runs the failing statement again, Ignore resumes
        ' at the next statement, and any other result falls out of the Select and ends the
        ' procedure. Every handler in this class follows this pattern.
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    Public Sub RefreshCustomColors()
        On Error GoTo HandleError

        Dim i As Integer = 0
        ' m_aCustomColors must hold at least 16 entries. A shorter array set through CustomColors
        ' fails on indexing and goes to the error handler.
        For row As Integer = 0 To 7
            For col As Integer = 6 To 7
                Dim cell As ColorCell = m_aCells(row)(col)
                ' An entry with zero alpha is made fully opaque, keeping its RGB, and written back
                ' into the array. For example, ARGB (0, 255, 0, 0) becomes (255, 255, 0, 0), so
                ' the slot shows solid red.
                If Me.m_aCustomColors(i).A = 0 Then Me.m_aCustomColors(i) = Color.FromArgb(255, Me.m_aCustomColors(i).R, Me.m_aCustomColors(i).G, Me.m_aCustomColors(i).B)
                cell.Color = Me.m_aCustomColors(i)
                i = i + 1
            Next
        Next

        ' The cell colours changed, so the cached bitmap is rebuilt before the repaint.
        Me.RefreshBackBuffer()
        Me.Invalidate()
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        On Error GoTo HandleError
        MyBase.OnGotFocus(e)

        Dim cell As ColorCell = Me.SelectedCell
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Updates the custom-slot tooltip and, when the left button is held, starts a drag once the
    ''' pointer leaves the drag box.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error GoTo HandleError
        MyBase.OnMouseMove(e)

        Dim cell As ColorCell = Me.GetCellFromPoint(e.Location)


        ' Static, so it keeps its value between calls. The tooltip text is then set only when the
        ' pointer moves onto or off a custom slot, not on every move.
        Static blnHasTip As Boolean = False

        If cell IsNot Nothing AndAlso cell.IsCustom Then
            If Not blnHasTip Then
                m_cToolTip.SetToolTip(Me, "Right-click to define a custom color for this slot.")
                blnHasTip = True
            End If
        ElseIf blnHasTip Then
            m_cToolTip.SetToolTip(Me, "")
            blnHasTip = False
        End If


        ' Drags start only from a left-button press that OnMouseDown recorded on a cell.
        If e.Button <> MouseButtons.Left OrElse m_pDragBox.Equals(Rectangle.Empty) Then Exit Sub

        ' Moving within the system drag size counts as a click. Leaving the box hands the pressed
        ' cell to DoDragDrop as Copy-only data, which OnDragOver and OnDragDrop expect.
        If Not m_pDragBox.Contains(e.Location) Then
            DoDragDrop(m_pDraggingCell, DragDropEffects.Copy)
        End If
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    Protected Overrides Sub OnMouseHover(ByVal e As System.EventArgs)
        MyBase.OnMouseHover(e)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        On Error GoTo HandleError
        MyBase.OnResize(e)

        ' The same formula as in SetupControl. Very small sizes give non-positive cell sizes, for
        ' example Width 40 gives (35 \ 8) - 5 = -1, and such cells then contain no point.
        Dim cw As Integer = ((Me.Width - m_iSpacing) \ COLS) - m_iSpacing
        Dim ch As Integer = ((Me.Height - m_iSpacing) \ ROWS) - m_iSpacing

        Dim iInit As New Point(m_iSpacing, m_iSpacing)

        For row As Integer = 0 To 7

            For col As Integer = 0 To 7

                Dim cell As ColorCell = m_aCells(row)(col)

                cell.Size = New Size(cw, ch)

                Dim pt As New Point(iInit.X + (row * (cw + m_iSpacing)), iInit.Y + (col * (ch + m_iSpacing)))

                cell.Location = pt

            Next

        Next

        ' New bounds mean the cached bitmap must be redrawn. This happens even when the client
        ' area is empty, in which case RefreshBackBuffer simply returns.
        Me.RefreshBackBuffer()
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Focuses the cell at grid position pt, where X is the outer index and Y the inner one, and
    ''' clears all others.
    ''' </summary>
    Private Sub SetSelectedFromCoords(ByVal pt As Point)
        On Error GoTo HandleError
        For row As Integer = 0 To 7
            For col As Integer = 0 To 7
                If row = pt.X AndAlso col = pt.Y Then
                    m_aCells(row)(col).Focused = True
                Else
                    m_aCells(row)(col).Focused = False
                End If
            Next
        Next

        ' Raises ColorSelected for every move, unlike the SelectedCell setter.
        Me.OnColorSelected()

        Me.Invalidate()
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Arrow keys move the selection one cell and wrap at the edges. Nothing moves when no cell is
    ''' selected.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        On Error GoTo HandleError
        Dim sel As ColorCell = Me.SelectedCell
        If sel IsNot Nothing Then

            Dim coords As Point = sel.Coordinates

            ' Up and Down change the inner index, which is the vertical position on screen.
            If e.KeyCode = Keys.Up Then
                If coords.Y > 0 Then
                    coords.Y -= 1
                Else
                    ' Wraps from the top row to the bottom one. For example, Up at (3, 0) goes to
                    ' (3, 7), which is a custom slot.
                    coords.Y = 7
                End If
                Me.SetSelectedFromCoords(coords)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Down Then
                If coords.Y < 7 Then
                    coords.Y += 1
                Else
                    coords.Y = 0
                End If
                Me.SetSelectedFromCoords(coords)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Left Then
                If coords.X > 0 Then
                    coords.X -= 1
                Else
                    coords.X = 7
                End If
                Me.SetSelectedFromCoords(coords)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Right Then
                If coords.X < 7 Then
                    coords.X += 1
                Else
                    coords.X = 0
                End If
                Me.SetSelectedFromCoords(coords)
                e.Handled = True
            End If

        End If

        ' Also reached for non-arrow keys. For arrows, Handled is already True, so ProcessCmdKey
        ' returns True.
        MyBase.OnKeyDown(e)
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        On Error GoTo HandleError
        ' Space is acted on at key-up and opens the colour dialog only for a selected custom slot.
        If e.KeyCode = Keys.Space Then
            Dim sel As ColorCell = Me.SelectedCell
            If sel IsNot Nothing AndAlso sel.IsCustom Then Me.PickCustomColor()
        End If

        MyBase.OnKeyUp(e)
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Copies the cached swatches, then draws the selection mark live. A selection change therefore
    ''' needs only Invalidate, while a colour change needs RefreshBackBuffer.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
        On Error GoTo HandleError
        Dim g As Graphics = pe.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

        ' If the buffer has not been built, for example for a zero-sized client area, only the
        ' focus mark is drawn.
        If m_pBackBuffer IsNot Nothing Then g.DrawImageUnscaled(m_pBackBuffer, New Point(0, 0))

        Dim cellBounds As Rectangle
        For row As Integer = 0 To 7
            For col As Integer = 0 To 7
                Dim cell As ColorCell = m_aCells(row)(col)

                cellBounds = cell.Bounds

                ' Draws an X across the focused cell, inset by the 3D border, in a colour from
                ' GetContrastingColor so it stays visible on that cell's colour.
                If cell.Focused Then
                    Dim pn As New Pen(GraphicsHelpers.GetContrastingColor(cell.Color), 2.0!)
                    g.DrawLine(pn, cellBounds.Left + SystemInformation.Border3DSize.Width, cellBounds.Top + SystemInformation.Border3DSize.Height, _
                                      cellBounds.Right - SystemInformation.Border3DSize.Width, cellBounds.Bottom - SystemInformation.Border3DSize.Height)
                    g.DrawLine(pn, cellBounds.Left + SystemInformation.Border3DSize.Width, cellBounds.Bottom - SystemInformation.Border3DSize.Height, _
                                      cellBounds.Right - SystemInformation.Border3DSize.Width, cellBounds.Top + SystemInformation.Border3DSize.Height)
                    pn.Dispose()
                End If

            Next
        Next

        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Returns the cell whose bounds contain pt, in client coordinates.
    ''' </summary>
    Private Function GetCellFromPoint(ByVal pt As Point) As ColorCell
        On Error GoTo HandleError
        For row As Integer = 0 To 7
            For col As Integer = 0 To 7
                If m_aCells(row)(col).Bounds.Contains(pt) Then Return m_aCells(row)(col)
            Next
        Next

        ' No cell contains the point, for example in the gap between cells, so the function
        ' returns Nothing.
        Exit Function
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Function

    ''' <summary>
    ''' A point in a gap or outside the grid clears the selection, and ColorSelected is still
    ''' raised, with Color.Empty.
    ''' </summary>
    Private Sub SetSelectedFromPoint(ByVal pt As Point)
        On Error GoTo HandleError
        For row As Integer = 0 To 7
            For col As Integer = 0 To 7
                Dim cell As ColorCell = Me.m_aCells(row)(col)
                If cell.Bounds.Contains(pt) Then
                    cell.Focused = True
                Else
                    cell.Focused = False
                End If
            Next
        Next
        Me.OnColorSelected()
        Me.Invalidate()
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Opens frmColorSwatch preset to the selected cell's colour. Only an OK on a custom slot
    ''' stores the result.
    ''' </summary>
    Private Sub PickCustomColor()
        On Error GoTo HandleError
        Dim ctlUI As New frmColorSwatch

        Dim cell As ColorCell = Me.SelectedCell
        If cell IsNot Nothing Then ctlUI.SelectedColor = cell.Color

        ' A palette cell can open the dialog through this method, but its colour is never replaced
        ' because IsCustom is checked.
        If ctlUI.ShowDialog = DialogResult.OK AndAlso cell IsNot Nothing AndAlso cell.IsCustom Then

            cell.Color = ctlUI.SelectedColor
            ' Keeps m_aCustomColors in step with the cell so CustomColors reports the edit.
            Me.m_aCustomColors(cell.CustomIndex) = cell.Color
            Me.RefreshBackBuffer()

            ' Reselects the cell so the control repaints, then raises ColorSelected with the new
            ' colour.
            Me.SelectedCell = cell
            Me.OnColorSelected()

        End If

        ctlUI.Dispose()
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Copies a dragged cell's colour into the custom slot under the drop point. Drops anywhere
    ''' else leave everything unchanged.
    ''' </summary>
    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        On Error GoTo HandleError

        MyBase.OnDragDrop(drgevent)

        ' Only data stored as a ColorCell, as passed by OnMouseMove, is accepted.
        If Not drgevent.Data.GetDataPresent(GetType(ColorCell)) Then Exit Sub

        ' OnMouseMove starts drags with Copy as the only allowed effect, and that is the case
        ' handled here.
        If drgevent.AllowedEffect = DragDropEffects.Copy Then
            Dim pt As Point = Me.PointToClient(New Point(drgevent.X, drgevent.Y))
            Dim cell As ColorCell = Me.GetCellFromPoint(pt)

            If cell Is Nothing Then Exit Sub

            If cell.IsCustom Then
                ' The colour comes from the drag data, which is the cell passed to DoDragDrop.
                cell.Color = CType(drgevent.Data.GetData(GetType(ColorCell)), ColorCell).Color
                m_aCustomColors(cell.CustomIndex) = cell.Color
                Me.RefreshBackBuffer()
                Me.SelectedCell = cell
                Me.OnColorSelected()
                Me.Invalidate()
                ' Clears the drag state so the next mouse move cannot start another drag from the
                ' old press.
                m_pDraggingCell = Nothing
                m_pDragBox = Rectangle.Empty
                Exit Sub
            End If

        End If
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Shows the Copy cursor only over a custom slot other than the source cell. Palette cells,
    ''' gaps and the source cell show None.
    ''' </summary>
    Protected Overrides Sub OnDragOver(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        On Error GoTo HandleError
        MyBase.OnDragOver(drgevent)

        If drgevent.AllowedEffect = DragDropEffects.Copy AndAlso drgevent.Data.GetDataPresent(GetType(ColorCell)) Then
            Dim pt As Point = Me.PointToClient(New Point(drgevent.X, drgevent.Y))
            Dim cell As ColorCell = Me.GetCellFromPoint(pt)

            ' Dropping a cell on itself would change nothing, so the source cell is refused.
            If cell IsNot Nothing AndAlso cell.IsCustom AndAlso cell IsNot m_pDraggingCell Then
                drgevent.Effect = DragDropEffects.Copy
                Exit Sub
            End If

        End If

        drgevent.Effect = DragDropEffects.None
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error GoTo HandleError
        MyBase.OnMouseUp(e)

        ' OnMouseDown has already selected the cell under the right-click, so SelectedCell here is
        ' that cell, or Nothing if the click was in a gap.
        If e.Button = MouseButtons.Right Then

            Dim cell As ColorCell = Me.SelectedCell
            If cell Is Nothing Then Exit Sub

            If cell.IsCustom Then Me.PickCustomColor()

        End If
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub


    ''' <summary>
    ''' Takes focus so key input reaches the control, selects the cell under the pointer, and
    ''' records a possible drag start.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error GoTo HandleError
        MyBase.OnMouseDown(e)

        Me.Focus()

        If (e.Button = MouseButtons.Right) Or (e.Button = MouseButtons.Left) Then
            ' Uses the current cursor position mapped to client coordinates rather than
            ' e.Location.
            Me.SetSelectedFromPoint(Me.PointToClient(Control.MousePosition))
        End If

        Dim cell As ColorCell = Me.SelectedCell
        ' Only a left press on a cell arms a drag. Any other press clears a leftover drag box and
        ' source.
        If cell IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
            ' The box is centred on the press point. For example, with DragSize 4 by 4 and a press
            ' at (50, 30), it covers (48, 28) to (52, 32).
            m_pDragBox = New Rectangle(e.X - (SystemInformation.DragSize.Width \ 2), e.Y - (SystemInformation.DragSize.Height \ 2), SystemInformation.DragSize.Width, SystemInformation.DragSize.Height)
            m_pDraggingCell = cell
        Else
            m_pDragBox = Rectangle.Empty
            m_pDraggingCell = Nothing
        End If
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the cached bitmap: background, inset borders, cell fills and a divider above the
    ''' custom slots.
    ''' </summary>
    Private Sub RefreshBackBuffer()
        On Error GoTo HandleError
        ' A zero-sized client area cannot back a Bitmap, so the old buffer is left as it is.
        If Me.ClientRectangle.Width <= 0 Then Exit Sub
        If Me.ClientRectangle.Height <= 0 Then Exit Sub

        ' The previous bitmap is released before being replaced, so each rebuild frees the old
        ' one.
        If m_pBackBuffer IsNot Nothing Then m_pBackBuffer.Dispose()
        m_pBackBuffer = Nothing

        m_pBackBuffer = New Bitmap(Me.ClientRectangle.Width, Me.ClientRectangle.Height, Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Drawing.Graphics.FromImage(m_pBackBuffer)

        Dim bg As New SolidBrush(Me.BackColor)
        g.FillRectangle(bg, Me.ClientRectangle)
        bg.Dispose()

        Dim rc As Rectangle
        For row As Integer = 0 To 7

            For col As Integer = 0 To 7

                Dim cell As ColorCell = m_aCells(row)(col)

                rc = cell.Bounds

                ' Draws a 3D inset border of the system border thickness inside each cell's
                ' bounds.
                ControlPaint.DrawBorder(g, rc, SystemColors.Control, SystemInformation.Border3DSize.Width, ButtonBorderStyle.Inset, _
                    SystemColors.Control, SystemInformation.Border3DSize.Height, ButtonBorderStyle.Inset, SystemColors.Control, _
                    SystemInformation.Border3DSize.Width, ButtonBorderStyle.Inset, SystemColors.Control, SystemInformation.Border3DSize.Height, _
                    ButtonBorderStyle.Inset)

                bg = New SolidBrush(cell.Color)
                ' Fills only the area inside the border, so the colour does not cover the inset
                ' edge.
                g.FillRectangle(bg, Rectangle.Inflate(rc, -SystemInformation.Border3DSize.Width, -SystemInformation.Border3DSize.Height))
                bg.Dispose()

            Next

        Next

        ' Three one-pixel lines in light, dark and darkest shades form a groove just above the
        ' custom rows. With spacing 5, they fall at 5, 4 and 3 pixels above the tops of the custom
        ' cells.
        g.DrawLine(SystemPens.ControlLight, m_aCells(0)(6).Bounds.Left, m_aCells(0)(6).Bounds.Top - (m_iSpacing \ 2) - 3, _
                   m_aCells(7)(6).Bounds.Right - SystemInformation.Border3DSize.Width, m_aCells(7)(6).Bounds.Top - (m_iSpacing \ 2) - 3)

        g.DrawLine(SystemPens.ControlDark, m_aCells(0)(6).Bounds.Left, m_aCells(0)(6).Bounds.Top - (m_iSpacing \ 2) - 2, _
                   m_aCells(7)(6).Bounds.Right - SystemInformation.Border3DSize.Width, m_aCells(7)(6).Bounds.Top - (m_iSpacing \ 2) - 2)

        g.DrawLine(SystemPens.ControlDarkDark, m_aCells(0)(6).Bounds.Left, m_aCells(0)(6).Bounds.Top - (m_iSpacing \ 2) - 1, _
                   m_aCells(7)(6).Bounds.Right - SystemInformation.Border3DSize.Width, m_aCells(7)(6).Bounds.Top - (m_iSpacing \ 2) - 1)

        g.Dispose()
        Exit Sub
HandleError:
        Select Case HandleError(Err, True)
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Builds the grid right after the designer code runs. Cell sizes come from the size at that
    ''' point, and later size changes go through OnResize.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must follow InitializeComponent because the layout in SetupControl reads the control's
        ' Width and Height.
        SetupControl()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
End Namespace
