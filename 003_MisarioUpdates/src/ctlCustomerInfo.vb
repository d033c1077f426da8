' Shows a customer's contact details and enrollment code in a user control, reading them from an
' UpdateManager that the host assigns. LoadControl is the one path that fills the labels: it runs
' on first load, whenever the manager raises CustomerInfoChanged, and when a one-shot timer fires.
' The _IsLoading flag is shared by these paths so that change notifications are ignored while a
' load is under way. The enrollment code is reformatted into eight groups and spread across eight
' labels. Support buttons let the user copy the enrollment number to the clipboard or clear the
' enrollment and start re-enrollment.
Option Explicit On
Option Strict Off

Imports Misario.Utility
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Sound
Imports Misario.Licensing
Imports System.Timers
Imports System.Threading

Public Class ctlCustomerInfo

#Region "Declaration"
    Private Delegate Function LoadControlDelegate() As Boolean

    ''' <summary>
    ''' Starts True, so CustomerInfoChanged events are ignored until the first LoadControl call
    ''' completes.
    ''' </summary>
    Private _IsLoading As Boolean = True
    Private _ReadOnly As Boolean = False
    Private _CustomerInfo As CustomerInfo
    Private _Manager As UpdateManager
    ''' <summary>
    ''' Fires 8000 ms after Start. The only code that starts it is the Shift+Alt phone-label click,
    ''' which also turns AutoReset off.
    ''' </summary>
    Private WithEvents _LoadTimer As New System.Timers.Timer(8000) ' We have the counter set to tick every 8 seconds.
#End Region

#Region "Properties"
    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal value As Boolean)
            ' Only direct child text boxes change; text boxes inside nested containers keep their
            ' previous state.
            If _ReadOnly <> value Then
                _ReadOnly = value
                For Each ctl As System.Windows.Forms.Control In Me.Controls
                    If TypeOf ctl Is System.Windows.Forms.TextBox Then
                        DirectCast(ctl, System.Windows.Forms.TextBox).ReadOnly = _ReadOnly
                        ctl.BackColor = If(_ReadOnly, System.Drawing.SystemColors.Control, System.Drawing.SystemColors.Window)
                    End If
                Next
            End If

        End Set
    End Property
    Public Property Manager() As UpdateManager
        Get
            Return _Manager

        End Get
        Set(ByVal Value As UpdateManager)
            ' The handler is detached from the old manager before the new one is stored, so a
            ' replaced manager can no longer trigger reloads.
            If _Manager IsNot Nothing Then RemoveHandler _Manager.CustomerInfoChanged, AddressOf _Manager_CustomerInfoChanged
            _Manager = Value
            If _Manager IsNot Nothing Then AddHandler _Manager.CustomerInfoChanged, AddressOf _Manager_CustomerInfoChanged
        End Set
    End Property
    Public Property IsLoading() As Boolean
        Get
            Return _IsLoading
        End Get
        Set(ByVal value As Boolean)
            ' Setting this True from outside suppresses reloads on CustomerInfoChanged until a
            ' LoadControl call resets it to False.
            _IsLoading = value
        End Set
    End Property
    Public Property ShowSupportButtons() As Boolean
        Get
            ' Only the re-enroll button is read, although the setter shows or hides both buttons
            ' together.
            Return Me.btnClearAndReEnroll.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.btnClearAndReEnroll.Visible = value
            Me.btnCopyEnrollmentNumber.Visible = value
        End Set
    End Property

#End Region

#Region "Methods"
    Private Sub SetupControl()
    End Sub
    Public Function LoadControl() As Boolean
        Try
            ' The timer's Elapsed event runs off the UI thread, so the call is marshalled back
            ' through Invoke before any label is touched. Option Strict Off lets the Object result
            ' convert to Boolean.
            If Me.InvokeRequired Then
                Dim d As New LoadControlDelegate(AddressOf LoadControl)
                Return Me.Invoke(d)
            Else
                ' Blocks re-entry from CustomerInfoChanged while the labels are being filled. If
                ' anything below throws, the handler below clears the flag.
                _IsLoading = True
                _CustomerInfo = _Manager.GetCustomerInfo()
                If _CustomerInfo IsNot Nothing Then
                    With _CustomerInfo
                        Me.lblCustomerName.Text = .Name
                        Me.lblAddress.Text = .Address
                        Me.lblCity.Text = .City
                        Me.lblState.Text = .State
                        Me.lblPostalCode.Text = .PostalCode
                        Me.lblCountry.Text = .Country
                        Me.lblPhone.Text = .PhoneNumber
                        Me.lblBack.Text = .AltPhoneNumber
                        Me.lblFax.Text = .FaxNumber
                        Me.lblEmail.Text = .Email
                        ' Braces and dashes are removed first. If exactly 32 characters remain,
                        ' they are regrouped into eight blocks of four, e.g. AAAABBBB…HHHH becomes
                        ' AAAA-BBBB-…-HHHH. IDs of any other length are passed through unchanged
                        ' and end up cleared by PopulateCustCodeFields.
                        Dim CustCodeString As String = _CustomerInfo.EnrollmentID.Replace("{", "").Replace("}", "").Replace("-", "")
                        If Len(CustCodeString) = 32 Then
                            CustCodeString = CustCodeString.Substring(0, 4) & "-" & CustCodeString.Substring(4, 4) & "-" & CustCodeString.Substring(8, 4) & "-" & CustCodeString.Substring(12, 4) & "-" & CustCodeString.Substring(16, 4) & "-" & CustCodeString.Substring(20, 4) & "-" & CustCodeString.Substring(24, 4) & "-" & CustCodeString.Substring(28, 4)
                        End If
                        PopulateCustCodeFields(CustCodeString)

                    End With

                    ' Returns True only when customer info was found. Both the empty branch and
                    ' the exception path leave the default False.
                    LoadControl = True
                Else
                    Me.lblCustomerName.Text = ""
                    Me.lblAddress.Text = ""
                    Me.lblCity.Text = ""
                    Me.lblState.Text = ""
                    Me.lblPostalCode.Text = ""
                    Me.lblCountry.Text = ""
                    Me.lblPhone.Text = ""
                    Me.lblBack.Text = ""
                    Me.lblFax.Text = ""
                    Me.lblEmail.Text = ""
                    ' Seven dashes split into eight empty strings, so this clears all eight code
                    ' labels through the normal path.
                    PopulateCustCodeFields("-------")

                End If
                _IsLoading = False

            End If

        Catch ex As Exception
            _IsLoading = False
            ExceptionHandler.HandleException(ex)
        End Try

    End Function

    Private Sub PopulateCustCodeFields(ByVal CustomerCode As String)
        Try
            ' Split on "-" produces one more part than there are dashes. A formatted 32-character
            ' ID gives 8 parts, and "-------" gives 8 empty parts.
            Dim codeParts() As String = Split(CustomerCode, "-")
            ' Only an ID that splits into exactly eight parts is shown. Otherwise all eight
            ' boxes are cleared.
            If codeParts.Length = 8 Then
                Dim i As Integer = 0
                Dim lbl As Label = Nothing
                While i < 8
                    Select Case i
                        Case 0 : lbl = Me.lblCustomerNumber1
                        Case 1 : lbl = Me.lblCustomerNumber2
                        Case 2 : lbl = Me.lblCustomerNumber3
                        Case 3 : lbl = Me.lblCustomerNumber4
                        Case 4 : lbl = Me.lblCustomerNumber5
                        Case 5 : lbl = Me.lblCustomerNumber6
                        Case 6 : lbl = Me.lblCustomerNumber7
                        Case 7 : lbl = Me.lblCustomerNumber8
                    End Select
                    If Not IsNothing(lbl) Then
                        With lbl
                            .Text = UCase(codeParts(i))
                        End With
                    End If
                    i += 1
                End While
            Else
                ' The recursion ends after one level because "-------" always produces the eight
                ' parts that the check requires.
                PopulateCustCodeFields("-------")
            End If

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)

        End Try

    End Sub

#End Region

#Region "Private Methods"
    Private Sub CopyEnrollmentNumber()
        Try
            ' Copies the Customer.ID value rather than the regrouped EnrollmentID that is shown in
            ' the labels.
            If _CustomerInfo Is Nothing OrElse _CustomerInfo.Customer Is Nothing Then
                MsgBox("Unable to retrieve customer data from the cache.  This is likely due to an invalid enrollment, or the cache is expired.", MsgBoxStyle.Exclamation)
                Return
            End If
            Dim o As New DataObject
            o.SetData(DataFormats.Text, _CustomerInfo.Customer.ID)
            Clipboard.SetDataObject(o)
            ' Outside support mode the copy happens without any confirmation message.
            If Globals.SupportMode Then MsgBox("Enrollment # copied to clipboard.", MsgBoxStyle.Information)

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)

        End Try

    End Sub
#End Region

#Region "Event Handlers"
    Private Sub txtCustNumber_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The equality test means only Shift by itself triggers the copy. Shift combined with
            ' Ctrl or Alt does nothing.
            If Control.ModifierKeys = Keys.Shift AndAlso _CustomerInfo.Customer IsNot Nothing Then
                CopyEnrollmentNumber()
                Return
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)

        End Try
    End Sub

    Private Sub _Manager_CustomerInfoChanged(ByVal sender As Object, ByVal e As UpdateManager.UpdateManagerEventArgs)
        ' Skipped while a load is running, so a change raised during GetCustomerInfo does not
        ' start a nested load.
        If Not _IsLoading Then LoadControl()
    End Sub

    Private Sub btnClearAndReEnroll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearAndReEnroll.Click
        ' The enrollment is cleared before the wizard is launched, and both steps run only if the
        ' user answers Yes.
        If MsgBox("Are you sure you want to clear the enrollment information for this installation?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            _Manager.ClearEnrollment()
            _Manager.LaunchEnrollmentWizard()
        End If

    End Sub

    Private Sub btnCopyEnrollmentNumber_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyEnrollmentNumber.Click
        CopyEnrollmentNumber()
    End Sub

#End Region

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        SetupControl()
    End Sub

    Private Sub lblPhoneNumber_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPhone.Click, lblPhoneNumber.Click
        ' Requires exactly Shift+Alt. The labels are temporarily overwritten, and the timer
        ' restores the real data eight seconds later.
        If Control.ModifierKeys = (Keys.Shift Or Keys.Alt) Then ' Easter Egg
            SoundHelpers.PlaySoundResource("8675309.dat", False, GetType(ctlCustomerInfo))
            lblCustomerName.Text = "Tommy Tutone"
            lblPhone.Text = "For a good time, call 867-5309"
            _LoadTimer.AutoReset = False
            _LoadTimer.Start()
        End If
    End Sub
    Private Sub _LoadTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _LoadTimer.Elapsed
        ' Runs on a thread-pool thread. LoadControl's InvokeRequired check moves the work onto the
        ' UI thread.
        LoadControl()
    End Sub
End Class
