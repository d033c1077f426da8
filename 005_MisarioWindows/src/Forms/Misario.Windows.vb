' Windows Forms helpers for common UI chores: balloon tips on edit controls, a skinned taskbar
' notification, column autosizing, selecting and reading list items by value, and a message box
' that can be shown from a worker thread. The tip helpers try the native balloon first and fall
' back to a message box when it cannot be shown. Most list helpers cast every item to ListBoxItem,
' so the lists they touch must hold only ListBoxItem objects. StartLoadList and EndLoadList must
' be called as a pair, because one calls BeginUpdate and the other EndUpdate. ListBoxItem pairs
' the display text with a Value and offers typed readers that fall back to a default when
' conversion fails.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Misario.Utility
Imports Misario.Utility.Exceptions




Namespace Forms

#Region "Class: EditHelpers"
	Public Class EditHelpers

#Region "Public Shared Methods"

		''' <summary>
		''' Focuses the box first so the balloon appears on the active control. Under On Error
		''' Resume Next any failing step is skipped and the next one still runs.
		''' </summary>
		Public Shared Sub ShowEditTip(ByVal targetTextBox As TextBox, ByVal title As String, ByVal text As String, Optional ByVal tipIcon As enumBallonTipIcons = enumBallonTipIcons.None, Optional ByVal SetFocus As Boolean = True)
			On Error Resume Next
			If SetFocus Then
				targetTextBox.Focus()
			End If
			Dim objTip As Utility.Win32.structEDITBALLOONTIP = EditHelpers.GetEditTipStruct(title, text, tipIcon)
			' Everything after Then, including the second If, runs only when the balloon could not
			' be shown. In that case the text appears in a message box and focus is set again
			' afterwards.
			If EditHelpers.ShowEditTip(targetTextBox.Handle, objTip) = False Then MsgBox(text, MsgBoxStyle.OkOnly, title) : If SetFocus Then targetTextBox.Focus()
		End Sub

		''' <summary>
		''' Same flow as the TextBox overload, using the combo box's window handle.
		''' </summary>
		Public Shared Sub ShowEditTip(ByVal targetComboBox As ComboBox, ByVal title As String, ByVal text As String, Optional ByVal tipIcon As enumBallonTipIcons = enumBallonTipIcons.None, Optional ByVal SetFocus As Boolean = True)
			On Error Resume Next
			If SetFocus Then
				targetComboBox.Focus()
			End If
			Dim objTip As Utility.Win32.structEDITBALLOONTIP = EditHelpers.GetEditTipStruct(title, text, tipIcon)
			If EditHelpers.ShowEditTip(targetComboBox.Handle, objTip) = False Then MsgBox(text, MsgBoxStyle.OkOnly, title) : If SetFocus Then targetComboBox.Focus()
		End Sub


#End Region

#Region "Private Shared Methods"

		Private Shared Function ShowEditTip(ByVal hwnd As IntPtr, ByVal objTip As Utility.Win32.structEDITBALLOONTIP) As Boolean
			On Error Resume Next
			' AndAlso binds tighter than Or, so this reads (5 and minor ≥ 1) or above 5. For
			' version 5.0 the block is skipped and the function ends without a Return, giving
			' False, which makes the callers use their message box. For 6.1 the message is sent
			' and True is returned.
			If Environment.OSVersion.Version.Major = 5 AndAlso Environment.OSVersion.Version.Minor >= 1 Or Environment.OSVersion.Version.Major > 5 Then
				Utility.Win32.Unmanaged.SendMessage(hwnd, Utility.Win32.Unmanaged.EM_SHOWBALLOONTIP, IntPtr.Zero, objTip)
				' Plays a system sound that matches the icon. Blank and None both use the Question
				' sound.
				Select Case objTip.ttiIcon
					Case Windows.Forms.enumBallonTipIcons.Blank
						Sound.SoundHelpers.PlaySystemSound(Utility.Sound.enumSystemSounds.Question, False)
					Case Windows.Forms.enumBallonTipIcons.Critical
						Sound.SoundHelpers.PlaySystemSound(Utility.Sound.enumSystemSounds.Critical, False)
					Case Windows.Forms.enumBallonTipIcons.Exclamation
						Sound.SoundHelpers.PlaySystemSound(Utility.Sound.enumSystemSounds.Exclamation, False)
					Case Windows.Forms.enumBallonTipIcons.Info
						Sound.SoundHelpers.PlaySystemSound(Utility.Sound.enumSystemSounds.Information, False)
					Case Windows.Forms.enumBallonTipIcons.None
						Sound.SoundHelpers.PlaySystemSound(Utility.Sound.enumSystemSounds.Question, False)
				End Select
				Return True
			End If
		End Function

		''' <summary>
		''' Builds the structure sent with the balloon message. cbStruct carries the marshalled size
		''' of the structure, which the edit control reads to check the layout it was given.
		''' </summary>
		Private Shared Function GetEditTipStruct(ByVal title As String, ByVal text As String, Optional ByVal tipIcon As enumBallonTipIcons = enumBallonTipIcons.None) As Utility.Win32.structEDITBALLOONTIP
			On Error Resume Next
			Dim u As New Utility.Win32.structEDITBALLOONTIP
			u.cbStruct = Marshal.SizeOf(GetType(Utility.Win32.structEDITBALLOONTIP))
			u.pszText = text
			u.pszTitle = title
			u.ttiIcon = tipIcon
			Return u
		End Function

#End Region

	End Class
#End Region


#Region "Class: FormsHelpers"
	Public Class FormsHelpers

#Region "Public Shared Methods"

		''' <summary>
		''' Does nothing when Notifier is Nothing. Only the close button reacts to clicks, and the
		''' window stays visible, or reappears, while the mouse is over it. The three delays are
		''' passed straight to Show.
		''' </summary>
		Public Shared Sub ShowTaskbarNotification(ByVal Notifier As Misario.Windows.Controls.ctlTaskBarNotifier, ByVal Title As String, ByVal Message As String, Optional ByVal ShowDelay As Integer = 200, Optional ByVal PersistenceDelay As Integer = 7000, Optional ByVal HideDelay As Integer = 200)
			Try
				If Not IsNothing(Notifier) Then
					Notifier.CloseButtonClickEnabled = True
					Notifier.TitleClickEnabled = False
					Notifier.TextClickEnabled = False
					Notifier.DrawTextFocusRect = False
					Notifier.KeepVisibleOnMouseOver = True
					Notifier.ReShowOnMouseOver = True
					' Both skin bitmaps are loaded as resources located through PropertyBag's type
					' and given the same magenta colour. The rectangles below fix the title and
					' text areas to this skin's layout.
					Notifier.SetBackgroundBitmap(Utility.Graphics.GraphicsHelpers.GetBitmapResource("MisarioNotificationSkin.bmp", GetType(PropertyBag)), Color.FromArgb(255, 0, 255))
					Notifier.SetCloseBitmap(Utility.Graphics.GraphicsHelpers.GetBitmapResource("MisarioCloseButtons.bmp", GetType(PropertyBag)), Color.FromArgb(255, 0, 255), New Point(180, 8))
					Notifier.TitleRectangle = New Rectangle(50, 15, 170, 40)
					Notifier.TextRectangle = New Rectangle(8, 50, 182, 63)
					Notifier.Show(Title, Message, ShowDelay, PersistenceDelay, HideDelay)
				End If
			Catch ex As Exception
				ExceptionHandler.HandleException(ex)
			End Try
		End Sub


		''' <summary>
		''' Maps the transition type to an integer flag value. Any transition not listed here yields
		''' 0. Each slide value is &amp;H40000 plus a small direction part, for example &amp;H40009
		''' = &amp;H40000 + 9.
		''' </summary>
		Public Shared Function GetFormTransitionFlags(ByVal TransitionType As enumFormTransitionType) As Integer
			Dim i As Integer = 0
			Select Case TransitionType
				Case enumFormTransitionType.Fade : i = &H80000
				Case enumFormTransitionType.Center : i = &H10
				Case enumFormTransitionType.SlideBottomLeftToTopRight : i = &H40009
				Case enumFormTransitionType.SlideBottomRightToTopLeft : i = &H4000A
				Case enumFormTransitionType.SlideBottomToTop : i = &H40008
				Case enumFormTransitionType.SlideLeftToRight : i = &H40001
				Case enumFormTransitionType.SlideRightToLeft : i = &H40002
				Case enumFormTransitionType.SlideTopLeftToBottomRight : i = &H40005
				Case enumFormTransitionType.SlideTopRightToBottomLeft : i = &H40006
				Case enumFormTransitionType.SlideTopToBottom : i = &H40004
			End Select
			Return i
		End Function

		''' <summary>
		''' For each column, measures both the content width and the header width and keeps the
		''' wider one. Any exception is swallowed, so a failure simply leaves the remaining columns
		''' as they were.
		''' </summary>
		Public Shared Sub AutosizeListViewColumns(ByVal TargetListView As ListView)
			Dim i As Integer
			Try
				i = 0
				Dim oHeader As ColumnHeader
				For Each oHeader In TargetListView.Columns
					Dim iDesigned As Integer = oHeader.Width
					oHeader.AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
					i = oHeader.Width
					oHeader.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
					' Example: content measures 120 and the header 80, so after the header resize
					' the width is 80 and is raised back to 120.
					If i > oHeader.Width Then
						oHeader.Width = i
					End If
					' Mono measures nothing in a list that is not shown (a hidden tab) and leaves the
					' -1/-2 markers, which it later draws a few pixels wide: the designed width stays
					' until the list is shown and measured.
					If oHeader.Width < 0 Then
						oHeader.Width = iDesigned
						' Removing before adding keeps a single subscription, however many columns
						' are negative and however often this is called.
						RemoveHandler TargetListView.VisibleChanged, AddressOf AutosizeListViewColumnsWhenShown
						AddHandler TargetListView.VisibleChanged, AddressOf AutosizeListViewColumnsWhenShown
					End If
				Next oHeader
			Catch ex As Exception

			End Try
		End Sub

		''' <summary>
		''' Attached only to ListViews, so the cast holds. It acts only when the list becomes
		''' visible, and it unsubscribes before measuring again, so a list that still reports
		''' negative widths re-subscribes once rather than stacking handlers.
		''' </summary>
		Private Shared Sub AutosizeListViewColumnsWhenShown(ByVal sender As Object, ByVal e As EventArgs)
			Dim lv As ListView = DirectCast(sender, ListView)
			If lv.Visible Then
				RemoveHandler lv.VisibleChanged, AddressOf AutosizeListViewColumnsWhenShown
				AutosizeListViewColumns(lv)
			End If
		End Sub

		''' <summary>
		''' Selects the first item whose Value matches and returns True. It returns False when
		''' objItemData is Nothing or no item matches. An exception, such as an item that is not a
		''' ListBoxItem, is passed to the handler and the function then returns False.
		''' </summary>
		Public Shared Function SelectFromItemData(ByRef objList As ComboBox, ByVal objItemData As Object) As Boolean
			Try
				Dim iIndex As Integer
				Dim bSelected As Boolean = False
				Dim bFound As Boolean = False
				If Not IsNothing(objItemData) Then
					For iIndex = 0 To objList.Items.Count - 1
						' Strings are compared case-insensitively against ValueStr, so "abc"
						' selects an item whose value is "ABC". Other values use CompareTo when
						' both sides are IComparable, and otherwise Equals.
						If TypeOf objItemData Is String Then
							If UCase(DirectCast(objList.Items(iIndex), ListBoxItem).ValueStr) = UCase(CType(objItemData, String)) Then bSelected = True
						ElseIf TypeOf DirectCast(objList.Items(iIndex), ListBoxItem).Value Is IComparable And TypeOf objItemData Is IComparable Then
							If CType(objItemData, IComparable).CompareTo(DirectCast(DirectCast(objList.Items(iIndex), ListBoxItem).Value, IComparable)) = 0 Then bSelected = True
						ElseIf objItemData.Equals(DirectCast(objList.Items(iIndex), ListBoxItem).Value) Then
							bSelected = True
						End If
						If bSelected Then
							objList.SelectedIndex = iIndex
							bFound = True
							Exit For
						End If
					Next iIndex
				End If
				Return bFound
			Catch ex As Exception
				ExceptionHandler.HandleException(ex)
			End Try
		End Function

		''' <summary>
		''' Replaces the toolbar's image list with a new one at the requested size and loads the
		''' named icons into it. Separators get no image, so IconNames must follow the order of the
		''' non-separator buttons.
		''' </summary>
		Public Shared Sub LoadToolBarIcons(ByVal tb As ToolBar, ByVal IconNames As String(), Optional ByVal IconWidth As Integer = 24, Optional ByVal IconHeight As Integer = 24, Optional ByVal type As Type = Nothing)
			Try
				Dim imgIcons As New ImageList
				Dim i As Integer
				Dim i2 As Integer = 0
				imgIcons.ImageSize = New Size(IconWidth, IconHeight)
				tb.ImageList = imgIcons
				Utility.Graphics.IconFactory.LoadImageList(imgIcons, IconNames, True, type)
				For i = 0 To tb.Buttons.Count - 1
					If Not (tb.Buttons(i).Style = ToolBarButtonStyle.Separator) Then
						' Example: buttons [Open, separator, Save] get image indices 0 and 1.
						tb.Buttons(i).ImageIndex = i2
						i2 += 1
					End If
				Next i
			Catch ex As Exception
				ExceptionHandler.HandleException(ex)
			End Try
		End Sub

		''' <summary>
		''' Casts the result of the non-generic search. A form with the matching name but a
		''' different type makes CType throw here, and nothing in this wrapper catches it.
		''' </summary>
		Public Shared Function GetFormShown(Of T As Form)(ByVal sFormName As String, ByVal frmMDIParent As Form) As T
			Return CType(GetFormShown(sFormName, frmMDIParent), T)
		End Function

		''' <summary>
		''' Searches the MDI children, then the owned forms. The second loop runs even after a match
		''' in the first, so an owned form with the same name wins. A Nothing parent gives Nothing.
		''' </summary>
		Public Shared Function GetFormShown(ByVal sFormName As String, ByVal frmMDIParent As Form) As Form
			Try
				Dim retVal As Form = Nothing
				Dim frm As Form
				If IsNothing(frmMDIParent) Then Return Nothing
				For Each frm In frmMDIParent.MdiChildren
					If frm.Name = sFormName Then retVal = frm : Exit For
				Next frm
				For Each frm In frmMDIParent.OwnedForms
					If frm.Name = sFormName Then retVal = frm : Exit For
				Next frm
				Return retVal
			Catch ex As Exception
				ExceptionHandler.HandleException(ex)
			End Try
		End Function

		''' <summary>
		''' Reads ValueStr of the combo box's selected item, or of the list box's first selected
		''' item. Any other control type, no selection, or a value that DataHelpers.IsGUID rejects
		''' gives "".
		''' </summary>
		Public Shared Function GetSelectedGUID(ByVal list As Object) As String
			Try
				Dim sGUID As String = ""
				If TypeOf list Is ComboBox Then
					Dim cbo As ComboBox = DirectCast(list, ComboBox)
					If Not (IsNothing(cbo.SelectedItem)) Then
						sGUID = CType(cbo.SelectedItem, ListBoxItem).ValueStr
					End If
				ElseIf TypeOf list Is ListBox Then
					Dim lb As ListBox = DirectCast(list, ListBox)
					If lb.SelectedItems.Count > 0 Then
						sGUID = CType(lb.SelectedItems(0), ListBoxItem).ValueStr
					End If
				End If
				If Not Utility.Data.DataHelpers.IsGUID(sGUID) Then sGUID = ""
				Return sGUID
			Catch ex As Exception
				ExceptionHandler.HandleException(ex)
			End Try
		End Function

		''' <summary>
		''' Same lookup as GetSelectedGUID, without the GUID check. An empty selection gives "".
		''' </summary>
		Public Shared Function GetSelectedStr(ByVal list As Object) As String
			Try
				Dim sStr As String = ""
				If TypeOf list Is ComboBox Then
					Dim cbo As ComboBox = DirectCast(list, ComboBox)
					If Not (IsNothing(cbo.SelectedItem)) Then
						sStr = CType(cbo.SelectedItem, ListBoxItem).ValueStr
					End If
				ElseIf TypeOf list Is ListBox Then
					Dim lb As ListBox = DirectCast(list, ListBox)
					If lb.SelectedItems.Count > 0 Then
						sStr = CType(lb.SelectedItems(0), ListBoxItem).ValueStr
					End If
				End If
				Return sStr
			Catch ex As Exception
				ExceptionHandler.HandleException(ex)
			End Try
		End Function

		''' <summary>
		''' Suspends redrawing and empties the list. EndLoadList must follow to resume drawing.
		''' </summary>
		Public Shared Sub StartLoadList(ByVal list As ComboBox)
			list.BeginUpdate()
			list.Items.Clear()
		End Sub

		Public Shared Sub StartLoadList(ByVal list As ListBox)
			list.BeginUpdate()
			list.Items.Clear()
		End Sub

		Public Shared Sub EndLoadList(ByVal list As ComboBox, ByVal iSelectedIndex As Integer)
			' The guard admits only indices below the item count. With 3 items, index 2 is
			' selected and index 3 is ignored. Index -1 passes the guard and clears the selection.
			' EndUpdate runs either way.
			If iSelectedIndex + 1 <= list.Items.Count Then list.SelectedIndex = iSelectedIndex
			list.EndUpdate()
		End Sub

		Public Shared Sub EndLoadList(ByVal list As ListBox, ByVal iSelectedIndex As Integer)
			If iSelectedIndex + 1 <= list.Items.Count Then list.SelectedIndex = iSelectedIndex
			list.EndUpdate()
		End Sub

		Public Shared Sub SelectFromList(ByVal lb As ListBox, ByVal Value As Object)
			SelectFromList(lb, New Object() {Value})
		End Sub

		''' <summary>
		''' Clears the selection, then for each value selects the first item whose Value, converted
		''' to that value's type, equals it, so several values can select several items. Values of
		''' types not listed here, such as Long or Date, never match. An item value that cannot be
		''' converted throws, which the handler catches, stopping the search.
		''' </summary>
		Public Shared Sub SelectFromList(ByVal lb As ListBox, ByVal ValueList As Object())
			Try
				If ValueList Is Nothing Then Exit Sub
				lb.ClearSelected()
				Dim objValueEntry As Object
				Dim i As Integer
				Dim li As ListBoxItem
				Dim bFound As Boolean
				For i = 0 To ValueList.Length - 1
					objValueEntry = ValueList(i)
					For ii As Integer = 0 To lb.Items.Count - 1
						' Reset for every item, so a match on one item does not carry over to the
						' next.
						bFound = False
						li = CType(lb.Items(ii), ListBoxItem)
						If TypeOf objValueEntry Is String Then
							If CType(li.Value, String) = CStr(objValueEntry) Then bFound = True
						ElseIf TypeOf objValueEntry Is Integer Then
							If CType(li.Value, Integer) = CType(objValueEntry, Integer) Then bFound = True
						ElseIf TypeOf objValueEntry Is Boolean Then
							If CType(li.Value, Boolean) = CType(objValueEntry, Boolean) Then bFound = True
						ElseIf TypeOf objValueEntry Is Decimal Then
							If CType(li.Value, Decimal) = CDec(objValueEntry) Then bFound = True
						ElseIf TypeOf objValueEntry Is Single Then
							If CType(li.Value, Single) = CType(objValueEntry, Single) Then bFound = True
						ElseIf TypeOf objValueEntry Is Double Then
							If CType(li.Value, Double) = CDbl(objValueEntry) Then bFound = True
						End If
						If bFound Then
							lb.SetSelected(ii, True) : Exit For
						End If
					Next ii
				Next i
			Catch ex As Exception
				ExceptionHandler.HandleException(ex)
			End Try
		End Sub

		Public Shared Sub SelectFromList(ByVal cbo As ComboBox, ByVal Value As Object, Optional ByVal bAddIfNotFound As Boolean = False)
			SelectFromList(cbo, New Object() {Value}, bAddIfNotFound)
		End Sub

		''' <summary>
		''' Clears the selection, then tries the values in order. The first value found anywhere in
		''' the list is selected and the method returns at once.
		''' </summary>
		Public Shared Sub SelectFromList(ByVal cbo As ComboBox, ByVal ValueList As Object(), Optional ByVal bAddIfNotFound As Boolean = False)
			Try
				If ValueList Is Nothing Then Exit Sub
				Dim bFound As Boolean
				Dim objValueEntry As Object
				Dim i As Integer
				Dim li As ListBoxItem
				cbo.SelectedIndex = -1
				For i = 0 To ValueList.Length - 1
					objValueEntry = ValueList(i)
					For ii As Integer = 0 To cbo.Items.Count - 1
						li = CType(cbo.Items(ii), ListBoxItem)
						If TypeOf objValueEntry Is String Then
							If CType(li.Value, String) = CStr(objValueEntry) Then bFound = True
						ElseIf TypeOf objValueEntry Is Integer Then
							If CType(li.Value, Integer) = CType(objValueEntry, Integer) Then bFound = True
						ElseIf TypeOf objValueEntry Is Boolean Then
							If CType(li.Value, Boolean) = CType(objValueEntry, Boolean) Then bFound = True
						ElseIf TypeOf objValueEntry Is Decimal Then
							If CType(li.Value, Decimal) = CDec(objValueEntry) Then bFound = True
						ElseIf TypeOf objValueEntry Is Single Then
							If CType(li.Value, Single) = CType(objValueEntry, Single) Then bFound = True
						ElseIf TypeOf objValueEntry Is Double Then
							If CType(li.Value, Double) = CDbl(objValueEntry) Then bFound = True
						End If
						If bFound Then
							cbo.SelectedIndex = ii
							Exit Sub
						End If
					Next ii
					' Reached only when this value matched nothing. With bAddIfNotFound the value
					' is added as a new item and selected, and later values are never tried.
					' Example: values {7, 9} with a list holding only 9 select 9 when not adding,
					' but add and select "7" when adding.
					If bAddIfNotFound Then
						Dim i2 As Integer = cbo.Items.Add(New ListBoxItem(CStr(objValueEntry), objValueEntry))
						cbo.SelectedIndex = i2
						Exit Sub
					End If
				Next i
			Catch ex As Exception
				ExceptionHandler.HandleException(ex)
			End Try
		End Sub

		Public Shared Sub DisableCloseButton(ByVal frm As Form)
			' Errors are ignored, so a failing call simply leaves the close button enabled.
			On Error Resume Next
			' Disabling the system Close command in the window's system menu also disables the title
			' bar close button.
			Dim hMenu As IntPtr = Utility.Win32.Unmanaged.GetSystemMenu(frm.Handle.ToInt32, Utility.Win32.Unmanaged.FALSE)
			Utility.Win32.Unmanaged.EnableMenuItem(hMenu, Utility.Win32.Unmanaged.SC_CLOSE, Utility.Win32.Unmanaged.MF_DISABLED)
		End Sub

		''' <summary>
		''' Acts only on a form in the Normal window state. It centres the form within the MDI
		''' parent's client area, or else within the full bounds of the primary screen, which
		''' include the taskbar.
		''' </summary>
		Public Shared Sub CenterForm(ByVal frmInput As Form)
			Dim iTop As Integer
			Dim iLeft As Integer
			Dim bDoIt As Boolean = False

			If frmInput.WindowState = FormWindowState.Normal Then
				If Not IsNothing(frmInput.MdiParent) Then
					' CInt rounds halves to even. A 1920-wide area and an 801-wide form give 1119
					' / 2 = 559.5, so the left edge is 560. A form larger than the area gets a
					' negative offset.
					iLeft = CInt((frmInput.MdiParent.ClientRectangle.Width - frmInput.Width) / 2)
					iTop = CInt((frmInput.MdiParent.ClientRectangle.Height - frmInput.Height) / 2)
					bDoIt = True
				Else
					iLeft = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - frmInput.Width) / 2)
					iTop = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - frmInput.Height) / 2)
					bDoIt = True
				End If
				If bDoIt Then
					frmInput.SetBounds(iLeft, iTop, frmInput.Width, frmInput.Height)
				End If
			End If
		End Sub

		''' <summary>
		''' Matches the signature of frmMessageBox.MsgBox so that method can be passed to
		''' Control.Invoke.
		''' </summary>
		Private Delegate Function MsgBoxDelegate(ByVal Prompt As String, ByVal Buttons As MsgBoxStyle, ByVal Title As String, ByVal OwnerForm As Form, ByVal TopMost As Boolean) As MsgBoxResult

		''' <summary>
		''' When the owner's handle belongs to another thread and ThreadSafe is set, the box is
		''' shown on the owner's UI thread through Invoke, which blocks until it closes and returns
		''' its result. Otherwise it is shown directly on the calling thread. Errors are ignored,
		''' and a failure returns the default result.
		''' </summary>
		Public Shared Function MsgBox(ByVal Prompt As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As String = "", Optional ByVal OwnerForm As Form = Nothing, Optional ByVal ThreadSafe As Boolean = True, Optional ByVal TopMost As Boolean = True) As MsgBoxResult
			On Error Resume Next
			If Not IsNothing(OwnerForm) Then
				If OwnerForm.InvokeRequired AndAlso ThreadSafe Then
					Dim d As New MsgBoxDelegate(AddressOf frmMessageBox.MsgBox)
					Return CType(OwnerForm.Invoke(d, New Object() {Prompt, Buttons, Title, OwnerForm, TopMost}), MsgBoxResult)
				End If
			End If
			Return frmMessageBox.MsgBox(Prompt, Buttons, Title, OwnerForm, TopMost)
		End Function

		''' <summary>
		''' Copies the pixels currently drawn in the control's client area into a new bitmap of the
		''' same size, using a bit block transfer between the two device contexts. On an exception
		''' it returns whatever b holds: Nothing if the failure came before the bitmap was made.
		''' </summary>
		Public Shared Function ClientAreaToBitmap(ByVal ctl As Control) As Bitmap
			Dim b As Bitmap = Nothing
			Dim ctlGraphics As System.Drawing.Graphics = Nothing
			Try
				ctlGraphics = ctl.CreateGraphics
				b = New Bitmap(ctl.ClientRectangle.Width, ctl.ClientRectangle.Height, ctlGraphics)
				Dim bmpGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(b)
				Dim hdcSource As IntPtr = ctlGraphics.GetHdc
				Dim hdcDest As IntPtr = bmpGraphics.GetHdc
				Utility.Win32.Unmanaged.BitBlt(hdcDest, 0, 0, ctl.ClientRectangle.Width, ctl.ClientRectangle.Height, hdcSource, 0, 0, &HCC0020)
				' Both device contexts must be released before their Graphics objects are
				' disposed. The Finally block disposes ctlGraphics again, which also covers the
				' path where an exception skipped the dispose here.
				ctlGraphics.ReleaseHdc(hdcSource)
				bmpGraphics.ReleaseHdc(hdcDest)
				ctlGraphics.Dispose()
				bmpGraphics.Dispose()
			Catch ex As Exception
				ExceptionHandler.HandleException(ex)
			Finally
				If Not IsNothing(ctlGraphics) Then ctlGraphics.Dispose()
			End Try
			Return b
		End Function

#End Region

	End Class

	''' <summary>
	''' A list entry whose Text is what list controls display, through ToString, paired with any
	''' Value and Tag. The typed readers convert Value and return a fallback instead of throwing in
	''' most cases.
	''' </summary>
	Public Class ListBoxItem
		Implements IListboxItem
		Protected _Text As String = ""
		Protected _Value As Object
		Protected _Tag As Object
		Protected _Checked As CheckState

		Public Property Checked() As CheckState Implements IListboxItem.Checked
			Get
				Return Me._Checked
			End Get
			Set(ByVal Value As CheckState)
				Me._Checked = Value
			End Set
		End Property

		Public Property Text() As String Implements IListboxItem.Text
			Get
				Return Me._Text
			End Get
			Set(ByVal Value As String)
				Me._Text = Value
			End Set
		End Property

		Public Property Value() As Object Implements IListboxItem.Value
			Get
				Return Me._Value
			End Get
			Set(ByVal Value As Object)
				Me._Value = Value
			End Set
		End Property

		''' <summary>
		''' Example: Value 42 gives "42". A conversion that throws gives "".
		''' </summary>
		Public ReadOnly Property ValueStr() As String
			Get
				Try
					Return CStr(Me._Value)
				Catch ex As Exception
					Return ""
				End Try
			End Get
		End Property

		''' <summary>
		''' A value that cannot convert gives OLE Automation date zero instead of an exception.
		''' </summary>
		Public ReadOnly Property ValueDate() As DateTime
			Get
				Try
					Return CType(Me._Value, DateTime)
				Catch ex As Exception
					Return DateTime.FromOADate(0)
				End Try
			End Get
		End Property

		''' <summary>
		''' Numeric strings convert as well, so "12.5" gives 12.5 and "abc" gives 0.
		''' </summary>
		Public ReadOnly Property ValueDec() As Decimal
			Get
				If IsNumeric(Me._Value) Then
					Return CType(Me._Value, Decimal)
				Else
					Return CType(0, Decimal)
				End If
			End Get
		End Property

		''' <summary>
		''' CType rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
		''' </summary>
		Public ReadOnly Property ValueInt32() As Integer
			Get
				If IsNumeric(Me._Value) Then
					Return CType(Me._Value, Integer)
				Else
					Return 0
				End If
			End Get
		End Property

		''' <summary>
		''' IsNumeric accepts any number, so a value such as 300 passes the guard and the conversion
		''' to Byte then throws.
		''' </summary>
		Public ReadOnly Property ValueByte() As Byte
			Get
				If IsNumeric(Me._Value) Then
					Return CType(Me._Value, Byte)
				Else
					Return 0
				End If
			End Get
		End Property

		''' <summary>
		''' "True" and non-zero numbers give True. A value that cannot convert, such as "abc", gives
		''' False.
		''' </summary>
		Public ReadOnly Property ValueBool() As Boolean
			Get
				Try
					Return CType(Me._Value, Boolean)
				Catch ex As Exception
					Return False
				End Try
			End Get
		End Property

		Public Property Tag() As Object Implements IListboxItem.Tag
			Get
				Return Me._Tag
			End Get
			Set(ByVal Value As Object)
				Me._Tag = Value
			End Set
		End Property

		Public Overrides Function ToString() As String Implements IListboxItem.ToString
			Return Me._Text
		End Function


		Public Sub New(ByVal Text As String, Optional ByVal Value As Object = Nothing)
			Me._Text = Text
			Me._Value = Value
		End Sub

		Public Sub New(ByVal Text As String, ByVal Value As Object, ByVal Tag As Object)
			Me._Text = Text
			Me._Value = Value
			Me._Tag = Tag
		End Sub

		''' <summary>
		''' Leaves Text as "", Value and Tag as Nothing, and Checked as Unchecked.
		''' </summary>
		Public Sub New()

		End Sub


	End Class

#End Region


End Namespace
