' A registration wizard step that collects an account number and postal address, looks the
' customer up through a web service, and only lets the wizard advance when a matching customer
' comes back, which it passes to the next step. ResetStep clears the fields and prefills the
' country, while the TextChanged and Validating handlers trim the fields and keep the yellow
' "required" colouring current. The control joins the clipboard viewer chain when it is
' constructed, so clipboard changes, Ctrl+V and text box paste events all run
' ProcessClipboardData, which spreads a multi-line "label: value" block across the fields.
' _NextClipboardViewer is the chain handle shared by SetupControl, which stores it, and WndProc,
' which forwards messages to it.
Imports Misario.Windows
Imports Misario.Utility

Public Class RegisterStep1

    <Runtime.InteropServices.DllImport("user32.dll", _
    CharSet:=Runtime.InteropServices.CharSet.Auto)> _
    Protected Shared Function PeekMessage( _
    <Runtime.InteropServices.In(), Runtime.InteropServices.Out()> ByRef msg As Win32.WINMSG, _
    ByVal hwnd As Runtime.InteropServices.HandleRef, _
    ByVal msgMin As Integer, _
    ByVal msgMax As Integer, _
    ByVal remove As Integer) _
    As Boolean
    End Function


    ''' <summary>
    ''' Used by WndProc to pass clipboard messages on to the next viewer in the chain.
    ''' </summary>
    <Runtime.InteropServices.DllImport("User32.dll", _
      CharSet:=Runtime.InteropServices.CharSet.Auto)> _
    Public Shared Function SendMessage(ByVal hwnd As IntPtr, _
    ByVal wMsg As Integer, _
    ByVal wParam As IntPtr, _
    ByVal lParam As IntPtr) As Integer
    End Function

    <Runtime.InteropServices.DllImport("User32.dll")> _
    Protected Shared Function SetClipboardViewer(ByVal hWndNewViewer As Integer) As Integer
    End Function

    <Runtime.InteropServices.DllImport("User32.dll", _
        CharSet:=Runtime.InteropServices.CharSet.Auto)> _
    Public Shared Function ChangeClipboardChain(ByVal hWndRemove As IntPtr, ByVal hWndNewNext As IntPtr) As Boolean
    End Function

#Region " Instance Variables "

    ''' <summary>
    ''' Window that was first in the clipboard viewer chain before this control joined; clipboard
    ''' messages are forwarded to it.
    ''' </summary>
    Private _NextClipboardViewer As IntPtr
    Private errorprov As New ErrorProvider
    Private tool As New ToolTip
    Private _Manager As New UpdateManager
#End Region

#Region " Instance Events "
    Private Sub RegisterStep1_ResetStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResetStep
        ' OrElse means the web service test only runs when a connection is available; the warning
        ' shows if either check fails.
        Me.lblInternetWarning.Visible = Not _Manager.IsInternetAvailable(True) OrElse Not _Manager.TestAnonymousWebSvcConnectivity
        NextStep = "RegisterStep2"
        PreviousStep = "RegisterIntro"
        txtAccountNumber.Text = ""
        SetRequiredFieldState(txtAccountNumber)
        txtName.Text = ""
        SetRequiredFieldState(txtName)
        txtAddress.Text = ""
        SetRequiredFieldState(txtAddress)
        txtCity.Text = ""
        SetRequiredFieldState(txtCity)
        txtCountry.Text = ""
        SetRequiredFieldState(txtCountry)
        txtPostalCode.Text = ""
        SetRequiredFieldState(txtPostalCode)
        txtState.Text = ""
        txtCountry.Text = ""
        SetRequiredFieldState(txtCountry)
        ' A region whose three-letter code is USA gets "USA", the same default that a six-line
        ' clipboard paste uses; any other region gets its English name.
        Dim ri As System.Globalization.RegionInfo = System.Globalization.RegionInfo.CurrentRegion
        If ri IsNot Nothing Then
            If ri.ThreeLetterISORegionName.ToUpper = "USA" Then
                txtCountry.Text = "USA"
            Else
                txtCountry.Text = ri.EnglishName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Len of an empty or Nothing string is 0, so an empty field turns yellow and any text restores
    ''' the normal window colour.
    ''' </summary>
    Private Sub SetRequiredFieldState(ByVal txt As TextBox)
        If Len(txt.Text) > 0 Then
            txt.BackColor = Drawing.SystemColors.Window
        Else
            txt.BackColor = Drawing.Color.Yellow
        End If
    End Sub

    Private Sub ShowEditTip(ByVal ctl As Control, ByVal msg As String)
        tool.IsBalloon = True
        ctl.Focus()
        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Beep)
        ' The balloon is anchored at the horizontal centre of the control's bottom edge and
        ' disappears after 2000 ms.
        tool.Show(msg, ctl, New Point(ctl.Width \ 2, ctl.Height), 2000)
    End Sub

    Private Sub RegisterStep1_ShowStep(ByVal sender As Object, ByVal e As Windows.Wizards.ShowStepEventArgs) Handles Me.ShowStep
        txtAccountNumber.Focus()
    End Sub

    Private Sub RegisterStep1_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep
        Dim svc As Misario.Web.Services.SpankyWebSvc.srvSpanky = Nothing
        Try
            ' Cancel starts as True so that every early exit, failed lookup or exception keeps the
            ' wizard on this step; only a successful lookup clears it.
            e.Cancel = True
            If Not _Manager.IsInternetAvailable(True) Then
                Misario.Windows.Forms.FormsHelpers.MsgBox("Enrollment could not be completed because an internet connection could not be established to the enrollment server." & _
                                            "  Please see your system administrator if you continue to get this message.", _
                                MsgBoxStyle.Exclamation, "Contoso Update Service", Nothing, True, True)
                Exit Sub
            End If
            ' State is the only field that is not required here, matching the fact that it is
            ' never coloured yellow.
            If Len(txtAccountNumber.Text) = 0 OrElse _
                Len(txtName.Text) = 0 OrElse _
                Len(txtAddress.Text) = 0 OrElse _
                Len(txtCity.Text) = 0 OrElse _
                Len(txtPostalCode.Text) = 0 OrElse _
                Len(txtCountry.Text) = 0 Then
                Misario.Windows.Forms.FormsHelpers.MsgBox("You must enter information for all required fields (colored yellow) before continuing.", _
                                    MsgBoxStyle.Exclamation, "Contoso Update Service", Nothing, True, True)
                Exit Sub
            End If
            ' If no service instance comes back, c stays Nothing and the user sees the not-found
            ' message.
            svc = Globals.GetWebSvcInstance(False)
            Dim c As Misario.Web.Services.SpankyWebSvc.Customer = Nothing
            If svc IsNot Nothing Then
                c = svc.GetCustomerByAcctInfo(txtAccountNumber.Text, txtName.Text, txtAddress.Text, txtCity.Text, _
                                txtState.Text, txtPostalCode.Text, txtCountry.Text)
            End If
            ' A customer counts as found only when both its ID and its Name are non-empty.
            If c IsNot Nothing AndAlso Len(c.ID) > 0 AndAlso Len(c.Name) > 0 Then
                ' The customer is handed to the step named by NextStep before advancing, which
                ' assumes that step is a RegisterStep2.
                DirectCast(Wizard.GetStep(NextStep), RegisterStep2).Customer = c
                e.Cancel = False
            Else
                Misario.Windows.Forms.FormsHelpers.MsgBox("We could not find a record of you in our system using the information you have entered." & _
                                    "  Please check your information for accuracy and try again.  If you continue to recieve this message, please contact Contoso Support for further assistance.", _
                                    MsgBoxStyle.Exclamation, "Contoso Update Service", Nothing, True, True)
            End If
        Catch ex As Exception
            Exceptions.ExceptionHandler.HandleException(ex)
        Finally
            ' Runs on success, early exit and exception alike, so the service is always closed
            ' once it has been created.
            If svc IsNot Nothing Then
                Web.Services.WebSvcHelpers.CloseSpankyWebSvc(svc)
                svc = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each field selects its whole text on entry, so typing replaces the existing value.
    ''' </summary>
    Private Sub txtAccountNumber_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccountNumber.Enter
        DirectCast(sender, TextBox).SelectAll()
    End Sub

    Private Sub txtAddress_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAddress.Enter
        DirectCast(sender, TextBox).SelectAll()
    End Sub

    Private Sub txtCity_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCity.Enter
        DirectCast(sender, TextBox).SelectAll()
    End Sub

    Private Sub txtCountry_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCountry.Enter
        DirectCast(sender, TextBox).SelectAll()
    End Sub

    Private Sub txtPostalCode_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPostalCode.Enter
        DirectCast(sender, TextBox).SelectAll()
    End Sub

    Private Sub txtState_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtState.Enter
        DirectCast(sender, TextBox).SelectAll()
    End Sub

    Private Sub txtAccountNumber_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccountNumber.TextChanged
        SetRequiredFieldState(txtAccountNumber)
    End Sub

    Private Sub txtAccountNumber_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtAccountNumber.Validating
        ' Trimming before recolouring means a field that holds only spaces turns yellow when focus
        ' leaves it.
        TrimText(txtAccountNumber)
        SetRequiredFieldState(txtAccountNumber)
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        SetRequiredFieldState(txtName)
    End Sub

    Private Sub txtName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtName.Validating
        TrimText(txtName)
        SetRequiredFieldState(txtName)
    End Sub

    Private Sub txtAddress_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAddress.TextChanged
        SetRequiredFieldState(txtAddress)
    End Sub

    Private Sub txtAddress_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtAddress.Validating
        TrimText(txtAddress)
        SetRequiredFieldState(txtAddress)
    End Sub

    Private Sub txtCity_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCity.TextChanged
        SetRequiredFieldState(txtCity)
    End Sub

    Private Sub txtCity_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtCity.Validating
        TrimText(txtCity)
        SetRequiredFieldState(txtCity)
    End Sub

    Private Sub txtCountry_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCountry.TextChanged
        SetRequiredFieldState(txtCountry)
    End Sub

    Private Sub txtCountry_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtCountry.Validating
        TrimText(txtCountry)
        SetRequiredFieldState(txtCountry)
    End Sub

    Private Sub txtPostalCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPostalCode.TextChanged
        SetRequiredFieldState(txtPostalCode)
    End Sub

    Private Sub txtPostalCode_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPostalCode.Validating
        TrimText(txtPostalCode)
        SetRequiredFieldState(txtPostalCode)
    End Sub

    Private Sub txtState_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtState.TextChanged

    End Sub

    ''' <summary>
    ''' State is optional, so it is trimmed but never coloured.
    ''' </summary>
    Private Sub txtState_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtState.Validating
        TrimText(txtState)
    End Sub

    Private Sub TextBox_Paste(ByVal sender As System.Object, ByVal e As System.ComponentModel.HandledEventArgs) Handles txtState.ClipboardPaste, txtPostalCode.ClipboardPaste, txtName.ClipboardPaste, txtCountry.ClipboardPaste, txtCity.ClipboardPaste, txtAddress.ClipboardPaste, txtAccountNumber.ClipboardPaste
        ' Handled is True only when the clipboard held a complete block that has already been
        ' spread across the fields.
        e.Handled = ProcessClipboardData()
    End Sub

#End Region

#Region " Instance Methods "
    Private Sub TrimText(ByVal txt As TextBox)
        txt.Text = Trim(txt.Text)
    End Sub
#End Region

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent so the controls already exist when clipboard messages
        ' start to arrive.
        SetupControl()
    End Sub
    ''' <summary>
    ''' Fills every field from clipboard text of one "label: value" line per field in this order:
    ''' account, name, address, city, state, postal code, and an optional country. Returns True only
    ''' when the fields were filled; text without a colon and a CR/LF break, fewer than six lines,
    ''' or any exception leaves the fields untouched and returns False.
    ''' </summary>
    Private Function ProcessClipboardData() As Boolean

        Try
            Dim obj As System.Windows.Forms.IDataObject = Clipboard.GetDataObject
            If obj.GetDataPresent(DataFormats.Text) Then
                Dim clipText As String = CStr(obj.GetData(DataFormats.Text))
                If clipText IsNot Nothing AndAlso clipText.Contains(":") AndAlso clipText.Contains(vbNewLine) Then
                    Dim vals() As String = Split(clipText, vbNewLine)
                    ' For example, six lines "Acct: 42", "Name: A", "Addr: 1 Main", "City: X",
                    ' "State: Y", "Zip: 9" fill the first six fields and set the country to "USA"
                    ' because no seventh line exists.
                    If vals.Length >= 6 Then
                        txtAccountNumber.Text = GetValueFromLine(vals(0))
                        txtName.Text = GetValueFromLine(vals(1))
                        txtAddress.Text = GetValueFromLine(vals(2))
                        txtCity.Text = GetValueFromLine(vals(3))
                        txtState.Text = GetValueFromLine(vals(4))
                        txtPostalCode.Text = GetValueFromLine(vals(5))
                        If vals.Length >= 7 Then
                            txtCountry.Text = GetValueFromLine(vals(6))
                        Else
                            txtCountry.Text = "USA"
                        End If
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Handles the clipboard viewer chain messages itself and hands every other message to the base
    ''' class. Any exception is swallowed so that a failure here does not escape the window
    ''' procedure.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try
            Select Case m.Msg
                Case 776 ' WM_DRAWCLIPBOARD
                    ' Each clipboard change is parsed, so copying a valid block fills the form
                    ' without any paste action.
                    ProcessClipboardData()
                    ' Forwarding keeps the other viewers in the chain informed; without it,
                    ' windows later in the chain would stop receiving clipboard updates.
                    SendMessage(_NextClipboardViewer, m.Msg, m.WParam, m.LParam)
                Case 781 ' WM_CHANGECBCHAIN
                    ' WParam is the window leaving the chain and LParam is its successor; if the
                    ' leaving window is our next viewer, we adopt its successor, otherwise the
                    ' notice is passed on down the chain.
                    If m.WParam = _NextClipboardViewer Then
                        _NextClipboardViewer = m.LParam
                    Else
                        SendMessage(_NextClipboardViewer, m.Msg, m.WParam, m.LParam)
                    End If
                Case Else
                    MyBase.WndProc(m)
            End Select
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the trimmed text after the first colon, or the whole trimmed line when there is no
    ''' colon. For example, "City: Springfield " gives "Springfield", while "Addr: 1 Main: Apt 2"
    ''' gives only "1 Main", because only the second piece of the split is kept.
    ''' </summary>
    Private Function GetValueFromLine(ByVal line As String) As String
        Dim retval As String = ""
        Try
            If line.Contains(":") Then
                Dim vals() As String = Split(line, ":")
                If vals IsNot Nothing AndAlso vals.Length >= 2 Then
                    retval = Trim(vals(1))
                End If
            Else
                retval = Trim(line)
            End If
        Catch ex As Exception

        End Try
        Return retval
    End Function
    Private Sub SetupControl()
        Try
            Me.SetStyle(ControlStyles.EnableNotifyMessage, True)
            ' SetClipboardViewer returns the handle of the previous first viewer, which becomes
            ' our forwarding target. Reading Handle also creates the window handle if it does not
            ' exist yet.
            _NextClipboardViewer = New IntPtr(SetClipboardViewer(MyBase.Handle.ToInt32))

        Catch ex As Exception

        End Try
    End Sub
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Only Ctrl alone counts as the modifier, so Ctrl+Shift+V is passed straight to the base
        ' class.
        If e.KeyCode = Keys.V AndAlso Control.ModifierKeys = Keys.Control Then
            If ProcessClipboardData() Then
                ' When a block was parsed, the key is marked handled and the base handler is
                ' skipped; otherwise normal key processing continues.
                Me.Focus()
                e.Handled = True
                Return
            End If
        End If
        MyBase.OnKeyDown(e)
    End Sub

End Class
