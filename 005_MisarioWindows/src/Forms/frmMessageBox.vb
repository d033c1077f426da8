' Shows a modal message dialog that stands in for the stock message box, and returns which button
' was clicked. The shared MsgBox creates the form, sets Style, then Title, then Text, shows it
' modally and reads Result. During Load the form first grows to its maximum size to fix the layout
' limits. Then CreateButtons, SetMessageSizeAndVisibility, SetOptimumSize and LayoutControls run
' in that order, each reading sizes the previous step set. _OkToClose gates the Closing event, so
' the dialog closes only through a button, or through the close box on styles that include Cancel.
' MessageBoxErrorPublisher reports exceptions through a critical message box with a chosen title.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace Forms
    '''<summary>
    ''' A tiny replica of the VB MsgBox.  frmMessageBox has been written as a replacement
    ''' for the original MessageBox which does not size or format text quite as well.
    ''' </summary>
    Public Class frmMessageBox
        Inherits System.Windows.Forms.Form

        ''' <summary> 
        ''' Define needed Win32 constants 
        ''' </summary>
        Private Const SPI_GETNONCLIENTMETRICS As Integer = 41
        ''' <summary>
        ''' Action codes for SystemParametersInfo: SPI_GETNONCLIENTMETRICS fills a NONCLIENTMETRICS
        ''' block, and SPI_GETSNAPTODEFBUTTON reads the mouse setting that moves the cursor onto
        ''' default buttons.
        ''' </summary>
        Private Const SPI_GETSNAPTODEFBUTTON As Integer = 95
        Private Const SPI_SETSNAPTODEFBUTTON As Integer = 96

        ''' <summary> 
        ''' Define needed Win32 structures 
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
        Private Structure LOGFONT
            ''' <summary>
            ''' Field order and types follow the Win32 LOGFONT layout, so the structure can be
            ''' marshalled inside NONCLIENTMETRICS and passed to Font.FromLogFont. Reordering or
            ''' retyping any field shifts every later offset.
            ''' </summary>
            Dim lfHeight As Integer
            Dim lfWidth As Integer
            Dim lfEscapement As Integer
            Dim lfOrientation As Integer
            Dim lfWeight As Integer
            Dim lfItalic As Byte
            Dim lfUnderline As Byte
            Dim lfStrikeOut As Byte
            Dim lfCharSet As Byte
            Dim lfOutPrecision As Byte
            Dim lfClipPrecision As Byte
            Dim lfQuality As Byte
            Dim lfPitchAndFamily As Byte
            ''' <summary>
            ''' Marshalled as an inline fixed buffer of LF_FACESIZE characters. Under CharSet.Auto
            ''' the characters are wide on Unicode systems, which matches the Auto-declared
            ''' SystemParametersInfo overload that fills it.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=LF_FACESIZE)> Dim lfFaceSize As String
        End Structure

        ''' <summary>
        ''' The MarshalAs attribute above uses this, and VB resolves class constants regardless of
        ''' where they are declared.
        ''' </summary>
        Private Const LF_FACESIZE As Integer = 32

        ' layout constants
        Private Const LEFT_PADDING As Integer = 12
        Private Const RIGHT_PADDING As Integer = 12
        Private Const TOP_PADDING As Integer = 12
        Private Const BOTTOM_PADDING As Integer = 12
        ''' <summary>
        ''' Added around the longest caption's measured text in GetButtonSize, before the 74 x 23
        ''' minimum is enforced.
        ''' </summary>
        Private Const BUTTON_LEFT_PADDING As Integer = 4
        Private Const BUTTON_RIGHT_PADDING As Integer = 4
        Private Const BUTTON_TOP_PADDING As Integer = 4
        Private Const BUTTON_BOTTOM_PADDING As Integer = 4
        Private Const MIN_BUTTON_HEIGHT As Integer = 23
        Private Const MIN_BUTTON_WIDTH As Integer = 74
        ''' <summary>
        ''' ITEM_PADDING separates the message from the button row vertically. ICON_MESSAGE_PADDING
        ''' separates the icon from the message horizontally, and only when the icon has width.
        ''' BUTTON_PADDING is the gap between neighbouring buttons.
        ''' </summary>
        Private Const ITEM_PADDING As Integer = 10
        Private Const ICON_MESSAGE_PADDING As Integer = 15
        Private Const BUTTON_PADDING As Integer = 5

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
        Private Structure NONCLIENTMETRICS
            ''' <summary>
            ''' cbSize must hold Marshal.SizeOf of this structure before the call, as GetCaptionFont
            ''' sets it. The system then fills the remaining fields in exactly this order.
            ''' </summary>
            Dim cbSize As Integer
            Dim iBorderWidth As Integer
            Dim iScrollWidth As Integer
            Dim iScrollHeight As Integer
            Dim iCaptionWidth As Integer
            Dim iCaptionHeight As Integer
            Dim lfCaptionFont As LOGFONT
            Dim iSmCaptionWidth As Integer
            Dim iSmCaptionHeight As Integer
            Dim lfSmCaptionFont As LOGFONT
            Dim iMenuWidth As Integer
            Dim iMenuHeight As Integer
            Dim lfMenuFont As LOGFONT
            Dim lfStatusFont As LOGFONT
            Dim lfMessageFont As LOGFONT
        End Structure

        ''' <summary> 
        ''' Win32 imports
        ''' </summary>
        Private Overloads Declare Auto Function SystemParametersInfo Lib "user32" (ByVal uiAction As Integer, ByVal uiParam As Integer, ByRef ncMetrics As NONCLIENTMETRICS, ByVal fWinIni As Integer) As Boolean

        ''' <summary>
        ''' Integer overload used for yes/no queries; the system writes the setting into the ByRef
        ''' Integer, where non-zero means on.
        ''' </summary>
        Private Overloads Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal uiAction As Integer, ByVal uiParam As Integer, ByRef result As Integer, ByVal fWinIni As Integer) As Boolean

        ''' <summary>
        ''' While this is False, the Closing handler cancels every close. It becomes True when a
        ''' button is clicked, or in CreateButtons for styles with a Cancel button.
        ''' </summary>
        Private _OkToClose As Boolean = False
        ''' <summary>
        ''' Fallback caption computed once in SetupForm; the Title setter reverts to it whenever it
        ''' is given blank text.
        ''' </summary>
        Private _DefaultTitle As String = ""
        ''' <summary>
        ''' Client space inside the paddings while the form is at its maximum size, captured in Load
        ''' before any shrinking. The width serves as the wrap width for text measurement.
        ''' </summary>
        Private _MaxLayoutWidth As Integer
        Private _MaxLayoutHeight As Integer
        ''' <summary>
        ''' Hard limits on the form size: 60% and 90% of the working area. For example, a 1920 x
        ''' 1040 working area gives 1152 x 936.
        ''' </summary>
        Private _MaxWidth As Integer
        Private _MaxHeight As Integer
        Private _Style As MsgBoxStyle = MsgBoxStyle.OkOnly
        Private _Buttons As New ArrayList()
        ''' <summary>
        ''' Stays Cancel if the dialog closes without a button click, such as through the close box
        ''' on styles that allow it.
        ''' </summary>
        Private _Result As MsgBoxResult = MsgBoxResult.Cancel
        ''' <summary>
        ''' Chosen by position in CreateButton. It receives focus on every activation and, if the
        ''' mouse setting is on, the cursor during Load.
        ''' </summary>
        Private _DefaultButton As Button
        Private _SnapToDefaultButton As Boolean = False

        ''' <summary>
        ''' Builds the form's controls, then computes the size limits, the default caption and the
        ''' snap setting. Layout waits for Load, so that Style and Text are set by then.
        ''' </summary>
        Public Sub New()

            MyBase.New()

            InitializeComponent()
            SetupForm()

        End Sub

        ''' <summary>
        ''' Gets the button that was clicked.
        ''' </summary>
        Public ReadOnly Property Result() As MsgBoxResult
            Get
                Return _Result
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the icons and buttons to display.
        ''' </summary>
        Public Property Style() As MsgBoxStyle
            Get
                Return _Style
            End Get
            Set(ByVal Value As MsgBoxStyle)
                _Style = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the content of the caption bar.
        ''' </summary>
        Public Overloads Property Title() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                MyBase.Text = Value
                ' Blank or whitespace-only titles are replaced by the default caption, including
                ' the empty default Title argument of MsgBox.
                If Len(Trim(MyBase.Text)) = 0 Then
                    MyBase.Text = _DefaultTitle
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the text of the message.
        ''' </summary>
        Public Overloads Property Text() As String
            Get
                Return rtbText.Text
            End Get
            Set(ByVal Value As String)
                ' Only a real change raises OnTextChanged, which reapplies right alignment. This
                ' property hides the form's own Text, which Title uses for the caption, and
                ' targets rtbText instead.
                If rtbText.Text <> Value Then
                    rtbText.Text = Value
                    OnTextChanged(New EventArgs())
                End If
            End Set
        End Property

        Private Sub SetupForm()
            ' Errors here are skipped line by line. With no entry assembly or no product
            ' attribute, apa is Nothing, reading apa.Product fails, _DefaultTitle stays empty and
            ' the name-based fallbacks below run.
            On Error Resume Next

            ' set constraints
            _MaxWidth = CInt(SystemInformation.WorkingArea.Width * 0.6)
            _MaxHeight = CInt(SystemInformation.WorkingArea.Height * 0.9)

            ' default windowtext to assembly name
            ' assembly product is more "friendly" than fully-qualified assembly name
            ' if not set, resort to fully-qualified assembly name
            Dim attrib As Attribute
            Dim apa As AssemblyProductAttribute
            ' GetEntryAssembly returns Nothing when the process was not started from a managed
            ' executable. The error is then skipped.
            attrib = Attribute.GetCustomAttribute(System.Reflection.Assembly.GetEntryAssembly(), GetType(AssemblyProductAttribute))
            apa = CType(attrib, AssemblyProductAttribute)
            _DefaultTitle = apa.Product
            If _DefaultTitle Is Nothing Then _DefaultTitle = ""
            If Len(_DefaultTitle) = 0 Then
                ' Takes the simple name, which is the text before the first comma of the full
                ' name; "MyApp, Culture=neutral" gives "MyApp". If this line fails, tokens stays
                ' Nothing and the check below stops it being used.
                Dim tokens() As String = Split(System.Reflection.Assembly.GetEntryAssembly.FullName, ",")
                If Not IsNothing(tokens) AndAlso tokens.Length > 0 Then
                    _DefaultTitle = Trim(tokens(0))
                End If
            End If
            If Len(_DefaultTitle) = 0 Then
                ' Last resort: the assembly holding this form, used when no name came from the
                ' entry assembly.
                Dim tokens() As String = Split(System.Reflection.Assembly.GetExecutingAssembly.FullName, ",")
                If Not IsNothing(tokens) AndAlso tokens.Length > 0 Then
                    _DefaultTitle = Trim(tokens(0))
                End If
            End If
            Title = _DefaultTitle

            '  Whether to snap the cursor to the default button when it is 
            '  displayed, can be turned on or off in the Control Panel 'Mouse' Settings'.  
            '  Here we query to see if this option is turned on
            Dim bTmp As Integer = 0
            ' A False return leaves snapping off; otherwise any non-zero value in bTmp turns it
            ' on.
            If SystemParametersInfo(SPI_GETSNAPTODEFBUTTON, 0, bTmp, 0) Then
                _SnapToDefaultButton = bTmp <> 0
            End If

        End Sub

        ''' <summary>
        ''' Message text and button captions are both measured with the form's font.
        ''' </summary>
        Private Overloads Function MeasureString(ByVal str As String, ByVal maxWidth As Integer) As Drawing.Size
            Return MeasureString(str, maxWidth, MyBase.Font)
        End Function

        ''' <summary>
        ''' Each call uses a short-lived Graphics from this form, so measurements follow its display
        ''' resolution. Fractions are rounded up, so 120.2 x 13.6 becomes 121 x 14 and text is never
        ''' cut off by truncation.
        ''' </summary>
        Private Overloads Function MeasureString(ByVal s As String, ByVal iMaxWidth As Integer, ByVal f As Font) As Drawing.Size
            Dim g As Drawing.Graphics
            g = Me.CreateGraphics()

            ' With a width limit, GDI+ wraps the text at that width and returns the taller wrapped
            ' height.
            Dim measured As Drawing.SizeF = g.MeasureString(s, f, iMaxWidth)
            g.Dispose()

            Return New Drawing.Size(CInt(Math.Ceiling(measured.Width)), CInt(Math.Ceiling(measured.Height)))
        End Function

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            'Set text alignment
            If (_Style And MsgBoxStyle.MsgBoxRight) <> 0 Then
                rtbText.SelectionStart = 0
                rtbText.SelectionLength = rtbText.TextLength
                rtbText.SelectionAlignment = HorizontalAlignment.Right
                rtbText.SelectionLength = 0
            End If
            MyBase.OnTextChanged(e)
        End Sub

        Private Sub SetOptimumSize()
            ' Border sizes are the gap between outer and client size; adding them back turns
            ' client totals into a whole-form Size.
            Dim borderWidth As Integer = Width - ClientSize.Width
            Dim borderHeight As Integer = Height - ClientSize.Height
            Dim buttonWidth As Integer = GetWidthOfAllButtons()
            ' Relies on SetMessageSizeAndVisibility having already sized rtbText; a hidden message
            ' contributes zero width.
            Dim iconMessageWidth As Integer = rtbText.Width + ICON_MESSAGE_PADDING + pbIcon.Width
            Dim captionWidth As Integer = GetCaptionSize.Width

            ' Calc width
            Dim clientWidth As Integer = Math.Max(iconMessageWidth, buttonWidth)
            ' Example: a 300-wide message, a 15 gap and a 32 icon need 347. Two 74 buttons need
            ' 153, so 347 wins. With 12 + 12 padding and an 8-pixel border, the form is 379 wide.
            Dim totalWidth As Integer = LEFT_PADDING + clientWidth + RIGHT_PADDING + borderWidth

            ' Make sure width can at least display max width of buttons and caption
            If totalWidth < captionWidth Then
                ' The caption width already includes the caption buttons and borders, so it
                ' compares directly with the whole form width.
                totalWidth = captionWidth
            End If

            ' calc height
            Dim totalHeight As Integer = TOP_PADDING + Math.Max(rtbText.Height, pbIcon.Height) + ITEM_PADDING + GetButtonSize.Height + BOTTOM_PADDING + borderHeight

            ' check to see if height exceeding maxium allowed height.  If so
            ' provide scrollbar for messagetext
            If totalHeight > _MaxHeight Then
                ' The excess height comes out of the message alone, so the icon and buttons stay
                ' fully visible and rtbText scrolls. Example: a total of 1000 against a 936 limit
                ' takes 64 pixels off the message.
                Me.rtbText.Height -= totalHeight - _MaxHeight
            End If

            ' Set size
            Dim formHeight As Integer = Math.Min(totalHeight, _MaxHeight)
            ' Both dimensions are capped so the form never exceeds the limits from SetupForm.
            Dim formWidth As Integer = Math.Min(totalWidth, _MaxWidth)
            Me.Size = New System.Drawing.Size(formWidth, formHeight)
        End Sub

        Private Function GetWidthOfAllButtons() As Integer
            ' Example: three 74-wide buttons give 3*74 + 2*5 = 232. Every style branch in
            ' CreateButtons adds at least one button, so the gap count is never negative.
            Return (GetButtonSize.Width * _Buttons.Count) + (BUTTON_PADDING * (_Buttons.Count - 1))
        End Function

        Private Function GetCaptionFont() As System.Drawing.Font
            ' Asks Windows for the non-client metrics and builds a Font from the caption LOGFONT.
            ' Returns Nothing on failure so the caller can substitute a font; the caller owns and
            ' disposes the result.
            Dim ncm As NONCLIENTMETRICS
            ncm = New NONCLIENTMETRICS
            ' Retrieve non client metrics
            ncm.cbSize = Marshal.SizeOf(GetType(NONCLIENTMETRICS))
            Try
                If SystemParametersInfo(SPI_GETNONCLIENTMETRICS, ncm.cbSize, ncm, 0) = True Then
                    ' Get original title font first
                    Return System.Drawing.Font.FromLogFont(ncm.lfCaptionFont)
                Else
                    Return Nothing
                End If
            Catch
            End Try

            Return Nothing
        End Function

        Private Function GetCaptionSize() As Drawing.Size
            Dim captionFont As Font = GetCaptionFont()
            If IsNothing(captionFont) Then
                ' Used when the system caption font cannot be obtained, so the caption can still
                ' be measured.
                captionFont = New Font("Tahoma", CType(11, Single))
            End If

            ' Measures the title wrapped to the width left after the caption buttons and two 3D
            ' borders, then adds that chrome back. The result is the form width the full title
            ' needs, bounded by _MaxWidth.
            Dim maxWidth As Integer = _MaxWidth - _
             SystemInformation.CaptionButtonSize.Width - _
             SystemInformation.Border3DSize.Width * 2
            Dim captionSize As System.Drawing.Size = MeasureString(Me.Title, maxWidth, captionFont)
            ' The font belongs to this method, whether it came from GetCaptionFont or the
            ' fallback, so it is released once measured.
            captionFont.Dispose()

            captionSize.Width = captionSize.Width + (SystemInformation.CaptionButtonSize.Width + _
                (SystemInformation.Border3DSize.Width * 2))

            Return captionSize
        End Function

        Private Function GetButtonSize() As Drawing.Size
            ' All buttons share one size, derived from the caption with the most characters.
            Dim longestButtonText As String = GetLongestButtonText()

            Dim textSize As Drawing.Size = MeasureString(longestButtonText, _MaxLayoutWidth)
            Dim paddedSize As New Drawing.Size(textSize.Width + BUTTON_LEFT_PADDING + BUTTON_RIGHT_PADDING, textSize.Height + BUTTON_TOP_PADDING + BUTTON_BOTTOM_PADDING)

            ' Example: a caption measuring 40 x 13 pads to 48 x 21, and both minimums then raise
            ' it to 74 x 23.
            If paddedSize.Width < MIN_BUTTON_WIDTH Then
                paddedSize.Width = MIN_BUTTON_WIDTH
            End If

            If paddedSize.Height < MIN_BUTTON_HEIGHT Then
                paddedSize.Height = MIN_BUTTON_HEIGHT
            End If

            Return paddedSize
        End Function

        ''' <summary>
        ''' Sizes rtbText to fit its wrapped text within the layout width. If the text is blank, it
        ''' hides rtbText at zero size, so SetOptimumSize and LayoutControls treat the message as
        ''' absent.
        ''' </summary>
        Private Sub SetMessageSizeAndVisibility()

            ' hide rtbText if no text
            If IsNothing(rtbText.Text) OrElse rtbText.Text.Trim.Length = 0 Then
                rtbText.Size = System.Drawing.Size.Empty
                rtbText.Visible = False
                Exit Sub
            End If

            ' calc size of displayed text
            Dim iWidth As Integer = _MaxLayoutWidth

            ' when loading bitmaps from resx, discount the bitmap size and padding
            If Not (pbIcon.Size.Width = 0) Then
                ' Reserves the icon column and its gap only when pbIcon currently has width.
                iWidth -= pbIcon.Size.Width + ICON_MESSAGE_PADDING
            End If

            ' Leaves room for a vertical scrollbar, so a later scrollbar does not force the text
            ' to rewrap.
            iWidth -= SystemInformation.VerticalScrollBarWidth

            Dim message As Size = MeasureString(rtbText.Text, iWidth)

            ' adjust text size for scrollbar and border
            message.Width += SystemInformation.VerticalScrollBarWidth
            ' Example: if Height exceeds ClientSize.Height by 4, a 100-high text block becomes 100
            ' + 8 + 20 = 128.
            message.Height += (rtbText.Height - rtbText.ClientSize.Height) * 2 + 20

            rtbText.Size = message
            rtbText.Visible() = True
        End Sub

        ''' <summary>
        ''' Compares character counts, not pixel widths, and the "&amp;" mnemonic marker counts as a
        ''' character. Returns an empty string when no button has text.
        ''' </summary>
        Private Function GetLongestButtonText() As String
            Dim iMaxChars As Integer = 0
            Dim longestButtonText As String = ""
            Dim b As Button

            For Each b In _Buttons
                If Not IsNothing(b.Text) AndAlso b.Text.Length > iMaxChars Then
                    iMaxChars = b.Text.Length
                    longestButtonText = b.Text
                End If
            Next

            Return longestButtonText
        End Function

        ''' <summary>
        ''' Needs the final form size from SetOptimumSize, because the button row is centred on
        ''' ClientSize and anchored to its bottom.
        ''' </summary>
        Private Sub LayoutControls()

            pbIcon.Location = New System.Drawing.Point(LEFT_PADDING, TOP_PADDING)
            ' The icon gap applies only when pbIcon has width. A message shorter than the icon is
            ' pushed down to centre against it: a 32 icon and a 16 message give an offset of 8.
            rtbText.Location = New System.Drawing.Point(LEFT_PADDING + pbIcon.Width + _
                        (ICON_MESSAGE_PADDING * CInt(IIf(pbIcon.Width = 0, 0, 1))), TOP_PADDING _
                            + CInt(IIf(rtbText.Height < pbIcon.Height, (pbIcon.Height - rtbText.Height) \ 2, 0)))

            Dim buttonSize As Drawing.Size = GetButtonSize()
            Dim buttonWidth As Integer = GetWidthOfAllButtons()
            ' Example: client width 356 and buttons 153 give 101.5, which CInt rounds to the even
            ' value 102.
            Dim x As Integer = CInt((ClientSize.Width - buttonWidth) / 2)
            Dim y As Integer = ClientSize.Height - BOTTOM_PADDING - buttonSize.Height
            Dim loc As New System.Drawing.Point(x, y)

            Dim b As Button
            For Each b In _Buttons
                b.Size = buttonSize
                b.Location = loc
                ' Each button starts one button width plus BUTTON_PADDING to the right of the
                ' previous one, in creation order.
                loc.X += buttonSize.Width + BUTTON_PADDING
            Next
        End Sub

        ''' <summary>
        ''' The button goes into _Buttons, which drives sizing and layout order, and into the form's
        ''' controls. Its Tag carries the result returned when it is clicked.
        ''' </summary>
        Private Function CreateButton(ByVal caption As String, ByVal buttonResult As MsgBoxResult) As Button

            Dim b As New Button()

            b.Size = New System.Drawing.Size(MIN_BUTTON_WIDTH, MIN_BUTTON_HEIGHT)
            b.Text = caption
            b.TextAlign = ContentAlignment.MiddleCenter
            b.FlatStyle = FlatStyle.System

            AddHandler b.Click, AddressOf OnButtonClicked
            b.Tag = buttonResult

            _Buttons.Add(b)
            Me.Controls.Add(b)

            ' only first button of Style is default
            If (_Style And MsgBoxStyle.DefaultButton2) <> 0 Then
                ' The default is chosen by position as buttons are created: DefaultButton2 picks
                ' the second, DefaultButton3 the third, otherwise the first. If the style creates
                ' fewer buttons than that, no default is set.
                If _Buttons.Count = 2 Then _DefaultButton = b
            ElseIf (_Style And MsgBoxStyle.DefaultButton3) <> 0 Then
                If _Buttons.Count = 3 Then _DefaultButton = b
            Else
                If _Buttons.Count = 1 Then _DefaultButton = b
            End If

            Return b

        End Function

        ''' <summary>
        ''' Setting _OkToClose first lets the Closing handler allow the close. DialogResult ends
        ''' ShowDialog, while the actual answer is read from Result.
        ''' </summary>
        Private Sub SetResultAndClose(ByVal buttonResult As MsgBoxResult)
            _Result = buttonResult
            _OkToClose = True
            MyBase.DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End Sub

        Private Overloads Sub CreateButtons()

            ' Strips the default-button, icon and option flags so only the button-set value
            ' reaches the Select Case. For example, YesNo Or Question Or DefaultButton2 reduces to
            ' YesNo.
            Dim buttons As MsgBoxStyle = _Style And Not MsgBoxStyle.DefaultButton1 And Not MsgBoxStyle.DefaultButton2 And Not MsgBoxStyle.DefaultButton3

            buttons = buttons And Not MsgBoxStyle.Critical And Not MsgBoxStyle.Exclamation And Not MsgBoxStyle.Information And Not MsgBoxStyle.Question

            Select Case buttons And Not MsgBoxStyle.ApplicationModal And Not MsgBoxStyle.MsgBoxHelp And Not MsgBoxStyle.MsgBoxRight And Not MsgBoxStyle.MsgBoxRtlReading And Not MsgBoxStyle.MsgBoxSetForeground And Not MsgBoxStyle.SystemModal
                Case MsgBoxStyle.AbortRetryIgnore
                    CreateButton("&Abort", MsgBoxResult.Abort)
                    CreateButton("&Retry", MsgBoxResult.Retry)
                    CreateButton("&Ignore", MsgBoxResult.Ignore)
                    ' Styles without Cancel disable the close box through FormsHelpers and leave
                    ' _OkToClose False, so a button click is the only way out. Styles with Cancel
                    ' allow closing, which reports Cancel.
                    FormsHelpers.DisableCloseButton(Me)
                Case MsgBoxStyle.RetryCancel
                    CreateButton("&Retry", MsgBoxResult.Retry)
                    CreateButton("&Cancel", MsgBoxResult.Cancel)
                    _OkToClose = True
                Case MsgBoxStyle.YesNo
                    CreateButton("&Yes", MsgBoxResult.Yes)
                    CreateButton("&No", MsgBoxResult.No)
                    FormsHelpers.DisableCloseButton(Me)
                Case MsgBoxStyle.YesNoCancel
                    CreateButton("&Yes", MsgBoxResult.Yes)
                    CreateButton("&No", MsgBoxResult.No)
                    CreateButton("&Cancel", MsgBoxResult.Cancel)
                    _OkToClose = True
                Case MsgBoxStyle.OkCancel
                    CreateButton("&OK", MsgBoxResult.Ok)
                    CreateButton("&Cancel", MsgBoxResult.Cancel)
                    _OkToClose = True
                Case Else
                    ' OkOnly and any unrecognised combination get a single OK button.
                    CreateButton("&OK", MsgBoxResult.Ok)
                    FormsHelpers.DisableCloseButton(Me)
            End Select
        End Sub

        ''' <summary>
        ''' Pops up a message.  Wrappers a frmMessageBox to hide the odd behavior 
        ''' of the original.Net messagebox.  This ought to be transparent to other
        ''' applications.
        ''' </summary>
        Public Shared Overloads Function MsgBox( _
            ByVal Prompt As String, _
            Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, _
            Optional ByVal Title As String = "", _
            Optional ByVal OwnerForm As Form = Nothing, _
            Optional ByVal TopMost As Boolean = True) As MsgBoxResult

            ' Errors are skipped so the call always returns; if showing fails, Result keeps its
            ' Cancel default.
            On Error Resume Next
            Dim msg As New frmMessageBox()

            ' if minimized then maximize -- we don't want a minimized owner!
            If Not (IsNothing(OwnerForm)) Then
                ' A minimized owner is restored to maximized before the dialog is shown over it.
                If OwnerForm.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                    OwnerForm.WindowState = System.Windows.Forms.FormWindowState.Maximized
                End If
            End If

            msg.TopMost = TopMost

            ' set style and text for msg
            msg.Style = Buttons
            ' Style is assigned before Text so the MsgBoxRight check in OnTextChanged sees it.
            msg.Title = Title
            msg.Text = Prompt

            ' if owner specified, center appplication modally; else center against screen
            If Not (IsNothing(OwnerForm)) Then
                ' ShowDialog blocks until a button or an allowed close ends the dialog.
                msg.ShowDialog(OwnerForm)
            Else
                msg.ShowDialog()
            End If

            ' The result is read before Dispose releases the form.
            Dim msgResult As MsgBoxResult = msg.Result
            msg.Dispose()

            Return (msgResult)
        End Function

        ''' <summary> 
        ''' Snap the cursor to the centre of a button. 
        ''' </summary> 
        Private Sub SnapCursorToControl(ByVal ctl As Control)

            ' Trap errors! -- user can preempt routine by 
            ' shutting down assocciated parent form or application 
            Try
                ' Aims at the horizontal centre and three quarters of the height. A 74 x 23 button
                ' at screen (500, 400) puts the cursor at (537, 415).
                If Not IsNothing(ctl) Then
                    '  Get the co-ordinates of the control
                    Dim pt As Point = ctl.PointToScreen(New Point(0, 0))
                    '  Get the centre of the button
                    pt.X += (ctl.Width \ 2)
                    pt.Y += (ctl.Height \ 4) * 3
                    Cursor.Position = pt
                End If
            Catch
            End Try

        End Sub

        Private Sub OnButtonClicked(ByVal sender As Object, ByVal e As EventArgs)

            Dim b As Button = CType(sender, Button)
            If IsNothing(b) Then Exit Sub
            ' Every button from CreateButton carries a Tag, so only buttons without one are
            ' ignored here.
            If IsNothing(b.Tag) Then Exit Sub

            Dim buttonResult As MsgBoxResult = CType(b.Tag, MsgBoxResult)
            SetResultAndClose(buttonResult)

        End Sub

        Private Sub frmMessageBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

            On Error Resume Next

            ' Starting at the maximum size makes the client area, minus paddings, the largest
            ' layout space; every later step shrinks from there.
            Me.Size = New System.Drawing.Size(_MaxWidth, _MaxHeight)

            ' set contraints within which controls can work for layout
            ' save max widths and heights of display area
            _MaxLayoutWidth = ClientSize.Width - LEFT_PADDING - RIGHT_PADDING
            _MaxLayoutHeight = ClientSize.Height - TOP_PADDING - BOTTOM_PADDING

            ' Buttons must exist before sizing, because SetOptimumSize and LayoutControls measure
            ' them.
            CreateButtons()

            '  Lay out icon and message
            SetMessageSizeAndVisibility()

            '  Now set the form optimally sized according to the message
            SetOptimumSize()

            '  Set all the element sizes and positions
            LayoutControls()

            ' Set visibility and size of picture that displays icon
            Dim iconStyle As MsgBoxStyle = _Style And Not MsgBoxStyle.DefaultButton1 And Not MsgBoxStyle.DefaultButton2 And Not MsgBoxStyle.DefaultButton3
            ' Removing the button-set and option flags leaves only the icon value. For example,
            ' OkCancel Or Exclamation Or MsgBoxRight reduces to Exclamation.
            iconStyle = iconStyle And Not MsgBoxStyle.OkCancel And Not MsgBoxStyle.OkOnly And Not MsgBoxStyle.YesNo And Not MsgBoxStyle.YesNoCancel And Not MsgBoxStyle.RetryCancel And Not MsgBoxStyle.AbortRetryIgnore
            iconStyle = iconStyle And Not MsgBoxStyle.ApplicationModal And Not MsgBoxStyle.MsgBoxHelp And Not MsgBoxStyle.MsgBoxRight And Not MsgBoxStyle.MsgBoxRtlReading And Not MsgBoxStyle.MsgBoxSetForeground And Not MsgBoxStyle.SystemModal
            Select Case iconStyle
                Case MsgBoxStyle.Exclamation
                    pbIcon.Image = Misario.Utility.Graphics.IconFactory.IconToAlphaBitmap(SystemIcons.Exclamation)
                    Misario.Utility.Sound.SoundHelpers.PlaySystemSound(Misario.Utility.Sound.enumSystemSounds.Exclamation, False)
                Case MsgBoxStyle.Critical
                    pbIcon.Image = Misario.Utility.Graphics.IconFactory.IconToAlphaBitmap(SystemIcons.Hand)
                    Misario.Utility.Sound.SoundHelpers.PlaySystemSound(Misario.Utility.Sound.enumSystemSounds.Critical, False)
                Case MsgBoxStyle.Information
                    pbIcon.Image = Misario.Utility.Graphics.IconFactory.IconToAlphaBitmap(SystemIcons.Information)
                    Misario.Utility.Sound.SoundHelpers.PlaySystemSound(Misario.Utility.Sound.enumSystemSounds.Information, False)
                Case MsgBoxStyle.Question
                    pbIcon.Image = Misario.Utility.Graphics.IconFactory.IconToAlphaBitmap(SystemIcons.Question)
                    Misario.Utility.Sound.SoundHelpers.PlaySystemSound(Misario.Utility.Sound.enumSystemSounds.Question, False)
                Case Else
                    ' With no icon flag, no picture is set, but the Information sound still plays.
                    Misario.Utility.Sound.SoundHelpers.PlaySystemSound(Misario.Utility.Sound.enumSystemSounds.Information, False)
            End Select

            FormsHelpers.CenterForm(Me)

            ' The cursor moves only when a default button exists and the user's mouse setting asks
            ' for it.
            If Not (IsNothing(_DefaultButton)) AndAlso _SnapToDefaultButton Then
                '  Snap cursor to default button so that users' fingers are more likely to press the
                '  same button as what your designers intended, even when keyboard is used to press
                '  a predefined button
                SnapCursorToControl(_DefaultButton)
            End If

        End Sub

        Private Sub frmMessageBox_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
            If Not (IsNothing(_DefaultButton)) Then
                ' Runs on every activation, so focus returns to the default button whenever the
                ' dialog regains it.
                _DefaultButton.Focus()
            End If
        End Sub

        Private Sub frmMessageBox_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
            e.Cancel = Not _OkToClose
        End Sub

        Private Sub rtbText_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles rtbText.LinkClicked
            On Error Resume Next

            ' Opens a clicked link in a separate browser process. Embedded quotes are removed
            ' before the link is wrapped in quotes, so it stays one command-line argument.
            Dim psi As New ProcessStartInfo("iexplore.exe")
            psi.WindowStyle = ProcessWindowStyle.Normal
            psi.Arguments = """" & e.LinkText.Replace("""", "") & """"
            Process.Start(psi)
        End Sub

    End Class

    ''' <summary>
    ''' Reports exceptions by showing each one's text in a critical message box through
    ''' FormsHelpers.MsgBox. The dialog title defaults to this class's assembly-qualified name.
    ''' </summary>
    Public Class MessageBoxErrorPublisher
        Inherits Misario.Utility.Exceptions.ExceptionPublisher
        Private _Title As String

        Protected Overrides Sub OnDisplayException(ByVal info As Misario.Utility.Exceptions.ExceptionInfo)
            FormsHelpers.MsgBox(info.ToString, MsgBoxStyle.Critical, _Title, Nothing, True, True)
        End Sub

        Public Sub New()
            ' Title used when no caller type or explicit title is given.
            _Title = GetType(MessageBoxErrorPublisher).AssemblyQualifiedName
        End Sub

        Public Sub New(ByVal callingType As System.Type)
            ' Chains to the parameterless constructor, then replaces the title; callingType must
            ' not be Nothing.
            MyClass.New()
            _Title = callingType.AssemblyQualifiedName
        End Sub

        Public Sub New(ByVal sDialogTitle As String)
            ' Chains to the parameterless constructor, then replaces the title with the given
            ' text.
            MyClass.New()
            _Title = sDialogTitle
        End Sub
    End Class
End Namespace
