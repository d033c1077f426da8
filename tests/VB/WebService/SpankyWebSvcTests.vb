Namespace WebService

    ''' <summary>The 007 proxy against the update service's stand-in on loopback.</summary>
    Public Class SpankyWebSvcTests
        Implements IClassFixture(Of SpankyStandIn)

        Private Const CustomerID As String = "3f2504e0-4f89-41d3-9a0c-0305e82c3301"
        Private ReadOnly _Service As SpankyStandIn

        Public Sub New(service As SpankyStandIn)
            _Service = service
        End Sub

        Private Function Connect(username As String, password As String) As Web.Services.SpankyWebSvc.srvSpanky
            Dim svc As Web.Services.SpankyWebSvc.srvSpanky = Web.Services.WebSvcHelpers.GetSpankyWebSvc(_Service.Url)
            Dim cred As New Web.Services.SpankyWebSvc.WebServiceCredentials With {
                .ComputerName = "TESTPC", .Guid = Guid.NewGuid().ToString(), .Username = username, .Password = password}
            cred.Encrypt(svc.GetPublicKey())
            svc.WebServiceCredentialsValue = cred
            Return svc
        End Function

        <Fact>
        Public Sub UpdateSettingsSavedAreReadBack()
            Dim svc As Web.Services.SpankyWebSvc.srvSpanky = Connect(CustomerID, "Lakeside-7Q4v9")
            Try
                Dim setting As Web.Services.SpankyWebSvc.CustomerUpdateSetting = Assert.Single(svc.GetCustomerUpdateSettings(CustomerID))
                setting.InstallType = Web.Services.SpankyWebSvc.enumAutoManualInstall.Manual
                setting.AutoDailyWeeklyDays = Web.Services.SpankyWebSvc.enumDaysOfWeek.Tuesday Or Web.Services.SpankyWebSvc.enumDaysOfWeek.Saturday
                setting.ManualReminderPeriod = Web.Services.SpankyWebSvc.enumReminderPeriod.ThirtyMinutes
                svc.SetCustomerUpdateSettings(setting)

                Dim back As Web.Services.SpankyWebSvc.CustomerUpdateSetting = Assert.Single(svc.GetCustomerUpdateSettings(CustomerID))
                Assert.Equal(setting.ID, back.ID)
                Assert.Equal(Web.Services.SpankyWebSvc.enumAutoManualInstall.Manual, back.InstallType)
                Assert.Equal(Web.Services.SpankyWebSvc.enumDaysOfWeek.Tuesday Or Web.Services.SpankyWebSvc.enumDaysOfWeek.Saturday, back.AutoDailyWeeklyDays)
                Assert.Equal(Web.Services.SpankyWebSvc.enumReminderPeriod.ThirtyMinutes, back.ManualReminderPeriod)
            Finally
                Web.Services.WebSvcHelpers.CloseSpankyWebSvc(svc)
            End Try
        End Sub

        <Fact>
        Public Sub UnknownOrMissingCredentialsAreRefused()
            Dim svc As Web.Services.SpankyWebSvc.srvSpanky = Connect(CustomerID, "wrong password")
            Try
                Assert.Throws(Of System.Web.Services.Protocols.SoapException)(Function() svc.GetCustomerUpdateFiles2(CustomerID))
                svc.WebServiceCredentialsValue = Nothing
                Assert.Throws(Of System.Web.Services.Protocols.SoapException)(Function() svc.GetCustomerRegistrationInfo(CustomerID))
            Finally
                Web.Services.WebSvcHelpers.CloseSpankyWebSvc(svc)
            End Try
        End Sub

    End Class

End Namespace
