Imports Misario.Web.Services

''' <summary>
''' Last enrollment step: shows the customer that RegisterStep1 found, for the user to confirm.
''' </summary>
Public Class RegisterStep2
    Inherits Misario.Windows.Wizards.WizardBaseInternalStep

    Private lblCustomer As New Label

    ''' <summary>
    ''' Set by RegisterStep1 before the wizard moves here.
    ''' </summary>
    Public Property Customer As SpankyWebSvc.Customer

    Public Sub New()
        MyBase.New()
        StepTitle = "Confirm Customer Information"
        StepDescription = "Please confirm that the practice below is yours."
        lblCustomer.Location = New Point(12, 12)
        lblCustomer.AutoSize = True
        Controls.Add(lblCustomer)
    End Sub

    Private Sub RegisterStep2_ShowStep(ByVal sender As Object, ByVal e As Windows.Wizards.ShowStepEventArgs) Handles Me.ShowStep
        PreviousStep = "RegisterStep1"
        NextStep = ""
        Dim c As New CustomerInfo(Customer)
        lblCustomer.Text = c.Name & vbCrLf & c.Address & vbCrLf & c.City & " " & c.State & " " & c.PostalCode & vbCrLf & c.Country
    End Sub
End Class
