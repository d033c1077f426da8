Imports System.IO
Imports System.Linq
Imports System.Net.Sockets
Imports System.Xml.Serialization
Imports Misario.Utility.IO
Imports Misario.Utility.Exceptions
Imports Misario.Utility.ScheduledTasks
Imports Misario.Web.Services

''' <summary>
''' The update service as the console and the support controls see it: status, enrollment,
''' customer data and settings from the cache, update history, computer data and licence.
''' Downloads and installs are in UpdateManager.Downloads.vb.
''' </summary>
Partial Public Class UpdateManager

#Region " Event Args "
    Public Class UpdateManagerEventArgs
        Inherits EventArgs
    End Class

    Public Class UpdateManagerInstallEventArgs
        Inherits UpdateManagerEventArgs
        Public Property UpdateDescription As String = ""
        Public Sub New(ByVal sUpdateDescription As String)
            UpdateDescription = sUpdateDescription
        End Sub
    End Class
#End Region

#Region " Events "
    ''' <summary>
    ''' Raised on the thread that read the cache or called the method; handlers marshal UI work.
    ''' </summary>
    Public Event CacheRefreshed(ByVal sender As Object, ByVal e As UpdateManagerEventArgs)
    Public Event CustomerInfoChanged(ByVal sender As Object, ByVal e As UpdateManagerEventArgs)
    Public Event SettingsChanged(ByVal sender As Object, ByVal e As UpdateManagerEventArgs)
    Public Event EnrollmentCompleted(ByVal sender As Object, ByVal e As UpdateManagerEventArgs)
    Public Event EnrollmentCleared(ByVal sender As Object, ByVal e As UpdateManagerEventArgs)
    Public Event UpdateDownloaded(ByVal sender As Object, ByVal e As UpdateManagerEventArgs)
    Public Event DusUpdateStarting(ByVal sender As Object, ByVal e As UpdateManagerEventArgs)
    Public Event DusUpdateCancelled(ByVal sender As Object, ByVal e As UpdateManagerEventArgs)
    Public Event UpdateInstalling(ByVal sender As Object, ByVal e As UpdateManagerInstallEventArgs)
    Public Event UpdateInstalled(ByVal sender As Object, ByVal e As UpdateManagerInstallEventArgs)
#End Region

#Region " Private Members "
    ''' <summary>
    ''' The last data seen per cache table, as XML, so a refresh raises its event only when the
    ''' service's data changed.
    ''' </summary>
    Private _CacheSnapshots As New Dictionary(Of enumCacheTable, String)
    Private _Tasks As New List(Of IScheduledTask)
    Private _InternetAvailable As Boolean = False
    Private _InternetChecked As Date = NullDate()
    Private _CanConnect As Boolean = False
    Private _CanConnectChecked As Date = NullDate()
    Private _Authenticated As Boolean = False
    Private _AuthenticatedChecked As Date = NullDate()
#End Region

    Public Sub New()
        If Not Globals.Initialized Then Globals.Initialize()
        If DataCache IsNot Nothing Then AddHandler DataCache.ItemRefreshed, AddressOf DataCache_ItemRefreshed
    End Sub

#Region " Status "

    ''' <summary>
    ''' DP.DAT, which holds the enrollment and the key pair.
    ''' </summary>
    Public ReadOnly Property ConfigurationFilePath As String
        Get
            If Globals.DPDat Is Nothing Then Return ""
            Return Globals.DPDat.FileName
        End Get
    End Property

    Public ReadOnly Property ConfigurationFileExists As Boolean
        Get
            Dim sPath As String = ConfigurationFilePath
            Return Len(sPath) > 0 AndAlso IOHelpers.FileExists(sPath, SupportMode) AndAlso IOHelpers.EnsureFileAccess(sPath, SupportMode)
        End Get
    End Property

    Public ReadOnly Property IsEnrolled As Boolean
        Get
            If Not ConfigurationFileExists Then Return False
            Globals.RefreshDPDatIfNeeded()
            Return Len(Globals.DPDat.CustomerID) > 0
        End Get
    End Property

    ''' <summary>
    ''' The web service token: the enrollment's customer ID and password both present.
    ''' </summary>
    Public ReadOnly Property IsTokenValid As Boolean
        Get
            Return IsEnrolled AndAlso Len(Globals.DPDat.GetPropertyValue("WebSvcPassword")) > 0
        End Get
    End Property

    Public ReadOnly Property IsCustomerDataAvailable As Boolean
        Get
            Return IsEnrolled AndAlso GetCacheData(Of SpankyWebSvc.Customer)(enumCacheTable.CustomerInfo) IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The service knows the enrolled customer: its customer data carries the enrolled ID.
    ''' </summary>
    Public ReadOnly Property IsEnrollmentValid As Boolean
        Get
            If Not IsTokenValid Then Return False
            Dim c As SpankyWebSvc.Customer = GetCacheData(Of SpankyWebSvc.Customer)(enumCacheTable.CustomerInfo)
            Return c IsNot Nothing AndAlso GuidsEqual(c.ID, Globals.DPDat.CustomerID)
        End Get
    End Property

    Public Function GetStatus(ByVal bForce As Boolean) As enumUpdateManagerStatus
        Try
            If Not ConfigurationFileExists Then Return enumUpdateManagerStatus.ConfigurationFileInaccessible
            If Not IsEnrolled Then
                Return If(IsInternetAvailable(bForce), enumUpdateManagerStatus.NotEnrolled, enumUpdateManagerStatus.NotEnrolledNoInternet)
            End If
            If Not IsTokenValid Then Return enumUpdateManagerStatus.InvalidSecurityToken
            If bForce AndAlso DataCache IsNot Nothing Then DataCache(enumCacheTable.CustomerInfo).Expire()
            If Not IsCustomerDataAvailable Then
                Return If(IsInternetAvailable(bForce), enumUpdateManagerStatus.CustomerDataUnavailable, enumUpdateManagerStatus.CustomerDataUnavailableNoInternet)
            End If
            If Not IsEnrollmentValid Then Return enumUpdateManagerStatus.InvalidEnrollment
            Return enumUpdateManagerStatus.Enrolled
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Return enumUpdateManagerStatus.None
    End Function

    ''' <summary>
    ''' Whether the service's host (or the proxy, when one is set) answers a connection. The
    ''' answer is kept for CheckIsInternetAvailableIntervalMinutes unless bForce.
    ''' </summary>
    Public Function IsInternetAvailable(ByVal bForce As Boolean) As Boolean
        If Globals.IniSettings.InternetAlwaysAvailable Then Return True
        If bForce OrElse IsStale(_InternetChecked, Globals.IniSettings.CheckIsInternetAvailableIntervalMinutes) Then
            _InternetAvailable = False
            Try
                If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then
                    Dim sHost As String
                    Dim iPort As Integer
                    If Len(Globals.IniSettings.ProxyServer) > 0 AndAlso Globals.IniSettings.ProxyPort <> 0 Then
                        sHost = Globals.IniSettings.ProxyServer
                        iPort = Globals.IniSettings.ProxyPort
                    Else
                        Dim uri As New Uri(Globals.IniSettings.WebServiceUri)
                        sHost = uri.Host
                        iPort = uri.Port
                    End If
                    Using client As New TcpClient
                        _InternetAvailable = client.BeginConnect(sHost, iPort, Nothing, Nothing).AsyncWaitHandle.WaitOne(10000) AndAlso client.Connected
                    End Using
                End If
            Catch ex As Exception
                DebugEvent("UpdateManager::IsInternetAvailable: " & ex.Message)
            End Try
            _InternetChecked = DateNow()
        End If
        Return _InternetAvailable
    End Function

    ''' <summary>
    ''' The anonymous service test, kept for CheckCanConnectIntervalMinutes.
    ''' </summary>
    Public Function CanConnect() As Boolean
        If IsStale(_CanConnectChecked, Globals.IniSettings.CheckCanConnectIntervalMinutes) Then
            _CanConnect = TestAnonymousWebSvcConnectivity()
            _CanConnectChecked = DateNow()
        End If
        Return _CanConnect
    End Function

    ''' <summary>
    ''' The service answers a call that needs no credentials: it hands out its public key.
    ''' </summary>
    Public Function TestAnonymousWebSvcConnectivity() As Boolean
        Dim svc As SpankyWebSvc.srvSpanky = Nothing
        Try
            svc = GetWebSvcInstance(False)
            If svc IsNot Nothing Then Return Len(svc.GetPublicKey()) > 0
        Catch ex As Exception
            DebugEvent("UpdateManager::TestAnonymousWebSvcConnectivity: " & ex.Message)
        Finally
            WebSvcHelpers.CloseSpankyWebSvc(svc)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The service accepts this installation's credentials and returns its customer. The answer
    ''' is kept for CheckCanConnectIntervalMinutes unless bForce.
    ''' </summary>
    Public Function TestAuthenticatedWebSvcConnectivity(ByVal bForce As Boolean) As Boolean
        If bForce OrElse IsStale(_AuthenticatedChecked, Globals.IniSettings.CheckCanConnectIntervalMinutes) Then
            _Authenticated = False
            Dim svc As SpankyWebSvc.srvSpanky = Nothing
            Try
                If IsTokenValid Then
                    svc = GetWebSvcInstance(False)
                    If svc IsNot Nothing Then
                        SetWebSvcCredentials(svc)
                        Dim c As SpankyWebSvc.Customer = svc.GetCustomerRegistrationInfo(Globals.DPDat.CustomerID)
                        _Authenticated = c IsNot Nothing AndAlso GuidsEqual(c.ID, Globals.DPDat.CustomerID)
                    End If
                End If
            Catch ex As Exception
                DebugEvent("UpdateManager::TestAuthenticatedWebSvcConnectivity: " & ex.Message)
            Finally
                WebSvcHelpers.CloseSpankyWebSvc(svc)
            End Try
            _AuthenticatedChecked = DateNow()
        End If
        Return _Authenticated
    End Function

    ''' <summary>
    ''' The service has shut this customer or computer out. Unknown (no enrollment, no answer)
    ''' counts as not blacklisted.
    ''' </summary>
    Public Function IsBlacklisted() As Boolean
        Dim svc As SpankyWebSvc.srvSpanky = Nothing
        Try
            If IsEnrolled Then
                svc = GetWebSvcInstance(False)
                If svc IsNot Nothing Then
                    SetWebSvcCredentials(svc)
                    Return svc.IsCustomerBlacklisted(Globals.DPDat.CustomerID, My.Computer.Name.ToUpper)
                End If
            End If
        Catch ex As Exception
            DebugEvent("UpdateManager::IsBlacklisted: " & ex.Message)
        Finally
            WebSvcHelpers.CloseSpankyWebSvc(svc)
        End Try
        Return False
    End Function

    Private Shared Function IsStale(ByVal dtChecked As Date, ByVal iMinutes As Integer) As Boolean
        Return IsNullDate(dtChecked) OrElse DateNow() >= dtChecked.AddMinutes(iMinutes)
    End Function

#End Region

#Region " Customer, Settings and Cache "

    Public Function GetCustomerInfo() As CustomerInfo
        Dim c As SpankyWebSvc.Customer = GetCacheData(Of SpankyWebSvc.Customer)(enumCacheTable.CustomerInfo)
        If c Is Nothing Then Return Nothing
        Return New CustomerInfo(c)
    End Function

    ''' <summary>
    ''' This computer's update settings, else the site's (no computer name), else the first.
    ''' </summary>
    Public Function GetSettings() As Settings
        Dim all() As SpankyWebSvc.CustomerUpdateSetting = GetCacheData(Of SpankyWebSvc.CustomerUpdateSetting())(enumCacheTable.UpdateSettings)
        If all Is Nothing OrElse all.Length = 0 Then Return Nothing
        Dim found As SpankyWebSvc.CustomerUpdateSetting = Nothing
        For Each s As SpankyWebSvc.CustomerUpdateSetting In all
            If String.Equals(s.ComputerName, My.Computer.Name, StringComparison.OrdinalIgnoreCase) Then Return New Settings(s)
            If found Is Nothing AndAlso Len(s.ComputerName) = 0 Then found = s
        Next
        Return New Settings(If(found, all(0)))
    End Function

    ''' <summary>
    ''' Saves the settings to the service, then reloads them into the cache (which raises
    ''' SettingsChanged). False when the service could not be reached or refused them.
    ''' </summary>
    Public Function SetSettings(ByVal oSettings As Settings) As Boolean
        Dim svc As SpankyWebSvc.srvSpanky = Nothing
        Try
            If oSettings Is Nothing Then Return False
            svc = GetWebSvcInstance(False)
            If svc Is Nothing Then Return False
            SetWebSvcCredentials(svc)
            Dim s As SpankyWebSvc.CustomerUpdateSetting = oSettings.CustomerUpdateSetting
            If Len(s.CustomerID) = 0 Then s.CustomerID = Globals.DPDat.CustomerID
            s.DateUpdated = Date.UtcNow
            svc.SetCustomerUpdateSettings(s)
            RefreshCacheItem(enumCacheTable.UpdateSettings)
            Return True
        Catch ex As Exception
            If SupportMode Then ExceptionHandler.HandleException(ex)
        Finally
            WebSvcHelpers.CloseSpankyWebSvc(svc)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Expires every cache table and reads it again from the service, then raises CacheRefreshed.
    ''' </summary>
    Public Sub ForceCacheRefresh()
        Try
            If DataCache Is Nothing Then Exit Sub
            ' Down times first: the other tables are fetched only outside a down time.
            RefreshCacheItem(enumCacheTable.ServerDownTime)
            For Each id As enumCacheTable In [Enum].GetValues(GetType(enumCacheTable))
                If id <> enumCacheTable.ServerDownTime Then RefreshCacheItem(id)
            Next
            RaiseEvent CacheRefreshed(Me, New UpdateManagerEventArgs)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub RefreshCacheItem(ByVal id As enumCacheTable)
        If DataCache Is Nothing Then Exit Sub
        DataCache(id).Expire()
        Globals.GetCacheData(Of Object)(id)
    End Sub

    Private Sub DataCache_ItemRefreshed(ByVal sender As Object, ByVal e As CacheManager.CacheOperationEventArgs)
        Try
            Dim id As enumCacheTable = e.itemID
            Dim item As CacheItem = DataCache.LastRefreshedItem
            If item Is Nothing OrElse item.ID <> id Then Exit Sub
            Dim data As CacheDataWrapper = item.Read()
            If data Is Nothing OrElse data.Object Is Nothing Then Exit Sub
            Dim sw As New StringWriter
            Dim ser As New XmlSerializer(data.Object.GetType)
            ser.Serialize(sw, data.Object)
            Dim sNew As String = sw.ToString
            Dim sOld As String = Nothing
            SyncLock _CacheSnapshots
                _CacheSnapshots.TryGetValue(id, sOld)
                _CacheSnapshots(id) = sNew
            End SyncLock
            If sOld Is Nothing OrElse sOld = sNew Then Exit Sub
            Select Case id
                Case enumCacheTable.CustomerInfo
                    RaiseEvent CustomerInfoChanged(Me, New UpdateManagerEventArgs)
                Case enumCacheTable.UpdateSettings
                    RaiseEvent SettingsChanged(Me, New UpdateManagerEventArgs)
            End Select
        Catch ex As Exception
            DebugEvent("UpdateManager::DataCache_ItemRefreshed: " & ex.Message)
        End Try
    End Sub

#End Region

#Region " Enrollment "

    ''' <summary>
    ''' Removes the customer ID and password from DP.DAT and forgets the old customer's cached
    ''' data; the key pair stays.
    ''' </summary>
    Public Sub ClearEnrollment()
        Try
            Globals.RefreshDPDatIfNeeded(True)
            Globals.DPDat.SetPropertyValue("CustomerID", "")
            Globals.DPDat.SetPropertyValue("WebSvcPassword", "")
            Globals.DPDat.Encrypt()
            Globals.RefreshDPDatIfNeeded(True)
            If DataCache IsNot Nothing Then DataCache.ClearCache()
            For Each sFile As String In Directory.GetFiles(Globals.IniSettings.CachePath, "*.cache.xml")
                File.Delete(sFile)
            Next
            SyncLock _CacheSnapshots
                _CacheSnapshots.Clear()
            End SyncLock
            _AuthenticatedChecked = NullDate()
            RaiseEvent EnrollmentCleared(Me, New UpdateManagerEventArgs)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the enrollment wizard; when it closes with an enrollment in place, the cache is
    ''' reloaded and EnrollmentCompleted raised (on a thread-pool thread).
    ''' </summary>
    Public Sub LaunchEnrollmentWizard()
        Try
            ' The wizard belongs on the UI thread, also when a second instance's /ENROLL asks.
            If Application.OpenForms.Count > 0 AndAlso Application.OpenForms(0).InvokeRequired Then
                Application.OpenForms(0).BeginInvoke(New MethodInvoker(AddressOf LaunchEnrollmentWizard))
                Exit Sub
            End If
            Dim frm As New frmRegister
            frm.Callback = AddressOf EnrollmentWizardClosed
            frm.Show()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub EnrollmentWizardClosed()
        Try
            Globals.RefreshDPDatIfNeeded(True)
            If IsEnrolled Then
                _AuthenticatedChecked = NullDate()
                ForceCacheRefresh()
                RaiseEvent EnrollmentCompleted(Me, New UpdateManagerEventArgs)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

#Region " History "

    ''' <summary>
    ''' The service's updates for this customer that were downloaded or installed here, plus
    ''' local install records and downloaded files the service no longer lists; newest release
    ''' first.
    ''' </summary>
    Public Function GetUpdateHistory() As List(Of UpdateHistoryItem)
        Dim result As New List(Of UpdateHistoryItem)
        Try
            Dim installs As New InstallHistory
            installs.Load()
            Dim downloads As New DownloadHistory
            downloads.Load(enumDownloadType.Update)
            Dim files As New UpdateFiles(GetCacheData(Of SpankyWebSvc.CustomerUpdateFile4())(enumCacheTable.UpdateFiles4))
            Dim known As New List(Of String)

            For Each f As UpdateFile In files
                If known.Contains(f.ProductUpdateID) Then Continue For
                known.Add(f.ProductUpdateID)
                Dim parts As List(Of UpdateFile) = files.FindAll(Function(x) x.ProductUpdateID = f.ProductUpdateID)
                Dim item As New UpdateHistoryItem(Path.Combine(Globals.IniSettings.UpdatesPath, f.FileName))
                item.ID = f.ProductUpdateID
                item.ProductUpdateID = f.ProductUpdateID
                item.ProductID = f.ProductID
                item.Product = f.ProductName
                item.Version = f.Version
                item.DateReleased = f.FileDate
                item.DusBlurb = f.DusBlurb
                item.HasDocumentation = f.HasDocumentation
                item.ProductNotRequired = f.ProductNotRequired
                Dim dl As DownloadHistoryItem = downloads.Find(Function(d) GuidsEqual(d.ProductUpdateID, f.ProductUpdateID))
                If dl IsNot Nothing Then item.DateReceived = dl.Date
                Dim inst As InstallHistoryItem = installs.Find(Function(i) GuidsEqual(i.ProductUpdateID, f.ProductUpdateID))
                If inst IsNot Nothing Then
                    SetInstalled(item, inst)
                    If inst.InstallStatus <> enumInstallHistoryStatus.Installed AndAlso Not IsProductInstalled(f.ProductID) AndAlso Not f.ProductNotRequired Then
                        item.Status = enumUpdateStatus.Installed_and_Incomplete_and_Product_Missing
                    End If
                ElseIf InstalledVersion(f.ProductID) = f.Version AndAlso Len(f.Version) > 0 Then
                    item.Status = enumUpdateStatus.Installed_but_Not_By_DUS
                ElseIf parts.TrueForAll(Function(p) File.Exists(Path.Combine(Globals.IniSettings.UpdatesPath, p.FileName))) Then
                    item.Status = GetReadyStatus(f, installs)
                Else
                    Continue For
                End If
                result.Add(item)
            Next

            For Each inst As InstallHistoryItem In installs
                If known.Exists(Function(id) GuidsEqual(id, inst.ProductUpdateID)) Then Continue For
                known.Add(inst.ProductUpdateID)
                Dim item As New UpdateHistoryItem(inst.UpdateName)
                item.ProductUpdateID = inst.ProductUpdateID
                item.ProductID = inst.ProductID
                item.Product = inst.Product
                item.Version = inst.Version
                item.DateReleased = inst.DateReleased
                item.DateReceived = inst.DateReceived
                SetInstalled(item, inst)
                item.Status = enumUpdateStatus.Installed_and_Unreleased
                result.Add(item)
            Next

            For Each dl As DownloadHistoryItem In downloads
                If known.Exists(Function(id) GuidsEqual(id, dl.ProductUpdateID)) Then Continue For
                known.Add(dl.ProductUpdateID)
                Dim sFile As String = Path.Combine(Globals.IniSettings.UpdatesPath, dl.UpdateName)
                If Not File.Exists(sFile) Then Continue For
                Dim item As New UpdateHistoryItem(sFile)
                item.ProductUpdateID = dl.ProductUpdateID
                item.DateReceived = dl.Date
                item.Status = enumUpdateStatus.Not_Installed_and_Unreleased
                result.Add(item)
            Next

            result.Sort(New UpdateHistoryItem.ByDateReleasedComparer)
            result.Reverse()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Return result
    End Function

    Private Shared Sub SetInstalled(ByVal item As UpdateHistoryItem, ByVal inst As InstallHistoryItem)
        item.DateInstalled = inst.Date
        item.InstallType = inst.InstallType
        item.DataFileName = inst.FileName
        item.Status = If(inst.InstallStatus = enumInstallHistoryStatus.Installed, enumUpdateStatus.Installed, enumUpdateStatus.Installed_and_Incomplete)
    End Sub

    ''' <summary>
    ''' A downloaded update may be installed once its product is here (unless it needs none) and
    ''' every update it depends on is installed.
    ''' </summary>
    Private Function GetReadyStatus(ByVal f As UpdateFile, ByVal installs As InstallHistory) As enumUpdateStatus
        If Not IsValidUpdateFile(Path.Combine(Globals.IniSettings.UpdatesPath, f.FileName)) Then Return enumUpdateStatus.Not_Installed_Bad_Signature
        If Not f.ProductNotRequired AndAlso Not IsProductInstalled(f.ProductID) Then Return enumUpdateStatus.Not_Installed_and_Product_Missing
        If f.Dependencies IsNot Nothing Then
            For Each dep As SpankyWebSvc.CustomerUpdateFileDependency In f.Dependencies
                If Len(dep.DependsOnProductUpdateID) > 0 AndAlso Not installs.Exists(Function(i) GuidsEqual(i.ProductUpdateID, dep.DependsOnProductUpdateID)) Then
                    Return enumUpdateStatus.Not_Installed_and_Prerequisites_Missing
                End If
            Next
        End If
        Return If(f.SupportInstallOnly, enumUpdateStatus.Ready_To_Install_By_Support, enumUpdateStatus.Ready_To_Install)
    End Function

    Private Function GetProductFiles(ByVal sProductID As String) As List(Of ProductFile)
        Dim all As New ProductFiles(GetCacheData(Of SpankyWebSvc.ProductFile())(enumCacheTable.ProductFiles))
        Return all.FindAll(Function(p) GuidsEqual(p.ProductID, sProductID))
    End Function

    ''' <summary>
    ''' A product is installed when one of its install-indicator files is in place.
    ''' </summary>
    Private Function IsProductInstalled(ByVal sProductID As String) As Boolean
        Return GetProductFiles(sProductID).Exists(Function(p) p.InstallIndicator AndAlso File.Exists(p.InstalledPath))
    End Function

    ''' <summary>
    ''' The file version of the product's version-master file, "" when there is none.
    ''' </summary>
    Private Function InstalledVersion(ByVal sProductID As String) As String
        Dim master As ProductFile = GetProductFiles(sProductID).Find(Function(p) p.VersionMaster AndAlso File.Exists(p.InstalledPath))
        If master Is Nothing Then Return ""
        Return If(FileVersionInfo.GetVersionInfo(master.InstalledPath).FileVersion, "")
    End Function

    Public Function GetUpdatesReadyToInstall() As List(Of UpdateHistoryItem)
        Return GetUpdatesReadyToInstall(GetUpdateHistory())
    End Function

    ''' <summary>
    ''' Updates ready to install here, oldest release first (the order to install them in); those
    ''' only support may install count in support mode.
    ''' </summary>
    Public Function GetUpdatesReadyToInstall(ByVal history As List(Of UpdateHistoryItem)) As List(Of UpdateHistoryItem)
        Dim result As List(Of UpdateHistoryItem) = history.FindAll(Function(h) h.Status = enumUpdateStatus.Ready_To_Install OrElse (SupportMode AndAlso h.Status = enumUpdateStatus.Ready_To_Install_By_Support))
        result.Sort(New UpdateHistoryItem.ByDateReleasedComparer)
        Return result
    End Function

    Public Function GetUpdatesInstalled(ByVal history As List(Of UpdateHistoryItem)) As List(Of UpdateHistoryItem)
        Dim result As List(Of UpdateHistoryItem) = history.FindAll(Function(h) h.Installed)
        result.Sort(New UpdateHistoryItem.ByDateInstalledComparer)
        result.Reverse()
        Return result
    End Function

    ''' <summary>
    ''' Forgets the local install records of the update; a downloaded file the service no longer
    ''' lists is deleted too.
    ''' </summary>
    Public Sub DeleteHistoryItem(ByVal item As UpdateHistoryItem)
        Try
            Dim installs As New InstallHistory
            installs.Load()
            For Each inst As InstallHistoryItem In installs
                If GuidsEqual(inst.ProductUpdateID, item.ProductUpdateID) Then inst.Delete()
            Next
            If item.Status = enumUpdateStatus.Not_Installed_and_Unreleased AndAlso File.Exists(item.FileName) Then
                File.Delete(item.FileName)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The release notes of the update as the MHTML the service keeps, "" when there are none.
    ''' </summary>
    Public Function GetReleaseNotesForUpdate(ByVal item As UpdateHistoryItem) As String
        Dim svc As SpankyWebSvc.srvSpanky = Nothing
        Try
            svc = GetWebSvcInstance(False)
            If svc IsNot Nothing Then
                SetWebSvcCredentials(svc)
                Return If(svc.GetProductUpdateDocumentationMHTML(item.ProductUpdateID), "")
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        Finally
            WebSvcHelpers.CloseSpankyWebSvc(svc)
        End Try
        Return ""
    End Function

#End Region

#Region " Computer Data and Licence "

    ''' <summary>
    ''' Tells the service about this computer: the computer itself, its licence constraint
    ''' values, the installed product files and, where the site uses a database, its SQL Server.
    ''' Calls that fail wait in the web-call queue, which each refresh first replays when the
    ''' service can be reached.
    ''' </summary>
    Public Sub RefreshComputerData()
        Try
            If Not IsEnrolled Then Exit Sub
            If CanConnect() Then WebSvcQueue.Flush()
            Dim sComputer As String = My.Computer.Name.ToUpper
            Dim computer As New SpankyWebSvc.CustomerComputer
            computer.CustomerID = Globals.DPDat.CustomerID
            computer.ComputerName = sComputer
            computer.OperatingSystem = Environment.OSVersion.ToString
            computer.ConsoleVersion = If(Reflection.Assembly.GetEntryAssembly(), GetType(UpdateManager).Assembly).GetName.Version.ToString
            computer.DateUpdated = DateNow()
            WebSvcQueue.AddCall("SetCustomerComputer", New Object() {computer})

            Dim names As New List(Of String), keys As New List(Of String()), values As New List(Of String())
            For Each t As Type In GetType(Licensing.Constraints.SystemConstraint).Assembly.GetTypes()
                If t.IsAbstract OrElse Not t.IsSubclassOf(GetType(Licensing.Constraints.SystemConstraint)) OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
                Dim c As Licensing.Constraints.SystemConstraint = CType(Activator.CreateInstance(t), Licensing.Constraints.SystemConstraint)
                Dim available() As String = c.GetAvailable()
                Dim sKey As String = c.GetConstraintValues().Keys.FirstOrDefault()
                If available Is Nothing OrElse available.Length = 0 OrElse sKey Is Nothing Then Continue For
                names.Add(t.Name)
                keys.Add(Enumerable.Repeat(sKey, available.Length).ToArray)
                values.Add(available)
            Next
            WebSvcQueue.AddCall("SetCustomerComputerConstraints", New Object() {sComputer, names.ToArray, keys.ToArray, values.ToArray})

            Dim productFiles As New List(Of SpankyWebSvc.CustomerProductFile)
            For Each pf As ProductFile In New ProductFiles(GetCacheData(Of SpankyWebSvc.ProductFile())(enumCacheTable.ProductFiles))
                Dim sPath As String = pf.InstalledPath
                If Len(sPath) = 0 OrElse Not File.Exists(sPath) Then Continue For
                Dim cpf As New SpankyWebSvc.CustomerProductFile
                cpf.CustomerID = Globals.DPDat.CustomerID
                cpf.ComputerName = sComputer
                cpf.ProductID = pf.ProductID
                cpf.Path = pf.Path
                cpf.Version = If(FileVersionInfo.GetVersionInfo(sPath).FileVersion, "")
                cpf.FileDate = File.GetLastWriteTime(sPath)
                productFiles.Add(cpf)
            Next
            WebSvcQueue.AddCall("SetCustomerProductFiles", New Object() {productFiles.ToArray})

            If Globals.IniSettings.UseDB AndAlso Len(Globals.IniSettings.DolDBServer) > 0 Then
                Dim db As Utility.Data.Database = Utility.Data.DatabaseFactory.GetDatabase(Utility.Data.Providers.enumDataProviderType.SQLServer, GetMisarioPlatformConnectString("", "", "", ""))
                Dim sVersion As String = CStr(db.ExecuteScalar("SELECT @@VERSION"))
                Dim iSizeMB As Integer = CInt(db.ExecuteScalar("SELECT SUM(size) / 128 FROM sys.database_files"))
                WebSvcQueue.AddCall("SetCustomerSQLServerVersion", New Object() {sVersion, iSizeMB})
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Public Sub ScheduleNextRefreshComputerDataTask()
        ScheduleTask(New RefreshComputerDataTask("Refresh Computer Data Task", DateNow().AddMinutes(Globals.IniSettings.RefreshComputerDataIntervalMinutes), Me))
    End Sub

    ''' <summary>
    ''' Downloads the licence unless the one on disk is younger than LicenseRefreshIntervalMinutes
    ''' (bForce: always). A refused or failed download leaves the licence file as it was; the
    ''' licence refresh task tries again.
    ''' </summary>
    Public Sub RefreshLicenseData(ByVal bForce As Boolean)
        Try
            If IsEnrolled Then Call New WebSvcProxy().GetLicense(bForce)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces this manager's earlier task of the same name, so each job is scheduled once.
    ''' </summary>
    Private Sub ScheduleTask(ByVal task As ScheduledTask)
        SyncLock _Tasks
            For Each old As IScheduledTask In _Tasks.FindAll(Function(t) t.Name = task.Name)
                ScheduledTaskEngine.Remove(old)
                _Tasks.Remove(old)
            Next
            _Tasks.Add(task)
        End SyncLock
        ScheduledTaskEngine.Add(task)
    End Sub

    ''' <summary>
    ''' Takes this manager's tasks off the schedule and stops listening to the cache.
    ''' </summary>
    Public Sub [Stop]()
        Try
            SyncLock _Tasks
                For Each t As IScheduledTask In _Tasks
                    ScheduledTaskEngine.Remove(t)
                Next
                _Tasks.Clear()
            End SyncLock
            If DataCache IsNot Nothing Then RemoveHandler DataCache.ItemRefreshed, AddressOf DataCache_ItemRefreshed
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

End Class
