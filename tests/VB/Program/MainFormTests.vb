Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Misario.Updates

Namespace Program

    ''' <summary>
    ''' The main window's rules, on a frmMain built as the program builds it, over the Updates
    ''' fixture's service stand-in and folders: the status line's priority order, the command-line
    ''' switches and the choice of the update that may be installed now in each product.
    ''' </summary>
    <Collection("Updates")>
    Public Class MainFormTests
        Implements IClassFixture(Of Downloads.SignedInstallers)

        Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Private ReadOnly _F As Updates.UpdatesFixture
        Private ReadOnly _Signed As Downloads.SignedInstallers

        Public Sub New(fixture As Updates.UpdatesFixture, signed As Downloads.SignedInstallers)
            _F = fixture
            _Signed = signed
            _F.Enroll()
            _F.Manager.ForceCacheRefresh()
        End Sub

        ''' <summary>A member of the form; a WithEvents field's value is kept under "_" and its name.</summary>
        Private Shared Function [Get](f As PelleDor.frmMain, name As String) As Object
            Return If(GetType(PelleDor.frmMain).GetField(name, Flags), GetType(PelleDor.frmMain).GetField("_" & name, Flags)).GetValue(f)
        End Function

        Private Shared Sub [Set](f As PelleDor.frmMain, name As String, value As Object)
            GetType(PelleDor.frmMain).GetField(name, Flags).SetValue(f, value)
        End Sub

        Private Shared Function [Call](f As PelleDor.frmMain, name As String) As Object
            Return GetType(PelleDor.frmMain).GetMethod(name, Flags, Nothing, Type.EmptyTypes, Nothing).Invoke(f, Nothing)
        End Function

        ''' <summary>Stops what the form started (its timers and its UpdateManager's tasks) and disposes it.</summary>
        Private Shared Sub Close(f As PelleDor.frmMain)
            For Each sTimer As String In {"_DownloadTimer", "_TimerTaskBarNotifications", "_SupportModeTimer"}
                CType([Get](f, sTimer), Timers.Timer).Stop()
            Next
            CType([Get](f, "_Manager"), UpdateManager).Stop()
            f.Dispose()
        End Sub

        Private Shared Function Status(f As PelleDor.frmMain, ByRef state As String) As String
            [Call](f, "SetStatus")
            state = [Get](f, "_CurrentState").ToString()
            Return CType([Get](f, "lblStatus"), Label).Text
        End Function

        <Fact>
        Public Sub InstalledMenuOffersNoReleaseNotesWithoutASelection()
            Dim f As New PelleDor.frmMain
            Try
                Dim mi As ToolStripMenuItem = CType([Get](f, "miInstalledReleaseNotes"), ToolStripMenuItem)
                mi.Available = True
                GetType(PelleDor.frmMain).GetMethod("ctxInstalled_Opening", Flags).Invoke(f, New Object() {Nothing, New System.ComponentModel.CancelEventArgs()})
                Assert.False(mi.Available)
            Finally
                Close(f)
            End Try
        End Sub

        <Fact>
        Public Sub StatusFollowsItsPriorityOrder()
            Dim f As New PelleDor.frmMain
            Dim state As String = ""
            Try
                Dim settingsCtl As Control = CType([Get](f, "_InstallSettingsCtl"), Control)
                [Set](f, "_Blacklisted", True)
                [Set](f, "_IsInstalling", True)
                Assert.Equal("Disabled", Status(f, state))
                Assert.Equal("Blacklisted", state)

                [Set](f, "_Blacklisted", False)
                [Set](f, "_IsDownloading", True)
                Status(f, state)
                Assert.Equal("Installing", state)

                [Set](f, "_IsInstalling", False)
                [Set](f, "_DownloadingProductName", "Contoso Charting")
                Assert.Equal("Downloading Contoso Charting update...", Status(f, state))
                Assert.Equal("Downloading", state)

                ' Settings that cannot be edited mean offline; the reason comes from the manager.
                [Set](f, "_IsDownloading", False)
                settingsCtl.Enabled = False
                Assert.Equal("Waiting for new updates [offline]", Status(f, state))
                Assert.Equal("Offline", state)
                _F.SetEnrollment("", "")
                Assert.Equal("Offline [not enrolled]", Status(f, state))
                Assert.Equal("OfflineProblem", state)
                _F.Enroll()

                settingsCtl.Enabled = True
                [Set](f, "_ReadyToInstallCount", 2)
                [Set](f, "_NewMessageCount", 1)
                Assert.Equal("2 new updates are ready to install", Status(f, state))
                Assert.Equal("NewUpdateAvailable", state)

                [Set](f, "_ReadyToInstallCount", 0)
                [Set](f, "_NewMessageCount", 0)
                Assert.Equal("Waiting for new updates", Status(f, state))
                Assert.Equal("Normal", state)
            Finally
                _F.Enroll()
                Close(f)
            End Try
        End Sub

        <Fact>
        Public Sub ShowSwitchesOpenTheirTabs()
            Dim f As New PelleDor.frmMain
            Try
                Dim tabs As TabControl = CType([Get](f, "tabMain"), TabControl)
                For Each c As Object() In {New Object() {"/show:settings", 0}, New Object() {"/SHOW:HISTORY", 1},
                                           New Object() {"/Show:Enrollment", 2}, New Object() {" /show: about ", 3},
                                           New Object() {"/SHOW:MESSAGES", 3}}
                    f.HandleCommandArgs(New List(Of String) From {CStr(c(0))})
                    Assert.Equal(CInt(c(1)), tabs.SelectedIndex)
                Next
                Assert.True(f.Visible)
            Finally
                Close(f)
            End Try
        End Sub

        <Fact>
        Public Sub OnlyTheOldestReadyUpdateOfAProductMayBeInstalledNow()
            ' A second, older Charting update beside the service's 5.2.1, both downloaded, with the
            ' product installed.
            Dim sData As String = Path.Combine(_F.Service.DataDir, "updatefiles.xml")
            Dim original As String = File.ReadAllText(sData)
            Dim doc As XDocument = XDocument.Parse(original)
            Dim ns As XNamespace = "http://tempuri.org/"
            Dim older As New XElement(doc.Root.Elements().First())
            older.Element(ns + "ProductUpdateID").Value = "a1d0c6e8-3f8e-4b5c-9a1e-000000000100"
            older.Element(ns + "FileDate").Value = "2026-10-01T00:00:00"
            older.Element(ns + "FileName").Value = "ChartingUpdate_5.2.0.exe"
            older.Element(ns + "FileURL").Value = "files/ChartingUpdate_5.2.0.exe"
            older.Element(ns + "Version").Value = "5.2.0"
            doc.Root.Add(older)
            doc.Save(sData)
            Dim sExe As String = Path.Combine(Globals.IniSettings.LocalSystemPath, "Contoso", "Charting", "Charting.exe")
            Directory.CreateDirectory(Path.GetDirectoryName(sExe))
            File.WriteAllText(sExe, "")
            Directory.CreateDirectory(Globals.IniSettings.UpdatesPath)
            Dim files As String() = {"ChartingUpdate_5.2.0.exe", "ChartingUpdate_5.2.1.exe"}
            For Each sName As String In files
                File.Copy(Path.Combine(_Signed.Dir, "Installer.signed.exe"), Path.Combine(Globals.IniSettings.UpdatesPath, sName), True)
            Next
            _F.Manager.ForceCacheRefresh()

            Dim f As New PelleDor.frmMain
            Try
                Assert.True(CBool([Call](f, "LoadHistory")))
                Dim lv As ListView = CType([Get](f, "lvReadyToInstall"), ListView)
                Assert.Equal({"5.2.0", "5.2.1"}, lv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                Assert.Equal("Contoso Charting", Assert.Single(lv.Groups.Cast(Of ListViewGroup)).Header)
                Dim items As List(Of UpdateHistoryItem) = lv.Items.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, UpdateHistoryItem)).ToList()
                Assert.Equal({True, False}, items.Select(Function(i) i.AllowManualInstallNow).ToArray())

                ' The tray's Updates menu: "Install all updates", a separator, then one item per
                ' update, enabled only for the one that may be installed now.
                Dim menu As ToolStripMenuItem = CType([Get](f, "mnuUpdates"), ToolStripMenuItem)
                Assert.Equal("Updates (2)", menu.Text)
                Assert.Equal("Install all updates", menu.DropDownItems(0).Text)
                Dim perUpdate = menu.DropDownItems.Cast(Of ToolStripItem).Where(Function(i) i.Tag IsNot Nothing).ToList()
                Assert.Equal({"Install Contoso Charting Version 5.2.0", "Install Contoso Charting Version 5.2.1"}, perUpdate.Select(Function(i) i.Text).ToArray())
                Assert.Equal({True, False}, perUpdate.Select(Function(i) i.Enabled).ToArray())
            Finally
                Close(f)
                File.WriteAllText(sData, original)
                For Each sName As String In files
                    File.Delete(Path.Combine(Globals.IniSettings.UpdatesPath, sName))
                Next
                _F.Manager.ForceCacheRefresh()
            End Try
        End Sub

    End Class

End Namespace
