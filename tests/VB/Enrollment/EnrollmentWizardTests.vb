Imports System.Windows.Forms
Imports Misario.Updates
Imports Misario.Utility.Crypto
Imports Misario.Tests.Updates

Namespace Enrollment

    ''' <summary>
    ''' The enrollment wizard frmRegister driven through its buttons and boxes, against the update
    ''' service's stand-in (account 10042 of its data).
    ''' </summary>
    <Collection("Updates")>
    Public Class EnrollmentWizardTests
        Implements IDisposable

        Private ReadOnly _F As UpdatesFixture
        Private ReadOnly _Wizard As frmRegister

        Public Sub New(fixture As UpdatesFixture)
            _F = fixture
            _F.SetEnrollment("", "")
            _Wizard = New frmRegister With {.AllowClose = Misario.Windows.Wizards.enumAllowClose.AlwaysAllow}
            _Wizard.Show()
            Press("&Next >")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Wizard.Dispose()
        End Sub

        Private Function Box(name As String) As TextBox
            Return DirectCast(_Wizard.Controls.Find(name, True)(0), TextBox)
        End Function

        Private Shared Function Buttons(parent As Control) As IEnumerable(Of Button)
            Return parent.Controls.OfType(Of Button)().Concat(parent.Controls.Cast(Of Control)().SelectMany(Function(c) Buttons(c)))
        End Function

        Private Sub Press(text As String)
            Buttons(_Wizard).First(Function(b) b.Text = text).PerformClick()
        End Sub

        ''' <summary>Presses a button and returns the text of the message box it shows (answered at once), or Nothing.</summary>
        Private Function PressForMessage(text As String) As String
            Dim shown As String = Nothing
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       Dim msg As Misario.Windows.Forms.frmMessageBox = System.Windows.Forms.Application.OpenForms.OfType(Of Misario.Windows.Forms.frmMessageBox)().FirstOrDefault()
                                       If msg IsNot Nothing AndAlso msg.Visible Then
                                           shown = msg.Text
                                           Buttons(msg).First(Function(b) b.Visible).PerformClick()
                                       End If
                                   End Sub
                t.Start()
                Press(text)
            End Using
            Return shown
        End Function

        Private Sub FillStep1(name As String)
            Box("txtAccountNumber").Text = "10042"
            Box("txtName").Text = name
            Box("txtAddress").Text = "12 Harbour Road"
            Box("txtCity").Text = "Springfield"
            Box("txtState").Text = "IL"
            Box("txtPostalCode").Text = "62701"
            Box("txtCountry").Text = "USA"
        End Sub

        <Fact>
        Public Sub Step1_RefusesEmptyFieldsAndUnknownDetails_ThenHandsTheFoundCustomerToStep2()
            FillStep1("")
            Assert.Contains("all required fields", PressForMessage("&Next >"))
            Assert.IsType(Of RegisterStep1)(_Wizard.CurrentStep)

            FillStep1("Some Other Practice")
            Assert.Contains("could not find a record", PressForMessage("&Next >"))
            Assert.IsType(Of RegisterStep1)(_Wizard.CurrentStep)

            FillStep1("Lakeside Dental Practice")
            Assert.Null(PressForMessage("&Next >"))
            Dim step2 As RegisterStep2 = Assert.IsType(Of RegisterStep2)(_Wizard.CurrentStep)
            Assert.Equal(UpdatesFixture.CustomerID, step2.Customer.ID)
            Assert.Contains(step2.Controls.OfType(Of Label)(), Function(l) l.Text.Contains("Lakeside Dental Practice"))
        End Sub

        <Fact>
        Public Sub Finish_KeepsOnlyAPasswordTheServiceAccepts_InDPDat()
            FillStep1("Lakeside Dental Practice")
            Press("&Next >")
            Box("txtPassword").Text = "not the password"
            Assert.Contains("did not accept", PressForMessage("&Finish"))
            Dim dat As New DPDat
            dat.Decrypt()
            Assert.Equal("", dat.CustomerID)
            Assert.Equal("", dat.GetPropertyValue("WebSvcPassword"))

            Box("txtPassword").Text = UpdatesFixture.Password
            Assert.Null(PressForMessage("&Finish"))
            Assert.True(_Wizard.IsDisposed)
            dat.Decrypt()
            Assert.Equal(UpdatesFixture.CustomerID, dat.CustomerID)
            Assert.Equal(UpdatesFixture.Password, dat.GetPropertyValue("WebSvcPassword"))
        End Sub

        <Fact>
        Public Sub Paste_OfACopiedRecordFillsTheBoxes_FewerThanSixLinesFillNothing()
            Dim account As TextBox = Box("txtAccountNumber")
            Dim ctrlV As System.Windows.Forms.Message = System.Windows.Forms.Message.Create(account.Handle, &H100, New IntPtr(Keys.Control Or Keys.V), IntPtr.Zero)

            Clipboard.SetText("Acct: 20077" & vbCrLf & "Name: Smile Dental" & vbCrLf & "Addr: Suite 4: Bldg B" & vbCrLf & "City: Erie" & vbCrLf & "State: PA" & vbCrLf & "Zip: 16501")
            account.PreProcessMessage(ctrlV)
            Assert.Equal({"20077", "Smile Dental", "Suite 4", "Erie", "PA", "16501", "USA"},
                         {account.Text, Box("txtName").Text, Box("txtAddress").Text, Box("txtCity").Text, Box("txtState").Text, Box("txtPostalCode").Text, Box("txtCountry").Text})

            Clipboard.SetText("Acct: 1" & vbCrLf & "Name: Other" & vbCrLf & "Addr: 1 Main St" & vbCrLf & "City: Erie" & vbCrLf & "State: PA")
            account.PreProcessMessage(ctrlV)
            Assert.Equal("Smile Dental", Box("txtName").Text)
        End Sub

    End Class

End Namespace
