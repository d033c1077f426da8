Imports Misario.Web.Services

''' <summary>
''' Last enrollment step: shows the customer that RegisterStep1 found, for the user to confirm, and
''' takes the enrollment password that comes with the account. Finish writes the customer ID and
''' password into DP.DAT and keeps them only when the service accepts them.
''' </summary>
Public Class RegisterStep2
    Inherits Misario.Windows.Wizards.WizardBaseInternalStep

    Private lblCustomer As New Label
    Private lblPassword As New Label
    Private txtPassword As New TextBox
    Private _Manager As New UpdateManager

    ''' <summary>
    ''' Set by RegisterStep1 before the wizard moves here.
    ''' </summary>
    Public Property Customer As SpankyWebSvc.Customer

    Public Sub New()
        MyBase.New()
        StepTitle = "Confirm Customer Information"
        StepDescription = "Please confirm that the practice below is yours, and enter the enrollment password that Contoso Support gave you with your account number."
        lblCustomer.Location = New Point(40, 6)
        lblCustomer.AutoSize = True
        lblPassword.Location = New Point(40, 158)
        lblPassword.AutoSize = True
        lblPassword.Text = "Enrollment Password:"
        txtPassword.Name = "txtPassword"
        txtPassword.Location = New Point(170, 155)
        txtPassword.Size = New Size(160, 20)
        txtPassword.UseSystemPasswordChar = True
        Controls.AddRange(New Control() {lblCustomer, lblPassword, txtPassword})
    End Sub

    Private Sub RegisterStep2_ResetStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResetStep
        PreviousStep = "RegisterStep1"
        NextStep = ""
        txtPassword.Text = ""
    End Sub

    Private Sub RegisterStep2_ShowStep(ByVal sender As Object, ByVal e As Windows.Wizards.ShowStepEventArgs) Handles Me.ShowStep
        Dim c As New CustomerInfo(Customer)
        lblCustomer.Text = c.Name & vbCrLf & c.Address & vbCrLf & c.City & " " & c.State & " " & c.PostalCode & vbCrLf & c.Country & _
            vbCrLf & vbCrLf & "Phone: " & c.PhoneNumber & vbCrLf & "E-mail: " & c.Email & vbCrLf & "Enrollment Number: " & c.EnrollmentID
        txtPassword.Focus()
    End Sub

    Private Sub RegisterStep2_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep
        e.Cancel = True
        Try
            Dim sProblem As String = ""
            If Len(txtPassword.Text) = 0 Then
                sProblem = "Please enter your enrollment password before continuing."
            ElseIf Not Enroll(Customer.ID, txtPassword.Text) Then
                sProblem = "The enrollment server did not accept your enrollment password.  Please check the password and your internet connection and try again." & _
                    "  If you continue to recieve this message, please contact Contoso Support for further assistance."
            End If
            e.Cancel = Len(sProblem) > 0
            If e.Cancel Then Misario.Windows.Forms.FormsHelpers.MsgBox(sProblem, MsgBoxStyle.Exclamation, "Contoso Update Service", Nothing, True, True)
        Catch ex As Exception
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the enrollment in DP.DAT; when the service refuses it, the previous values go back.
    ''' </summary>
    Private Function Enroll(ByVal sCustomerID As String, ByVal sPassword As String) As Boolean
        Globals.RefreshDPDatIfNeeded(True)
        Dim sOldID As String = Globals.DPDat.CustomerID
        Dim sOldPassword As String = Globals.DPDat.GetPropertyValue("WebSvcPassword")
        SaveEnrollment(sCustomerID, sPassword)
        If _Manager.TestAuthenticatedWebSvcConnectivity(True) Then Return True
        SaveEnrollment(sOldID, sOldPassword)
        Return False
    End Function

    Private Sub SaveEnrollment(ByVal sCustomerID As String, ByVal sPassword As String)
        Globals.DPDat.CustomerID = sCustomerID
        Globals.DPDat.SetPropertyValue("WebSvcPassword", sPassword)
        Globals.DPDat.Encrypt()
        Globals.RefreshDPDatIfNeeded(True)
    End Sub
End Class
