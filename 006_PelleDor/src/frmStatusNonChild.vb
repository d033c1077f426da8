' Shows a small top-most status window with a caption and an optional progress bar, driven by the
' shared SetStatusChild, which keeps at most one instance in frmSNC. Each call that shows a
' message closes and disposes the previous window and builds a fresh one. A later call with
' bSetWait False hides and closes it and restores the cursor. The nested StatusCaption label
' paints a themed toolbar-button background with an icon when visual styles are available. When
' the caption reports themes enabled, the form switches to a borderless, docked layout.
Imports Misario.Utility.Graphics
Imports Misario.Utility.Exceptions

Partial Public Class frmStatusNonChild
	Public Sub New()
		MyBase.New()
        InitializeComponent()
		SetupForm()
	End Sub

    Public Property ShowProgress() As Boolean
        Get
            Return pbStatus.Visible
        End Get
        Set(ByVal Value As Boolean)
            pbStatus.Visible = Value
        End Set
    End Property
    Public Property StatusMessage() As String
        Get
            Return lblCaption.Text
        End Get
        Set(ByVal Value As String)
            lblCaption.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' ProgressBar.Value throws ArgumentOutOfRangeException outside Minimum..Maximum, and
    ''' SetStatusChild never changes those bounds.
    ''' </summary>
    Public Property PercentComplete() As Integer
        Get
            Return pbStatus.Value
        End Get
        Set(ByVal Value As Integer)
            pbStatus.Value = Value
        End Set
    End Property

    Private Sub SetupForm()
		
		Try
			' The progress bar docks first, and the caption, brought to the front, fills the space
			' left above it. The border is dropped because the caption draws its own themed
			' background.
			If lblCaption.ThemesEnabled Then
				pbStatus.Dock = DockStyle.Bottom
				lblCaption.Dock = DockStyle.Fill
				lblCaption.BringToFront()
				Me.FormBorderStyle = FormBorderStyle.None
			Else
				Me.FormBorderStyle = FormBorderStyle.FixedDialog
			End If
		Catch ex As Exception
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
		End Try
	End Sub

    ''' <summary>
    ''' Every error is swallowed. Calling with bSetWait False before any window exists fails at Hide
    ''' and leaves the cursor unchanged. lPercentageMax only decides whether the bar is visible; its
    ''' value is never used as a maximum.
    ''' </summary>
    Public Shared Sub SetStatusChild(ByVal bSetWait As Boolean, ByVal sStatusText As String, Optional ByVal lPercentageMax As Single = 0, Optional ByVal bChangePointer As Boolean = True, Optional ByVal lZOrder As Boolean = True)
        Try
            If bSetWait Then

                If bChangePointer Then
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                End If

                ' With text, a new window replaces the old one. With empty text and bSetWait True,
                ' the current window is closed but the wait cursor stays.
                If Len(sStatusText) > 0 Then
                    If Not frmSNC Is Nothing Then
                        frmSNC.Close()
                        frmSNC.Dispose()
                    End If
                    frmSNC = New frmStatusNonChild()

                    frmSNC.StatusMessage = sStatusText
                    If lPercentageMax = 0 Then
                        frmSNC.ShowProgress = False
                    End If
                    Misario.Windows.Forms.FormsHelpers.CenterForm(frmSNC)
                    frmSNC.TopMost = True
                    frmSNC.Show()

                    frmSNC.TopMost = True
                    frmSNC.Show()
                    If lZOrder Then frmSNC.BringToFront()
                    ' Refresh paints at once, so the message appears even if the caller keeps the
                    ' UI thread busy without pumping messages.
                    frmSNC.Refresh()

                Else
                    frmSNC.Close()
                End If
            Else
                frmSNC.Hide()
                frmSNC.Close()
                If bChangePointer Then
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End If
            End If

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' The icon, renderer and theme flag are filled once, by SetupControl from the constructor;
    ''' OnPaint only reads them.
    ''' </summary>
    Private Class StatusCaption
        Inherits Label
        Property ThemesEnabled As Boolean = False
        ''' <summary>
        ''' With a 300x40 client area and a 32x32 icon, ImageRect sits at (6, 4) and TextRect starts
        ''' at x=44 with width 300-32-18=250, ending 6 pixels from the right edge. On Error Resume
        ''' Next skips a failing draw step instead of raising from paint.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            On Error Resume Next
            If _ThemesEnabled Then

                Dim sf As StringFormat
                Dim TextRect As Rectangle
                Dim ImageRect As Rectangle
                Dim Margin As Integer = 6
                Dim Bounds As Rectangle = Me.ClientRectangle

                ImageRect = _
                  New Rectangle(Bounds.Left + Margin, _
                    Bounds.Top + (((Bounds.Height \ 2) - (_Icon.Height \ 2))), _
                    _Icon.Width, _Icon.Height)
                TextRect = _
                  New Rectangle(ImageRect.Right + Margin, _
                    Bounds.Top, _
                    Bounds.Width - ImageRect.Width - (Margin * 3), Bounds.Height)

                sf = New StringFormat


                _Renderer.DrawBackground(e.Graphics, Bounds)
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString(Me.Text, Me.Font, SystemBrushes.WindowText, TextRect, sf)
                sf.Dispose()
                e.Graphics.DrawImage(_Icon, ImageRect)
            Else
                MyBase.OnPaint(e)
            End If

        End Sub
        Private Sub SetupControl()

            On Error GoTo lError

            Dim eState As Windows.Forms.VisualStyles.VisualStyleElement = _
                    Windows.Forms.VisualStyles.VisualStyleElement.ToolBar.Button.Hot

            ' Without visual styles, ThemesEnabled stays False and OnPaint falls back to ordinary
            ' Label painting.
            If Not System.Windows.Forms.Application.RenderWithVisualStyles Then Exit Sub

            ' VisualStyleRenderer's constructor throws for an element the current style does not
            ' define, so the check comes first. ThemesEnabled is set last, after the icon and
            ' renderer are created.
            If Windows.Forms.VisualStyles.VisualStyleRenderer.IsElementDefined(eState) Then
                ' Determine the color depth of the icon.
                _ColorDepth = IconFactory.GetOptimumIconColorDepth()
                ' Get the bitmap. (Bitmap contains alpha)
                _Icon = IconFactory.IconToAlphaBitmap( _
                    IconFactory.GetMultiIconFromResource("normal", _
                    GetType(misario.updates.ctlCustomerInfo)).GetIconBySize(Misario.Utility.Graphics.MultiIcon.enumIconSizes.Medium, _ColorDepth))
                ' Create the visual style renderer.
                _Renderer = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(eState)

                _ThemesEnabled = True

            End If

            Exit Sub
lError:
            ' Retry reruns the failing statement and Ignore continues after it; any other answer
            ' ends setup.
            basErrors.iRet = modMain.HandleError(Err)
            If basErrors.iRet = MsgBoxResult.Retry Then Resume
            If basErrors.iRet = MsgBoxResult.Ignore Then Resume Next
        End Sub
        Private _Icon As Image
        Private _ColorDepth As Windows.Forms.ColorDepth
        Private _Renderer As Windows.Forms.VisualStyles.VisualStyleRenderer

        Public Sub New()
            MyBase.New()
            SetupControl()
        End Sub


    End Class
    ''' <summary>
    ''' Shared by all SetStatusChild calls; after closing, it still refers to the closed window
    ''' until the next call disposes and replaces it.
    ''' </summary>
    Private Shared frmSNC As frmStatusNonChild
End Class
