Imports System.Linq
Imports System.Security.Cryptography.X509Certificates
Imports Misario.Updates

Namespace Downloads

    ''' <summary>
    ''' The signed installer stand-in (stubs/Installer) and its two test certificates, trusted as
    ''' roots in the user's store as a site trusts its vendor's. They stay trusted: runs of the tests
    ''' in the same tree at the same time share them.
    ''' </summary>
    Public NotInheritable Class SignedInstallers
        Public ReadOnly Dir As String

        Public Sub New()
            Dim bin As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar))
            Dim root As DirectoryInfo = bin
            Do Until Directory.Exists(Path.Combine(root.FullName, "stubs", "Installer"))
                root = root.Parent
            Loop
            Dir = Path.Combine(root.FullName, "stubs", "Installer", "bin", bin.Parent.Name, bin.Name)
            Using store As New X509Store(StoreName.Root, StoreLocation.CurrentUser)
                store.Open(OpenFlags.ReadWrite)
                For Each sCer As String In Directory.GetFiles(Dir, "*.cer")
                    store.Add(New X509Certificate2(sCer))
                Next
            End Using
        End Sub
    End Class

    ''' <summary>UpdateManager's downloads (BITS stand-in) and installs (installer stand-in).</summary>
    <Collection("Updates")>
    Public Class DownloadInstallTests
        Implements IClassFixture(Of SignedInstallers)

        Private Const Charting As String = "a1d0c6e8-3f8e-4b5c-9a1e-000000000101"
        Private Const Imaging As String = "a1d0c6e8-3f8e-4b5c-9a1e-000000000201"
        Private Shared ReadOnly UpdateNames As String() = {"ChartingUpdate_5.2.1.exe", "ImagingUpdate_3.0.4.exe"}
        Private ReadOnly _F As Updates.UpdatesFixture
        Private ReadOnly _M As UpdateManager
        Private ReadOnly _Signed As SignedInstallers
        Private ReadOnly _Updates As String = Globals.IniSettings.UpdatesPath

        Shared Sub New()
            If Environment.GetEnvironmentVariable("BITS_STANDIN_DIR") Is Nothing Then
                Environment.SetEnvironmentVariable("BITS_STANDIN_DIR", Path.Combine(Path.GetTempPath(), "bits-" & Guid.NewGuid().ToString("N")))
            End If
        End Sub

        Public Sub New(fixture As Updates.UpdatesFixture, signed As SignedInstallers)
            _F = fixture
            _M = fixture.Manager
            _Signed = signed
            _F.Enroll()
            _M.ForceCacheRefresh()
            For Each sDir As String In {_Updates, Globals.IniSettings.DigitalSigValidatorPath, Globals.IniSettings.InstallHistoryPath, Globals.IniSettings.DownloadHistoryPath}
                For Each sFile As String In Directory.GetFiles(sDir)
                    File.Delete(sFile)
                Next
            Next
            For Each sExe As String In {"Contoso/Charting/Charting.exe", "Contoso/Imaging/Imaging.exe"}
                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Globals.IniSettings.LocalSystemPath, sExe)))
                File.WriteAllText(Path.Combine(Globals.IniSettings.LocalSystemPath, sExe), "")
            Next
        End Sub

        Private Function Received(ByVal sMethod As String) As String
            Dim sFile As String = Path.Combine(_F.Service.DataDir, "received", sMethod & ".txt")
            Return If(File.Exists(sFile), File.ReadAllText(sFile), "")
        End Function

        Private Function InstalledLog() As String()
            Dim sFile As String = Path.Combine(_Updates, "installed.log")
            Return If(File.Exists(sFile), File.ReadAllLines(sFile).Select(Function(l) l.Split(CChar(vbTab))(0)).ToArray(), New String() {})
        End Function

        Private Sub PutUpdateFiles()
            For Each sName As String In UpdateNames
                File.Copy(Path.Combine(_Signed.Dir, "Installer.signed.exe"), Path.Combine(_Updates, sName))
            Next
        End Sub

        Private Function Item(ByVal sID As String) As UpdateHistoryItem
            Return _M.GetUpdateHistory().Find(Function(h) h.ProductUpdateID = sID)
        End Function

        <Fact>
        Public Sub NewUpdatesAreDownloadedCheckedAndOfferedUnlessAltered()
            Dim sServed As String = Path.Combine(_F.Service.DataDir, "files", UpdateNames(1))
            Dim original As Byte() = File.ReadAllBytes(sServed)
            Dim altered As Byte() = CType(original.Clone(), Byte())
            altered(600) = altered(600) Xor CByte(1)
            File.WriteAllBytes(sServed, altered)
            Dim iDownloaded As Integer = 0
            AddHandler _M.UpdateDownloaded, Sub(s, e) iDownloaded += 1
            Try
                Assert.True(_M.DownloadUpdates(True))
                Assert.Equal(2, _M.DownloadManager.GetListofJobs(Misario.BITS.JobType.Download).Cast(Of Misario.BITS.IJob).Count(Function(j) _M.IsDusUpdateJob(j)))
                Dim deadline As Date = Date.Now.AddSeconds(30)
                Do Until _M.CompleteJobs()
                    Assert.True(Date.Now < deadline)
                    Threading.Thread.Sleep(100)
                Loop
            Finally
                File.WriteAllBytes(sServed, original)
            End Try

            Assert.Equal(1, iDownloaded)
            Assert.True(File.Exists(Path.Combine(_Updates, UpdateNames(0))))
            Assert.False(File.Exists(Path.Combine(_Updates, UpdateNames(1))))
            Dim downloads As New DownloadHistory
            downloads.Load(enumDownloadType.Update)
            Assert.Equal(Charting, Assert.Single(downloads).ProductUpdateID)
            Assert.Contains(Charting, Received("AddProductUpdateDownload"))
            Assert.DoesNotContain(Imaging, Received("AddProductUpdateDownload"))
            Assert.Equal(Charting, Assert.Single(_M.GetUpdatesReadyToInstall()).ProductUpdateID)
        End Sub

        <Fact>
        Public Sub CheckForUpdatesFindsAnUpdateNewOnTheService()
            ' The cached update list is fresh for an hour, so only asking the service finds the new one.
            Dim sIni As String = File.ReadAllText(_F.IniPath)
            Dim sList As String = Path.Combine(_F.Service.DataDir, "updatefiles.xml")
            Dim sOldList As String = File.ReadAllText(sList)
            Const NewUpdate As String = "a1d0c6e8-3f8e-4b5c-9a1e-000000000102"
            File.WriteAllText(_F.IniPath, sIni.Replace("CacheMinimumLifetimeMinutes=0.02", "CacheMinimumLifetimeMinutes=60"))
            Globals.IniSettings.Load()
            Try
                _M.ForceCacheRefresh()
                File.WriteAllText(sList, sOldList.Replace("</ArrayOfCustomerUpdateFile4>", "<CustomerUpdateFile4><AppName>Contoso Charting</AppName><ProductID>6b29fc40-ca47-4d1a-8b5e-9f4a1d7c2e01</ProductID>" &
                    "<ProductUpdateID>" & NewUpdate & "</ProductUpdateID><FileName>ChartingUpdate_5.2.2.exe</FileName><FileURL>files/ChartingUpdate_5.2.1.exe</FileURL><Version>5.2.2</Version></CustomerUpdateFile4></ArrayOfCustomerUpdateFile4>"))
                _M.StartDownloads(True)
                Assert.Contains(_M.DownloadManager.GetListofJobs(Misario.BITS.JobType.Download).Cast(Of Misario.BITS.IJob), Function(j) j.DisplayName = "DUS Update " & NewUpdate)
            Finally
                For Each job As Misario.BITS.IJob In _M.DownloadManager.GetListofJobs(Misario.BITS.JobType.Download)
                    If _M.IsDusBitsJob(job) Then job.Cancel()
                Next
                File.WriteAllText(sList, sOldList)
                File.WriteAllText(_F.IniPath, sIni)
                Globals.IniSettings.Load()
                _M.ForceCacheRefresh()
            End Try
        End Sub

        <Fact>
        Public Sub ReinstallRunsTheInstallerOfAnUpdateInstalledOutsideDus()
            ' Charting's version-master file reports the update's version (that of the installer stand-in).
            Dim sVersionMaster As String = Path.Combine(Globals.IniSettings.LocalSystemPath, "Contoso/Charting/Charting.exe")
            File.Copy(Path.Combine(_Signed.Dir, "Installer.signed.exe"), sVersionMaster, True)
            Dim sList As String = Path.Combine(_F.Service.DataDir, "updatefiles.xml")
            Dim sOldList As String = File.ReadAllText(sList)
            Dim sReported As String = Received("AddProductUpdateInstallation")
            File.WriteAllText(sList, sOldList.Replace("<Version>5.2.1</Version>", "<Version>" & System.Diagnostics.FileVersionInfo.GetVersionInfo(sVersionMaster).FileVersion & "</Version>"))
            Try
                _M.ForceCacheRefresh()
                PutUpdateFiles()
                Assert.Equal(enumUpdateStatus.Installed_but_Not_By_DUS, Item(Charting).Status)
                _M.InstallUpdate(Item(Charting), enumInstallType.Manual)
            Finally
                File.WriteAllText(sList, sOldList)
                _M.ForceCacheRefresh()
            End Try
            Assert.Equal({UpdateNames(0)}, InstalledLog())
            Assert.Equal(enumUpdateStatus.Installed, Item(Charting).Status)
            Assert.Contains(Charting, Received("AddProductUpdateInstallation").Substring(sReported.Length))
        End Sub

        <Fact>
        Public Sub SignatureRules()
            For Each sCase As String() In {New String() {"Installer.signed.exe", "True"}, New String() {"OtherSigner.exe", "False"}, New String() {"Installer.exe", "False"}}
                Dim sFile As String = Path.Combine(_Updates, "case-" & sCase(0))
                File.Copy(Path.Combine(_Signed.Dir, sCase(0)), sFile)
                Assert.Equal(CBool(sCase(1)), New DigitalSignatureValidator(sFile).Validate())
            Next
            Dim sAltered As String = Path.Combine(_Updates, "altered.exe")
            Dim bytes As Byte() = File.ReadAllBytes(Path.Combine(_Signed.Dir, "Installer.signed.exe"))
            bytes(600) = bytes(600) Xor CByte(1)
            File.WriteAllBytes(sAltered, bytes)
            Dim v As New DigitalSignatureValidator(sAltered)
            Assert.False(v.Validate())
            Assert.Equal(Misario.Utility.Crypto.Authenticode.enumAuthenticodeFailureReason.HashMismatch, v.FailureReason)
        End Sub

        <Fact>
        Public Sub InstallAllRunsInstallersInOrderAndReportsThem()
            PutUpdateFiles()
            Dim installed As New List(Of String)
            AddHandler _M.UpdateInstalled, Sub(s, e) installed.Add(e.UpdateDescription)

            _M.InstallUpdates(enumInstallType.Automatic)

            Assert.Equal(UpdateNames, InstalledLog())
            Assert.Equal({"Contoso Charting 5.2.1", "Contoso Imaging 3.0.4"}, installed)
            Dim history As List(Of UpdateHistoryItem) = _M.GetUpdateHistory()
            Assert.Equal(2, _M.GetUpdatesInstalled(history).FindAll(Function(h) h.Status = enumUpdateStatus.Installed).Count)
            Assert.Empty(_M.GetUpdatesReadyToInstall(history))
            Assert.Contains(Imaging, Received("AddProductUpdateInstallation"))
        End Sub

        <Fact>
        Public Sub InstallerOutlivingTheTimeoutLeavesAnIncompleteInstallToReinstall()
            PutUpdateFiles()
            ' Charting's product also holds the running program, so its update is the program's own.
            Dim sProductFiles As String = Path.Combine(_F.Service.DataDir, "productfiles.xml")
            Dim sOldFiles As String = File.ReadAllText(sProductFiles)
            File.WriteAllText(sProductFiles, sOldFiles.Replace("</ArrayOfProductFile>", "<ProductFile><ProductID>6b29fc40-ca47-4d1a-8b5e-9f4a1d7c2e01</ProductID><Path>" &
                              Path.GetFileName(System.Windows.Forms.Application.ExecutablePath) & "</Path></ProductFile></ArrayOfProductFile>"))
            _M.ForceCacheRefresh()
            Dim events As New List(Of String)
            AddHandler _M.DusUpdateStarting, Sub(s, e) events.Add("starting")
            AddHandler _M.DusUpdateCancelled, Sub(s, e) events.Add("cancelled")
            Dim sIni As String = File.ReadAllText(_F.IniPath)
            Dim sHold As String = Path.Combine(_Updates, UpdateNames(0) & ".hold")
            File.WriteAllText(sHold, "")
            File.AppendAllText(_F.IniPath, "InstallTimeoutMinutes=1" & vbLf)
            Globals.IniSettings.Load()
            Try
                _M.InstallUpdate(Item(Charting), enumInstallType.Manual)
            Finally
                File.Delete(sHold)
                File.WriteAllText(_F.IniPath, sIni)
                Globals.IniSettings.Load()
                File.WriteAllText(sProductFiles, sOldFiles)
            End Try
            Assert.Equal(enumUpdateStatus.Installed_and_Incomplete, Item(Charting).Status)
            Assert.Equal({"starting", "cancelled"}, events)

            _M.InstallUpdate(Item(Charting), enumInstallType.Manual_Support)
            Assert.Equal(enumUpdateStatus.Installed, Item(Charting).Status)
        End Sub

    End Class

End Namespace
