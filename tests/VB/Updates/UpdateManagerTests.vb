Imports Misario.Updates

Namespace Updates

    ''' <summary>UpdateManager's jobs against the update service's stand-in on loopback.</summary>
    <Collection("Updates")>
    Public Class UpdateManagerTests
        Implements IClassFixture(Of Downloads.SignedInstallers)

        Private Const Charting As String = "a1d0c6e8-3f8e-4b5c-9a1e-000000000101"
        Private Const Imaging As String = "a1d0c6e8-3f8e-4b5c-9a1e-000000000201"
        Private ReadOnly _F As UpdatesFixture
        Private ReadOnly _M As UpdateManager

        Public Sub New(fixture As UpdatesFixture, signed As Downloads.SignedInstallers)
            _F = fixture
            _M = fixture.Manager
            _F.Enroll()
            _M.ForceCacheRefresh()
        End Sub

        <Fact>
        Public Sub EnrolledStatusThenClearedEnrollment()
            Assert.Equal(enumUpdateManagerStatus.Enrolled, _M.GetStatus(True))
            Assert.True(_M.IsEnrollmentValid)
            Assert.True(_M.TestAuthenticatedWebSvcConnectivity(True))
            Assert.Equal("Lakeside Dental Practice", _M.GetCustomerInfo().Name)
            Assert.False(_M.IsBlacklisted())

            Dim cleared As Boolean = False
            AddHandler _M.EnrollmentCleared, Sub(s, e) cleared = True
            _M.ClearEnrollment()
            Assert.True(cleared)
            Assert.False(_M.IsEnrolled)
            Assert.Equal(enumUpdateManagerStatus.NotEnrolled, _M.GetStatus(True))
            Assert.Null(_M.GetCustomerInfo())
        End Sub

        <Fact>
        Public Sub BlacklistedCustomerIsShutOut()
            Dim sFile As String = Path.Combine(_F.Service.DataDir, "accounts.xml")
            Dim sOld As String = File.ReadAllText(sFile)
            Try
                File.WriteAllText(sFile, sOld.Replace("<Blacklisted>false</Blacklisted>", "<Blacklisted>true</Blacklisted>"))
                Assert.True(_M.IsBlacklisted())
            Finally
                File.WriteAllText(sFile, sOld)
            End Try
        End Sub

        <Fact>
        Public Sub UnknownEnrollmentIsRefused()
            _F.SetEnrollment(UpdatesFixture.CustomerID, "not the password")
            Assert.True(_M.IsTokenValid)
            Assert.False(_M.TestAuthenticatedWebSvcConnectivity(True))
            Assert.Equal(enumUpdateManagerStatus.CustomerDataUnavailable, _M.GetStatus(True))
        End Sub

        <Fact>
        Public Sub ServiceDownServesCacheAndSaysSo()
            _F.Service.Stop()
            Try
                Threading.Thread.Sleep(1500)
                Assert.Equal("Lakeside Dental Practice", _M.GetCustomerInfo().Name)
                Assert.False(_M.IsInternetAvailable(True))
                Assert.False(_M.TestAnonymousWebSvcConnectivity())
                Assert.Equal(enumUpdateManagerStatus.CustomerDataUnavailableNoInternet, _M.GetStatus(True))
            Finally
                _F.Service.Start()
            End Try
            Assert.True(_M.IsInternetAvailable(True))
        End Sub

        <Fact>
        Public Sub DownTimeStopsServiceCalls()
            Dim sFile As String = Path.Combine(_F.Service.DataDir, "downtime.xml")
            Dim sOld As String = File.ReadAllText(sFile)
            Try
                File.WriteAllText(sFile, "<ArrayOfServerDownTime xmlns=""http://tempuri.org/""><ServerDownTime><StartTime>" &
                                  Date.Now.AddHours(-1).ToString("s") & "</StartTime><EndTime>" & Date.Now.AddHours(1).ToString("s") &
                                  "</EndTime><Description>Now</Description></ServerDownTime></ArrayOfServerDownTime>")
                _M.ForceCacheRefresh()
                Assert.True(Globals.IsServerDownTime())
                Assert.False(_M.TestAnonymousWebSvcConnectivity())
                Assert.Null(_M.GetSettings())
            Finally
                File.WriteAllText(sFile, sOld)
                _M.ForceCacheRefresh()
            End Try
            Assert.False(Globals.IsServerDownTime())
            Assert.NotNull(_M.GetSettings())
        End Sub

        <Fact>
        Public Sub SettingsRoundTrip()
            Dim s As Settings = _M.GetSettings()
            Dim changed As Boolean = False
            AddHandler _M.SettingsChanged, Sub(o, e) changed = True
            s.InstallType = If(s.InstallType = enumAutoManualInstall.Manual, enumAutoManualInstall.Automatic, enumAutoManualInstall.Manual)
            s.ManualReminderPeriod = enumReminderPeriod.FifteenMinutes
            Assert.True(_M.SetSettings(s))
            Assert.True(changed)
            Dim back As Settings = _M.GetSettings()
            Assert.Equal(s.InstallType, back.InstallType)
            Assert.Equal(enumReminderPeriod.FifteenMinutes, back.ManualReminderPeriod)
        End Sub

        <Fact>
        Public Sub HistoryMergesServiceDownloadsAndInstalls()
            Dim sys As String = Globals.IniSettings.LocalSystemPath
            For Each sExe As String In {"Contoso/Charting/Charting.exe", "Contoso/Imaging/Imaging.exe"}
                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(sys, sExe)))
                File.WriteAllText(Path.Combine(sys, sExe), "")
            Next
            For Each sName As String In {"ChartingUpdate_5.2.1.exe", "ImagingUpdate_3.0.4.exe"}
                File.Copy(Path.Combine(_F.Service.DataDir, "files", sName), Path.Combine(Globals.IniSettings.UpdatesPath, sName), True)
            Next
            For Each f As String In Directory.GetFiles(Globals.IniSettings.InstallHistoryPath)
                File.Delete(f)
            Next
            Dim gone As New InstallHistoryItem With {.ProductUpdateID = "a1d0c6e8-3f8e-4b5c-9a1e-000000000999", .Product = "Old",
                .InstallStatus = enumInstallHistoryStatus.Installed, .Date = Date.Now.AddDays(-30)}
            Assert.True(gone.Save())

            Dim history As List(Of UpdateHistoryItem) = _M.GetUpdateHistory()
            Assert.Equal(enumUpdateStatus.Ready_To_Install, history.Find(Function(h) h.ProductUpdateID = Charting).Status)
            Assert.Equal(enumUpdateStatus.Not_Installed_and_Prerequisites_Missing, history.Find(Function(h) h.ProductUpdateID = Imaging).Status)
            Assert.Equal(enumUpdateStatus.Installed_and_Unreleased, history.Find(Function(h) h.Product = "Old").Status)
            Assert.Equal(Charting, Assert.Single(_M.GetUpdatesReadyToInstall(history)).ProductUpdateID)

            Dim done As New InstallHistoryItem With {.ProductUpdateID = Charting, .InstallStatus = enumInstallHistoryStatus.Installed, .Date = Date.Now}
            Assert.True(done.Save())
            history = _M.GetUpdateHistory()
            Assert.Equal(enumUpdateStatus.Installed, history.Find(Function(h) h.ProductUpdateID = Charting).Status)
            Assert.Equal(Imaging, Assert.Single(_M.GetUpdatesReadyToInstall(history)).ProductUpdateID)
            Assert.Equal(2, _M.GetUpdatesInstalled(history).Count)

            _M.DeleteHistoryItem(history.Find(Function(h) h.ProductUpdateID = Charting))
            Assert.Equal(enumUpdateStatus.Ready_To_Install, _M.GetUpdateHistory().Find(Function(h) h.ProductUpdateID = Charting).Status)
        End Sub

        <Fact>
        Public Sub ComputerDataReachesServiceAndLicenceIsRefused()
            ' The site's database (INI UseDB and DolDBServer) is reported with its SQL Server.
            Dim sIni As String = File.ReadAllText(_F.IniPath)
            Using sql As New Utility.SqlStandIn
                File.WriteAllText(_F.IniPath, sIni.Replace("[Environment]" & vbLf, "[Environment]" & vbLf & "UseDB=1" & vbLf & "DolDBServer=" & sql.Server & vbLf))
                Globals.IniSettings.Load()
                Try
                    _M.RefreshComputerData()
                Finally
                    File.WriteAllText(_F.IniPath, sIni)
                    Globals.IniSettings.Load()
                End Try
            End Using
            Assert.Contains(My.Computer.Name.ToUpper, File.ReadAllText(Path.Combine(_F.Service.DataDir, "computers.xml")))
            Assert.True(File.Exists(Path.Combine(_F.Service.DataDir, "received", "SetCustomerComputerConstraints.txt")))
            Assert.Matches("\t127\.0\.0\.1,\d+\tMicrosoft SQL Server .*stand-in.*\t0$", File.ReadAllText(Path.Combine(_F.Service.DataDir, "received", "SetCustomerSQLServerVersion.txt")).TrimEnd())

            _M.RefreshLicenseData(True)
            Assert.False(File.Exists(Globals.IniSettings.LicenseFilePath))
        End Sub

        <Fact>
        Public Sub ReleaseNotesComeFromTheService()
            Dim item As UpdateHistoryItem = New UpdateHistoryItem() With {.ProductUpdateID = Charting}
            Assert.Equal(File.ReadAllText(Path.Combine(_F.Service.DataDir, "docs", Charting & ".mht")), _M.GetReleaseNotesForUpdate(item))
        End Sub

    End Class

End Namespace
