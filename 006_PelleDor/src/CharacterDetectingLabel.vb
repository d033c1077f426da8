''' <summary>
''' Draws its text word by word without calling the base OnPaint, recording one rectangle per drawn
''' character in _Characters. Lookups scan those rectangles, so they reflect the last paint only and
''' find nothing before the first one. OnClick raises CharacterClicked with the character hit;
''' OnMouseMove and OnMouseLeave set _DrawLocus and repaint so OnPaint can highlight the character
''' under the pointer.
''' </summary>
Public Class CharacterDetectingLabel
    Inherits Label

#Region "CharacterContainer struct "
    ''' <summary>
    ''' Simple structure to hold rectangle and character data
    ''' </summary>
    Public Structure CharacterContainer
        Public Sub New(ByVal chr As Char, ByVal rect As RectangleF)
            [Character] = chr
            [Rectangle] = rect
        End Sub
        Public [Rectangle] As RectangleF
        Public [Character] As Char
        ''' <summary>
        ''' Expects client coordinates; RectangleF.Contains excludes the right and bottom edges, so
        ''' a point on a shared border hits only the right-hand character.
        ''' </summary>
        Public Function [HitTest](ByVal pt As Point) As Boolean
            Return [Rectangle].Contains(pt)
        End Function
    End Structure

#End Region

#Region "Event stuff"
    Public Delegate Sub CharacterClickedEventHandler(ByVal sender As Object, ByVal e As CharacterClickedEventArgs)
    Public Event CharacterClicked As CharacterClickedEventHandler

    ''' <summary>
    ''' Event args that contain the clicked char
    ''' </summary>
    Public Class CharacterClickedEventArgs
        Inherits EventArgs
        Private _Character As Char
        Public ReadOnly Property [Character]() As Char
            Get
                Return _Character
            End Get
        End Property
        Public Sub New(ByVal c As Char)
            _Character = c
        End Sub
    End Class

    ''' <summary>
    ''' Fire the click event
    ''' </summary>
    Protected Overridable Sub OnCharacterClicked(ByVal e As CharacterClickedEventArgs)
        If Not IsNothing(CharacterClickedEvent) Then
            RaiseEvent CharacterClicked(Me, e)
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Cleared and refilled by each OnPaint; Characters returns this same list, so callers see
    ''' those changes.
    ''' </summary>
    Private _Characters As New List(Of CharacterContainer)
    ''' <summary>
    ''' Returns the list of CharacterContainer.  Updated when OnPaint called.
    ''' </summary>
    Public ReadOnly Property Characters() As List(Of CharacterContainer)
        Get
            Return _Characters
        End Get
    End Property

    Private _DrawLocus As Boolean = False

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' Exactly Shift and Control must be held; adding Alt turns the highlight off. Invalidating
        ' on every move lets the highlight follow the pointer.
        If ModifierKeys = (Keys.Shift Or Keys.Control) Then
            _DrawLocus = True
        Else
            _DrawLocus = False
        End If
        Me.Invalidate(False)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        _DrawLocus = False
        Me.Invalidate(False)
    End Sub

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
        ' Converts screen to client coordinates to match the stored rectangles; a miss gives
        ' Chr(0), the Char default, and raises no event.
        Dim chr As Char = GetCharacterAtPoint(Me.PointToClient(MousePosition))
        If chr <> Nothing Then
            OnCharacterClicked(New CharacterClickedEventArgs(chr))
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Any failing statement is skipped and painting continues. Two consecutive spaces yield an
        ' empty word that records no characters but still adds a gap.
        On Error Resume Next
        Dim g As Graphics = e.Graphics
        Dim s As SizeF = g.MeasureString(MyBase.Text, Me.Font, Me.ClientRectangle.Width, StringFormat.GenericTypographic)
        Dim r As New RectangleF(Me.Padding.Left, Me.Padding.Top, s.Width, s.Height)
        '
        ' Split the string into words.  Walk thru the string, keeping
        ' track of each character's bounds.
        '
        Dim sf As SizeF = g.MeasureString("W", Me.Font, Me.ClientRectangle.Width, StringFormat.GenericTypographic)
        ' cache current location
        Dim ptX As Single = r.Left + sf.Width / 4
        Dim ptY As Single = r.Top
        Dim p As Pen = Pens.Blue
        Dim b As Brush = New SolidBrush(Me.ForeColor)

        ' Lines start a quarter of the "W" width past Padding.Left: with Padding.Left 3 and "W" 12
        ' wide, they start at 6.
        Dim xOrig As Single = r.Left + sf.Width / 4

        '
        Me._Characters.Clear()
        ' Only the CR LF pair starts a new line, so a lone LF stays inside a word; empty lines
        ' still advance by one line height.
        For Each line As String In MyBase.Text.Split(New String() {vbCrLf}, StringSplitOptions.None)
            For Each word As String In line.Split(New Char() {" "c})
                s = g.MeasureString(word, Me.Font, Me.ClientRectangle.Width, StringFormat.GenericTypographic)
                ' check for wrapping
                If ptX + s.Width > Me.ClientRectangle.Width Then
                    ' The word moves whole to the next line; words are never split, even when
                    ' wider than the control.
                    ptY += sf.Height
                    ptX = xOrig
                End If
                ' get word bounds + margin
                Dim q As New RectangleF(ptX, ptY, s.Width, s.Height)
                ' Matches the glyphs only in a fixed-pitch font: a four-letter word measured 40
                ' wide gets four 10-wide rectangles.
                Dim dx As Single = q.Width / word.Length ' for fixed fonts only
                g.DrawString(word, Me.Font, b, ptX, ptY, StringFormat.GenericTypographic)
                For Each chr As Char In word
                    q = New RectangleF(ptX, ptY, dx, s.Height)
                    Me._Characters.Add(New CharacterContainer(chr, q))
                    ptX += q.Width
                Next
                ' Spaces get no rectangle; the gap is the "W" width over 2.25, e.g. 12 / 2.25 ≈
                ' 5.3.
                ptX += sf.Width / 2.25F
            Next
            ptY += sf.Height
            ptX = xOrig
        Next
        b.Dispose()
        '
        ' Draw a little locus line connecting the top of the 
        ' character currently under the mouse with it's location.
        '
        If _DrawLocus Then
            ' With no character hit this is a default container, whose empty rectangle makes the
            ' check below skip drawing.
            Dim cc As CharacterContainer = GetCharacterContainerAtPoint(Me.PointToClient(MousePosition))
            Dim rc As Rectangle = Rectangle.Round(cc.Rectangle)
            If Not rc.Equals(Rectangle.Empty) Then
                ' A box (10,20,8,14) grows to (6,18,16,18), then shifts 1 right and 2 up to
                ' (7,16,16,18).
                rc.Inflate(4, 2)
                rc.Offset(1, -2)
                Dim pen As New Pen(Color.FromArgb(100, Color.Black), 2)
                g.DrawLine(pen, rc.Right + 2, rc.Top + 2, rc.Right + 2, rc.Bottom + 2)
                g.DrawLine(pen, rc.Left + 2, rc.Bottom + 2, rc.Right + 2, rc.Bottom + 2)
                pen.Dispose()

                g.FillRectangle(SystemBrushes.Highlight, rc)
                g.DrawRectangle(SystemPens.HotTrack, rc)

                Dim stringFmt As New StringFormat
                Dim fnt As New Font(Me.Font.FontFamily, Me.Font.Size + 2, FontStyle.Bold, Me.Font.Unit)

                stringFmt.LineAlignment = StringAlignment.Center
                stringFmt.Alignment = StringAlignment.Center
                g.DrawString(cc.Character, fnt, SystemBrushes.HighlightText, rc, stringFmt)

                fnt.Dispose()
                stringFmt.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Find the character at the location 
    ''' </summary>
    ''' <remarks>
    ''' Returns Nothing when no character is hit at <paramref name="pt">pt</paramref>
    ''' </remarks>
    Public Function GetCharacterAtPoint(ByVal pt As Point) As Char
        ' The first hit in paint order wins; with no hit the function falls off the end and yields
        ' Chr(0).
        For Each cc As CharacterContainer In Me._Characters
            If cc.HitTest(pt) Then
                Return cc.Character
            End If
        Next
    End Function

    ''' <summary>
    ''' As GetCharacterAtPoint but returns the Rectangle as well.
    ''' </summary>
    Public Function GetCharacterContainerAtPoint(ByVal pt As Point) As CharacterContainer
        For Each cc As CharacterContainer In Me._Characters
            If cc.HitTest(pt) Then
                Return cc
            End If
        Next
    End Function
End Class
