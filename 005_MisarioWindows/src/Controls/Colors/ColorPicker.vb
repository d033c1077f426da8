Imports Misario.Windows.Controls.ControlSizers

Namespace Controls.Colors
    ''' <summary>
    ''' The tabbed picker of the colour dialog: a palette with the custom colours, the named
    ''' colours and the system colours. A double-click or Enter on a colour confirms it.
    ''' </summary>
    Public Class ColorPicker
        Inherits UserControl

        Public Event ColorSelected As ColorSelectedEventHandler
        Public Event ColorConfirmed(ByVal sender As Object, ByVal e As EventArgs)
        Public Event GroupSelected(ByVal sender As Object, ByVal e As EventArgs)

        Friend WithEvents tabGroups As New TabControl
        Friend WithEvents tpPalette As New TabPage("Palette")
        Friend WithEvents tpNamed As New TabPage("Named")
        Friend WithEvents tpSystem As New TabPage("System")
        Friend WithEvents pickerCustom As New PaletteColorPicker
        Friend WithEvents lbNamed As New NamedColorsListBox
        Friend WithEvents lbSystem As New SystemColorsListBox

        ''' <summary>
        ''' True while the selection is set from code, so that only the user's picks raise
        ''' ColorSelected.
        ''' </summary>
        Private _Setting As Boolean

        Public Sub New()
            Me.SuspendLayout()
            Me.Size = New Size(235, 229)
            tabGroups.Dock = DockStyle.Fill
            tabGroups.TabPages.AddRange(New TabPage() {tpPalette, tpNamed, tpSystem})
            Me.Controls.Add(tabGroups)
            pickerCustom.Dock = DockStyle.Fill
            tpPalette.Controls.Add(pickerCustom)
            ' The lists fill their pages and are scaled with them by ResizeManager; the dialog
            ' rescales them when it loads.
            For Each pair As KeyValuePair(Of TabPage, ListBox) In New KeyValuePair(Of TabPage, ListBox)() { _
                    New KeyValuePair(Of TabPage, ListBox)(tpNamed, lbNamed), New KeyValuePair(Of TabPage, ListBox)(tpSystem, lbSystem)}
                pair.Value.Bounds = New Rectangle(Point.Empty, pair.Key.ClientSize)
                pair.Key.Controls.Add(pair.Value)
                ResizeManager.Attach(pair.Key)
            Next
            Me.ResumeLayout(False)
        End Sub

        Public Property SelectedColorGroup() As enumColorGroup
            Get
                Return CType(tabGroups.SelectedIndex, enumColorGroup)
            End Get
            Set(ByVal value As enumColorGroup)
                tabGroups.SelectedIndex = CInt(value)
            End Set
        End Property

        ''' <summary>
        ''' The colour picked in the shown group; Color.Empty when it has none.
        ''' </summary>
        Public Property SelectedColor() As Color
            Get
                Select Case SelectedColorGroup
                    Case enumColorGroup.Named : Return lbNamed.SelectedColor
                    Case enumColorGroup.System : Return lbSystem.SelectedColor
                    Case Else : Return pickerCustom.SelectedColor
                End Select
            End Get
            Set(ByVal value As Color)
                _Setting = True
                Try
                    Select Case SelectedColorGroup
                        Case enumColorGroup.Named : lbNamed.SelectColor(value)
                        Case enumColorGroup.System : lbSystem.SelectColor(value)
                        Case Else : pickerCustom.SelectedColor = value
                    End Select
                Finally
                    _Setting = False
                End Try
            End Set
        End Property

        Protected Overridable Sub OnColorSelected(ByVal c As Color)
            If Not _Setting Then RaiseEvent ColorSelected(Me, New ColorSelectedEventArgs(c))
        End Sub

        Private Sub pickerCustom_ColorSelected(ByVal sender As Object, ByVal e As ColorSelectedEventArgs) Handles pickerCustom.ColorSelected
            OnColorSelected(e.Color)
        End Sub

        Private Sub List_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbNamed.SelectedIndexChanged, lbSystem.SelectedIndexChanged
            Dim lb As ColorsListBox = CType(sender, ColorsListBox)
            If lb.SelectedIndex >= 0 Then OnColorSelected(lb.SelectedColor)
        End Sub

        Private Sub Picked_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles pickerCustom.DoubleClick, lbNamed.DoubleClick, lbSystem.DoubleClick
            If Not SelectedColor.IsEmpty Then RaiseEvent ColorConfirmed(Me, EventArgs.Empty)
        End Sub

        Private Sub List_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles lbNamed.KeyDown, lbSystem.KeyDown
            If e.KeyCode = Keys.Enter AndAlso Not SelectedColor.IsEmpty Then
                e.Handled = True
                RaiseEvent ColorConfirmed(Me, EventArgs.Empty)
            End If
        End Sub

        Private Sub tabGroups_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tabGroups.SelectedIndexChanged
            RaiseEvent GroupSelected(Me, EventArgs.Empty)
        End Sub

    End Class
End Namespace
