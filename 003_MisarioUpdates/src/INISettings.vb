' Reads the update service's settings from the "Environment" and "Updates" INI sections into
' private fields and exposes them as read-only properties. Load must run in order: the SYS value
' fixes the local system path, which sets the local data path and the default working folder, and
' the working folder (turned into a UNC name when it is not local) sets the server data path. The
' many folder properties build on those roots and create their directory on every read. The
' constructor calls Load once and then watches the primary INI file, so an edit to it runs Load
' again under a lock and raises Loaded.
#Region " Imports "

Imports System.Reflection
Imports System.IO

Imports Misario.Utility
Imports Misario.Utility.IO
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions
Imports Misario.Utility.Net

#End Region

Public Class INISettings

#Region " Private Constants "

	''' <summary>
	''' Load reads paths and database settings from this section and everything else from
	''' UPDATES_SECTION.
	''' </summary>
	Private Const ENVIRONMENT_SECTION As String = "Environment"
	Private Const UPDATES_SECTION As String = "Updates"

	''' <summary>
	''' Minute-based defaults; 1440 is 24 × 60. Load uses each one both as the INI default and as
	''' the replacement for any value of zero or less.
	''' </summary>
	Private Const DEFAULT_REFRESH_COMPUTER_DATA_INTERVAL_MINUTES As Int32 = 1440	'24 Hours
	Private Const DEFAULT_START_DOWNLOADS_INTERVAL_MINUTES As Int32 = 60

	Private Const DEFAULT_LOCK_LIFETIME_MINUTES As Int32 = 360		'6 Hours
	Private Const DEFAULT_DOWNLOAD_LOCK_LIFETIME_MINUTES As Int32 = 1440	'24 Hours
	''' <summary>
	''' The two cache defaults use different units, minutes and days. Load resets them only when
	''' negative, so a configured zero is kept.
	''' </summary>
	Private Const DEFAULT_CACHE_MINIMUM_LIFETIME_MINUTES As Int32 = 360	'6 Hours
	Private Const DEFAULT_CACHE_MAXIMUM_LIFETIME_DAYS As Int32 = 7			'7 Days
	''' <summary>
	''' Load passes booleans to GetValueBool as CInt(...).ToString, so False becomes "0".
	''' </summary>
	Private Const DEFAULT_INCLUDE_SMALL_REMINDER_PERIODS As Boolean = False
	Private Const DEFAULT_SKIP_FILE_SECURITY_CHECKS As Boolean = False
	Private Const DEFAULT_CONSOLE_REFRESH_INTERVAL_MINUTES As Int32 = 10
	Private Const DEFAULT_LICENSE_REFRESH_INTERVAL_MINUTES As Int32 = 4320	'3 Days
	Private Const DEFAULT_INSTALL_TIMEOUT_MINUTES As Int32 = 60

	Private Const DEFAULT_REFRESH_CAN_CONNECT_INTERVAL_MINUTES As Int32 = 10
	Private Const DEFAULT_REFRESH_IS_INTERNET_AVAILABLE_MINUTES As Int32 = 10

	''' <summary>
	''' 168 hours is 7 × 24. Load reads this value without a range check, so zero or negative values
	''' pass through.
	''' </summary>
	Private Const DEFAULT_SITE_INFO_CHECK_INTERVAL_HOURS As Int32 = 168				'1 Week

	Private Const DEFAULT_CHECK_FOR_NEW_MESSAGES_INTERVAL_MINUTES As Int32 = 120	'2 Hours

	''' <summary>
	''' Also restored by Load when the configured WebServiceUri is an empty string.
	''' </summary>
	Private Const DEFAULT_WEB_SERVICE_URI As String = "https://update.vendor.example/ortho/srvSpanky.asmx"

#End Region

#Region " Private Variables "

	Private _DebugMode As Boolean
	''' <summary>
	''' These initializers only hold until the constructor's call to Load overwrites each field from
	''' the INI.
	''' </summary>
	Private _WebServiceUri As String = DEFAULT_WEB_SERVICE_URI
	Private _WorkingPath As String = ""
	Private _LocalDataPath As String = ""
	Private _CacheMaximumLifetimeDays As Double = DEFAULT_CACHE_MAXIMUM_LIFETIME_DAYS
	Private _CacheMinimumLifetimeMinutes As Double = DEFAULT_CACHE_MINIMUM_LIFETIME_MINUTES

	Private _ProxyServer As String = ""
	Private _ProxyPort As Integer = 0
	Private _ProxyUsername As String = ""
	Private _ProxyPassword As String = ""
	Private _ServerDataPath As String = ""
	Private _LocalSystemPath As String = ""

	Private _SiteInfoCheckIntervalHours As Integer = DEFAULT_SITE_INFO_CHECK_INTERVAL_HOURS
	Private _ConsoleRefreshIntervalMinutes As Integer = DEFAULT_CONSOLE_REFRESH_INTERVAL_MINUTES
	Private _LicenseRefreshIntervalMinutes As Integer = DEFAULT_LICENSE_REFRESH_INTERVAL_MINUTES
	Private _CheckForNewMessagesIntervalMinutes As Integer = DEFAULT_CHECK_FOR_NEW_MESSAGES_INTERVAL_MINUTES
	Private _RefreshComputerDataIntervalMinutes As Integer = DEFAULT_REFRESH_COMPUTER_DATA_INTERVAL_MINUTES
	Private _StartDownloadsIntervalMinutes As Integer = DEFAULT_START_DOWNLOADS_INTERVAL_MINUTES
	Private _LockLifetimeMinutes As Integer = DEFAULT_LOCK_LIFETIME_MINUTES
	Private _CheckCanConnectIntervalMinutes As Integer = DEFAULT_REFRESH_CAN_CONNECT_INTERVAL_MINUTES
	Private _CheckIsInternetAvailableIntervalMinutes As Integer = DEFAULT_REFRESH_IS_INTERNET_AVAILABLE_MINUTES
	Private _DownloadLockLifetimeMinutes As Integer = DEFAULT_DOWNLOAD_LOCK_LIFETIME_MINUTES
	''' <summary>
	''' The 10-minute default is a literal here and twice more in Load, as the INI default and as
	''' the fallback for values of zero or less; change all three together.
	''' </summary>
	Private _InstallTimeoutMinutes As Integer = 10

	Private _IncludeSmallReminderPeriods As Boolean = DEFAULT_INCLUDE_SMALL_REMINDER_PERIODS
	Private _SkipFileSecurityChecks As Boolean = DEFAULT_SKIP_FILE_SECURITY_CHECKS

	Private _DisableUpdateDownloads As Boolean = False
	Private _DisableRemoteTaskDownloads As Boolean = False

	Private _DisableInstalls As Boolean = False
	Private _DisableRemoteTasks As Boolean = False

	Private _DisableDigitalSignatureVerification As Boolean = False
	Private _OfflineDigitalSignatureVerification As Boolean = False
	''' <summary>
	''' This is the only flag that starts True; Load passes -1, which is VB's True, as its default.
	''' </summary>
	Private _DeleteUpdateFilesWithInvalidSignature As Boolean = True

	Private _InternetAlwaysAvailable As Boolean = False
	Private _UseDB As Boolean = False

	Private _DolDBServer As String = ""

	''' <summary>
	''' Created by the constructor only when the INI folder and file pass the access checks;
	''' otherwise it stays Nothing and edits to the INI are never picked up.
	''' </summary>
	Private WithEvents _Watcher As FileSystemWatcher
	''' <summary>
	''' Serializes reloads started by watcher events so two Load calls cannot interleave their field
	''' writes.
	''' </summary>
	Private ReadOnly _LoadLock As New Object

#End Region

#Region " Custom Event - Loaded "

	Public Event Loaded As EventHandler

	''' <summary>
	''' LoadedEvent is the hidden delegate field VB declares for the Loaded event. It is Nothing
	''' until a handler is attached, so the check skips raising with no listeners.
	''' </summary>
	Protected Overridable Sub OnLoaded()
		If IsNothing( LoadedEvent) = False Then
			RaiseEvent Loaded(Me, EventArgs.Empty)
		End If
	End Sub

#End Region

#Region " Properties "


	''' <summary>
	''' The CanOverride marker sits only on properties backed directly by INI values; no code in
	''' this class reads it.
	''' </summary>
	<CanOverride()>
	ReadOnly Property CheckCanConnectIntervalMinutes() As Integer
		Get
			Return _CheckCanConnectIntervalMinutes
		End Get
	End Property


	<CanOverride()>
	ReadOnly Property CheckIsInternetAvailableIntervalMinutes() As Integer
		Get
			Return _CheckIsInternetAvailableIntervalMinutes
		End Get
	End Property


	<CanOverride()>
	ReadOnly Property CheckForNewMessagesIntervalMinutes() As Integer
		Get
			Return _CheckForNewMessagesIntervalMinutes
		End Get
	End Property

	''' <summary>
	''' Reading this creates ServerDataPath, then Updates, then Validators, because each getter in
	''' the chain ensures its own directory.
	''' </summary>
	ReadOnly Property DigitalSigValidatorPath() As String
		Get
			Dim _DigitalSigValidatorPath As String = Path.Combine(Me.UpdatesPath, "Validators")
			IOHelpers.EnsureDirectoryExists(_DigitalSigValidatorPath, Globals.SupportMode)
			Return _DigitalSigValidatorPath
		End Get
	End Property

	''' <summary>
	''' Builds the path through the global Globals.IniSettings instance rather than Me, from the
	''' customer ID. For example, ID "123" gives &lt;WorkingPath&gt;\DPDAT\123.lic. Only the working
	''' folder is ensured; DPDAT is not created here.
	''' </summary>
	ReadOnly Property LicenseFilePath As String
		Get
			Return Path.Combine(Path.Combine(Globals.IniSettings.WorkingPath, "DPDAT"), Globals.DPDat.CustomerID & ".lic")
		End Get
	End Property

	<CanOverride()>
	ReadOnly Property DolDBServer As String
		Get
			Return _DolDBServer
		End Get
	End Property

	<CanOverride()>
	ReadOnly Property UseDB As Boolean
		Get
			Return _UseDB
		End Get
	End Property

	<CanOverride()>
	ReadOnly Property InstallTimeoutMinutes() As Int32
		Get
			Return _InstallTimeoutMinutes
		End Get
	End Property

  
	<CanOverride()>
	ReadOnly Property SiteInfoCheckIntervalHours() As Int32
		Get
			Return _SiteInfoCheckIntervalHours
		End Get
	End Property

	<CanOverride()> ReadOnly Property InternetAlwaysAvailable() As Boolean
		Get
			Return _InternetAlwaysAvailable
		End Get
	End Property

	<CanOverride()> ReadOnly Property DisableUpdateDownloads() As Boolean
		Get
			Return _DisableUpdateDownloads
		End Get
	End Property

	<CanOverride()> ReadOnly Property DeleteUpdateFilesWithInvalidSignature() As Boolean
		Get
			Return _DeleteUpdateFilesWithInvalidSignature
		End Get
	End Property

	<CanOverride()> ReadOnly Property DisableRemoteTaskDownloads() As Boolean
		Get
			Return _DisableRemoteTaskDownloads
		End Get
	End Property

	<CanOverride()> ReadOnly Property DisableDigitalSignatureVerification() As Boolean
		Get
			Return _DisableDigitalSignatureVerification
		End Get
	End Property

	<CanOverride()> ReadOnly Property OfflineDigitalSignatureVerification() As Boolean
		Get
			Return _OfflineDigitalSignatureVerification
		End Get
	End Property

	<CanOverride()> ReadOnly Property DisableInstalls() As Boolean
		Get
			Return _DisableInstalls
		End Get
	End Property

	<CanOverride()> ReadOnly Property DisableRemoteTasks() As Boolean
		Get
			Return _DisableRemoteTasks
		End Get
	End Property

	ReadOnly Property IsWtsClient() As String
		Get
			' IIf evaluates both arguments, so WTS.ClientName is read even outside a terminal
			' session. The result is text such as "Yes [NAME]" or "No".
			Return IIf(WTS.IsWTS, "Yes [" & WTS.ClientName & "]", "No")
		End Get
	End Property

	ReadOnly Property IsConsoleSession() As String
		Get
			Return IIf(WTS.IsConsoleSession, "Yes", "No")
		End Get
	End Property

	<CanOverride()> ReadOnly Property ConsoleRefreshIntervalMinutes() As Int32
		Get
			Return _ConsoleRefreshIntervalMinutes
		End Get
	End Property

	<CanOverride()> ReadOnly Property LicenseRefreshIntervalMinutes() As Int32
		Get
			Return _LicenseRefreshIntervalMinutes
		End Get
	End Property

	<CanOverride()> ReadOnly Property IncludeSmallReminderPeriods() As Boolean
		Get
			Return _IncludeSmallReminderPeriods
		End Get
	End Property

	<CanOverride()> ReadOnly Property SkipFileSecurityChecks() As Boolean
		Get
			Return _SkipFileSecurityChecks
		End Get
	End Property

	<CanOverride()> ReadOnly Property ProxyServer() As String
		Get
			Return _ProxyServer
		End Get
	End Property

	<CanOverride()> ReadOnly Property ProxyPort() As Integer
		Get
			Return _ProxyPort
		End Get
	End Property

	<CanOverride()> ReadOnly Property ProxyUsername() As String
		Get
			Return _ProxyUsername
		End Get
	End Property

	<CanOverride()> ReadOnly Property ProxyPassword() As String
		Get
			Return _ProxyPassword
		End Get
	End Property

	''' <summary>
	''' Kept as Double, so fractional minutes from the INI are allowed.
	''' </summary>
	<CanOverride()> ReadOnly Property CacheMinimumLifetimeMinutes() As Double
		Get
			Return _CacheMinimumLifetimeMinutes
		End Get
	End Property

	<CanOverride()> ReadOnly Property CacheMaximumLifetimeDays() As Double
		Get
			Return _CacheMaximumLifetimeDays
		End Get
	End Property

	ReadOnly Property CachePath() As String
		Get
			' Like the other folder properties, this recomputes the path and checks or creates the
			' directory on every read, so each access touches the file system.
			Dim _CachePath As String = Path.Combine(Me.ServerDataPath, "Cache")
			IOHelpers.EnsureDirectoryExists(_CachePath, Globals.SupportMode)
			Return _CachePath
		End Get
	End Property

	ReadOnly Property UpdatesPath() As String
		Get
			Dim _UpdatesPath As String = Path.Combine(Me.ServerDataPath, "Updates")
			IOHelpers.EnsureDirectoryExists(_UpdatesPath, Globals.SupportMode)
			Return _UpdatesPath
		End Get
	End Property

	ReadOnly Property LocalRemoteTasksPath() As String
		Get
			' Folders named Local* sit under LocalDataPath (LocalSystemPath\DUS), while Server*
			' folders and the cache sit under ServerDataPath on the working path, which may be a
			' UNC share.
			Dim _RemoteTasksPath As String = Path.Combine(Me.LocalDataPath, "RemoteTasks")
			IOHelpers.EnsureDirectoryExists(_RemoteTasksPath, Globals.SupportMode)
			Return _RemoteTasksPath
		End Get
	End Property

	ReadOnly Property ServerRemoteTasksPath() As String
		Get
			Dim _RemoteTasksPath As String = Path.Combine(Me.ServerDataPath, "RemoteTasks")
			IOHelpers.EnsureDirectoryExists(_RemoteTasksPath, Globals.SupportMode)
			Return _RemoteTasksPath
		End Get
	End Property

	ReadOnly Property DusUpdaterPath() As String
		Get
			' Unlike most path properties, this neither checks nor creates anything; it only joins
			' the file name onto LocalSystemPath.
			Return Path.Combine(Me.LocalSystemPath, "DusUpdater.exe")
		End Get
	End Property

	ReadOnly Property ConsoleLogFilePath() As String
		Get
			' The [[yyyyMM]] and [[yyyyMMdd]] tokens are left as literal text for whoever uses the
			' path to replace. Only LogPath is created here, not the monthly subfolder.
			Dim _LogFilePath As String = Path.Combine(Me.LogPath, "[[yyyyMM]]")
			Return Path.Combine(_LogFilePath, "DUSErrorLog[[yyyyMMdd]].csv")
		End Get
	End Property

	ReadOnly Property LocksPath() As String
		Get
			Dim _LocksPath As String = Path.Combine(Me.ServerDataPath, "Locks")
			IOHelpers.EnsureDirectoryExists(_LocksPath, Globals.SupportMode)
			Return _LocksPath
		End Get
	End Property

	ReadOnly Property LogPath() As String
		Get
			Dim _LogPath As String = Path.Combine(Me.LocalDataPath, "ErrorLogs")
			IOHelpers.EnsureDirectoryExists(_LogPath, Globals.SupportMode)
			Return _LogPath
		End Get
	End Property

	ReadOnly Property RemoteTaskTicklerPath() As String
		Get
			' Nested two levels, so reading it creates LocalDataPath\Ticklers and then
			' RemoteTasks.
			Dim _RemoteTasksPath As String = Path.Combine(Me.LocalTicklerPath, "RemoteTasks")
			IOHelpers.EnsureDirectoryExists(_RemoteTasksPath, Globals.SupportMode)
			Return _RemoteTasksPath
		End Get
	End Property

	ReadOnly Property LocalTicklerPath() As String
		Get
			Dim _TicklerPath As String = Path.Combine(Me.LocalDataPath, "Ticklers")
			IOHelpers.EnsureDirectoryExists(_TicklerPath, Globals.SupportMode)
			Return _TicklerPath				
		End Get
	End Property

	''' <summary>
	''' Received and Expired live under the server-side MessageStorePath, while Sent is under the
	''' local MessageHistoryPath.
	''' </summary>
	<HideFromUser()> ReadOnly Property MessageReceivedPath() As String
		Get
			Dim _MessageReceivedPath As String = Path.Combine(Me.MessageStorePath, "Received")
			IOHelpers.EnsureDirectoryExists(_MessageReceivedPath, Globals.SupportMode)
			Return _MessageReceivedPath
		End Get
	End Property

	<HideFromUser()> ReadOnly Property MessageSentPath() As String
		Get
			Dim _MessageSentPath As String = Path.Combine(Me.MessageHistoryPath, "Sent")
			IOHelpers.EnsureDirectoryExists(_MessageSentPath, Globals.SupportMode)
			Return _MessageSentPath
		End Get
	End Property

	<HideFromUser()> ReadOnly Property MessageExpiredPath() As String
		Get
			Dim _MessageExpiredPath As String = Path.Combine(Me.MessageStorePath, "Expired")
			IOHelpers.EnsureDirectoryExists(_MessageExpiredPath, Globals.SupportMode)
			Return _MessageExpiredPath
		End Get
	End Property

	<HideFromUser()> ReadOnly Property MessageStorePath() As String
		Get
			Dim _MessageStorePath As String = Path.Combine(Me.ServerDataPath, "Messages")
			IOHelpers.EnsureDirectoryExists(_MessageStorePath, Globals.SupportMode)
			Return _MessageStorePath
		End Get
	End Property

	<HideFromUser()> ReadOnly Property MessageHistoryPath() As String
		Get
			Dim _MessageHistoryPath As String = Path.Combine(Me.LocalDataPath, "MessageHistory")
			IOHelpers.EnsureDirectoryExists(_MessageHistoryPath, Globals.SupportMode)
			Return _MessageHistoryPath
		End Get
	End Property

	ReadOnly Property InstallHistoryPath() As String
		Get
			Dim _InstallHistoryPath As String = Path.Combine(Me.LocalDataPath, "InstallHistory")
			IOHelpers.EnsureDirectoryExists(_InstallHistoryPath, Globals.SupportMode)

			Return _InstallHistoryPath
		End Get
	End Property

	ReadOnly Property WebServiceCallQueuePath() As String
		Get
			Dim _WebServiceCallQueuePath As String = Path.Combine(Me.ServerDataPath, "WebServiceCallQueue")
			IOHelpers.EnsureDirectoryExists(_WebServiceCallQueuePath, Globals.SupportMode)

			Return _WebServiceCallQueuePath
		End Get
	End Property

	ReadOnly Property DownloadHistoryPath() As String
		Get
			Dim _DownloadHistoryPath As String = Path.Combine(Me.ServerDataPath, "DownloadHistory")
			IOHelpers.EnsureDirectoryExists(_DownloadHistoryPath, Globals.SupportMode)

			Return _DownloadHistoryPath
		End Get
	End Property

	ReadOnly Property ServerRemoteTaskHistoryPath() As String
		Get
			Dim _RemoteTaskHistoryPath As String = Path.Combine(Me.ServerDataPath, "RemoteTaskHistory")
			IOHelpers.EnsureDirectoryExists(_RemoteTaskHistoryPath, Globals.SupportMode)

			Return _RemoteTaskHistoryPath
		End Get
	End Property

	ReadOnly Property ServerRemoteTaskHistoryResultsPath() As String
		Get
			' Reading this first creates ServerRemoteTaskHistoryPath through that property's
			' getter, then the Results subfolder.
			Dim _RemoteTaskResultsPath As String = Path.Combine(Me.ServerRemoteTaskHistoryPath, "Results")
			IOHelpers.EnsureDirectoryExists(_RemoteTaskResultsPath, Globals.SupportMode)

			Return _RemoteTaskResultsPath
		End Get
	End Property

	ReadOnly Property LocalRemoteTaskHistoryPath() As String
		Get
			Dim _RemoteTaskHistoryPath As String = Path.Combine(Me.LocalDataPath, "RemoteTaskHistory")
			IOHelpers.EnsureDirectoryExists(_RemoteTaskHistoryPath, Globals.SupportMode)

			Return _RemoteTaskHistoryPath
		End Get
	End Property

	ReadOnly Property LocalRemoteTaskHistoryResultsPath() As String
		Get
			' Local twin of the server results folder, rooted at LocalDataPath instead.
			Dim _RemoteTaskResultsPath As String = Path.Combine(Me.LocalRemoteTaskHistoryPath, "Results")
			IOHelpers.EnsureDirectoryExists(_RemoteTaskResultsPath, Globals.SupportMode)

			Return _RemoteTaskResultsPath
		End Get
	End Property

	<CanOverride()> ReadOnly Property LocalSystemPath() As String
		Get
			' Set from the INI SYS value or the calling assembly's folder; it is not checked or
			' created here.
			Return _LocalSystemPath
		End Get
	End Property

	<CanOverride()> ReadOnly Property WorkingPath() As String
		Get
			' After Load this may be a UNC name rather than the path written in the INI.
			Dim path As String = _WorkingPath
			IOHelpers.EnsureDirectoryExists(path, Globals.SupportMode)
			Return path
		End Get
	End Property

	ReadOnly Property LocalDataPath() As String
		Get
			Dim path As String = _LocalDataPath
			IOHelpers.EnsureDirectoryExists(path, Globals.SupportMode)
			Return path
		End Get
	End Property

	ReadOnly Property ServerDataPath() As String
		Get
			' Equals WorkingPath\Data\DUS as computed by Load, so it follows any UNC conversion of
			' the working path.
			Dim path As String = _ServerDataPath
			IOHelpers.EnsureDirectoryExists(path, Globals.SupportMode)
			Return path
		End Get
	End Property

	<CanOverride()> ReadOnly Property DebugMode() As Boolean
		Get
			Return _DebugMode
		End Get
	End Property

	<CanOverride()> ReadOnly Property WebServiceUri() As String
		Get
			Return _WebServiceUri
		End Get
	End Property

	<CanOverride()> ReadOnly Property RefreshComputerDataIntervalMinutes() As Int32
		Get
			Return _RefreshComputerDataIntervalMinutes
		End Get
	End Property

	<CanOverride()> ReadOnly Property StartDownloadsIntervalMinutes() As Int32
		Get
			Return _StartDownloadsIntervalMinutes
		End Get
	End Property

	<CanOverride()> ReadOnly Property LockLifetimeMinutes() As Int32
		Get
			Return _LockLifetimeMinutes
		End Get
	End Property

	<CanOverride()> ReadOnly Property DownloadLockLifetimeMinutes() As Int32
		Get
			Return _DownloadLockLifetimeMinutes
		End Get
	End Property

#End Region

#Region " Public Methods "

	''' <summary>
	''' Runs from the constructor and again on each INI change. Field order matters because later
	''' paths depend on earlier ones. It ends with a write probe on the server data folder and the
	''' Loaded event.
	''' </summary>
	Public Sub Load()

		' The default is passed as the text "0" here, while most later GetValueBool calls pass the
		' integer 0.
		Me._DebugMode = INIHelpers.GetValueBool("DebugMode", UPDATES_SECTION, "0")

		Me._CacheMinimumLifetimeMinutes = INIHelpers.GetValueDbl("CacheMinimumLifetimeMinutes", UPDATES_SECTION, DEFAULT_CACHE_MINIMUM_LIFETIME_MINUTES.ToString)
		Me._CacheMaximumLifetimeDays = INIHelpers.GetValueDbl("CacheMaximumLifetimeDays", UPDATES_SECTION, DEFAULT_CACHE_MAXIMUM_LIFETIME_DAYS.ToString)

		'set the local system path to where Dus* is running.
		'This may not be the 'final' local system path
		Me._LocalSystemPath = INIHelpers.GetValueStr("SYS", ENVIRONMENT_SECTION, Path.GetDirectoryName(System.Reflection.Assembly.GetCallingAssembly.Location))

		' Not read from the INI: it is always LocalSystemPath\DUS, so it must be set after the SYS
		' read above.
		Me._LocalDataPath = Path.Combine(Me._LocalSystemPath, "DUS")
		' With SYS = C:\App and no "working" key, the default is C:\App\Working.
		Me._WorkingPath = INIHelpers.GetValueStr("working", ENVIRONMENT_SECTION, _LocalSystemPath & Path.DirectorySeparatorChar & "Working")
		Try
			' When the working path is not local, it is replaced by its UNC name. If this throws,
			' the error is handled and the INI value stays in place.
			Dim path As UNCPath = UNCPath.GetUNCPath(_WorkingPath)
			If path.IsLocal = False Then _WorkingPath = path.UNCName

			path.Dispose()
			path = Nothing
		Catch ex As Exception
			ExceptionHandler.HandleException(ex)
		End Try
		Me._UseDB = INIHelpers.GetValueBool("UseDB", ENVIRONMENT_SECTION, 0)
		Me._DolDBServer = INIHelpers.GetValueStr("DolDBServer", ENVIRONMENT_SECTION, "")

		' Computed after the UNC step so the server data folder inherits the UNC form, e.g.
		' \\srv\share\Working\Data\DUS.
		Me._ServerDataPath = Path.Combine(Me._WorkingPath, "Data" & Path.DirectorySeparatorChar & "DUS")
		Me._WebServiceUri = INIHelpers.GetValueStr("WebServiceUri", UPDATES_SECTION, DEFAULT_WEB_SERVICE_URI)

		Me._ProxyServer = INIHelpers.GetValueStr("ProxyServer", UPDATES_SECTION, "")
		' Read as Int32 with default "0". Negative values are clamped to 0 further down.
		Me._ProxyPort = INIHelpers.GetValueInt32("ProxyPort", UPDATES_SECTION, "0")
		Me._ProxyUsername = INIHelpers.GetValueStr("ProxyUsername", UPDATES_SECTION, "")
		Me._ProxyPassword = INIHelpers.GetValueStr("ProxyPassword", UPDATES_SECTION, "")

		Me._CheckForNewMessagesIntervalMinutes = INIHelpers.GetValueInt32("CheckForNewMessagesIntervalMinutes", UPDATES_SECTION, DEFAULT_CHECK_FOR_NEW_MESSAGES_INTERVAL_MINUTES.ToString)
		Me._RefreshComputerDataIntervalMinutes = INIHelpers.GetValueInt32("RefreshComputerDataIntervalMinutes", UPDATES_SECTION, DEFAULT_REFRESH_COMPUTER_DATA_INTERVAL_MINUTES.ToString)
		Me._StartDownloadsIntervalMinutes = INIHelpers.GetValueInt32("StartDownloadsIntervalMinutes", UPDATES_SECTION, DEFAULT_START_DOWNLOADS_INTERVAL_MINUTES.ToString)
		Me._SiteInfoCheckIntervalHours = INIHelpers.GetValueInt32("SiteInfoCheckIntervalHours", UPDATES_SECTION, DEFAULT_SITE_INFO_CHECK_INTERVAL_HOURS.ToString)

		Me._LockLifetimeMinutes = INIHelpers.GetValueInt32("LockLifetimeMinutes", UPDATES_SECTION, DEFAULT_LOCK_LIFETIME_MINUTES.ToString)
		Me._DownloadLockLifetimeMinutes = INIHelpers.GetValueInt32("DownloadLockLifetimeMinutes", UPDATES_SECTION, DEFAULT_DOWNLOAD_LOCK_LIFETIME_MINUTES.ToString)
		Me._InstallTimeoutMinutes = INIHelpers.GetValueInt32("InstallTimeoutMinutes", UPDATES_SECTION, "10")
		' CInt(False) is 0, so the default text is "0"; a True constant would give "-1".
		Me._IncludeSmallReminderPeriods = INIHelpers.GetValueBool("IncludeSmallReminderPeriods", UPDATES_SECTION, CInt(DEFAULT_INCLUDE_SMALL_REMINDER_PERIODS).ToString)
		Me._ConsoleRefreshIntervalMinutes = INIHelpers.GetValueInt32("ConsoleRefreshIntervalMinutes", UPDATES_SECTION, DEFAULT_CONSOLE_REFRESH_INTERVAL_MINUTES.ToString)
		Me._LicenseRefreshIntervalMinutes = INIHelpers.GetValueInt32("LicenseRefreshIntervalMinutes", UPDATES_SECTION, DEFAULT_LICENSE_REFRESH_INTERVAL_MINUTES.ToString)

		Me._CheckCanConnectIntervalMinutes = INIHelpers.GetValueInt32("CheckCanConnectIntervalMinutes", UPDATES_SECTION, DEFAULT_REFRESH_CAN_CONNECT_INTERVAL_MINUTES.ToString)
		' The INI key is "CheckIsInternetAvailableMinutes", not the property's name with
		' "Interval" in it.
		Me._CheckIsInternetAvailableIntervalMinutes = INIHelpers.GetValueInt32("CheckIsInternetAvailableMinutes", UPDATES_SECTION, DEFAULT_REFRESH_IS_INTERNET_AVAILABLE_MINUTES.ToString)

		Me._DisableUpdateDownloads = INIHelpers.GetValueBool("DisableUpdateDownloads", UPDATES_SECTION, 0)
		Me._DisableRemoteTaskDownloads = INIHelpers.GetValueBool("DisableRemoteTaskDownloads", UPDATES_SECTION, 0)
		Me._DisableInstalls = INIHelpers.GetValueBool("DisableInstalls", UPDATES_SECTION, 0)
		Me._DisableRemoteTasks = INIHelpers.GetValueBool("DisableRemoteTasks", UPDATES_SECTION, 0)

		Me._InternetAlwaysAvailable = INIHelpers.GetValueBool("InternetAlwaysAvailable", UPDATES_SECTION, 0)
		Me._SkipFileSecurityChecks = INIHelpers.GetValueBool("SkipFileSecurityChecks", UPDATES_SECTION, 0)
		Me._DisableDigitalSignatureVerification = INIHelpers.GetValueBool("DisableDigitalSignatureVerification", UPDATES_SECTION, 0)
		Me._OfflineDigitalSignatureVerification = INIHelpers.GetValueBool("OfflineDigitalSignatureVerification", UPDATES_SECTION, 0)
		' -1 is VB's integer value of True, so deletion of files with an invalid signature stays
		' on unless the INI turns it off.
		Me._DeleteUpdateFilesWithInvalidSignature = INIHelpers.GetValueBool("DeleteUpdateFilesWithInvalidSignature", UPDATES_SECTION, -1)

		' Clamping runs after all reads. ProxyPort and the cache lifetimes are reset only when
		' negative, but the intervals and lifetimes below are reset when zero or less. For
		' example, LockLifetimeMinutes=0 becomes 360.
		If _ProxyPort < 0 Then _ProxyPort = 0
		If _CacheMaximumLifetimeDays < 0 Then _CacheMaximumLifetimeDays = DEFAULT_CACHE_MAXIMUM_LIFETIME_DAYS
		If _CacheMinimumLifetimeMinutes < 0 Then _CacheMinimumLifetimeMinutes = DEFAULT_CACHE_MINIMUM_LIFETIME_MINUTES

		If _RefreshComputerDataIntervalMinutes <= 0 Then _RefreshComputerDataIntervalMinutes = DEFAULT_REFRESH_COMPUTER_DATA_INTERVAL_MINUTES
		If _StartDownloadsIntervalMinutes <= 0 Then _StartDownloadsIntervalMinutes = DEFAULT_START_DOWNLOADS_INTERVAL_MINUTES

		If _LockLifetimeMinutes <= 0 Then _LockLifetimeMinutes = DEFAULT_LOCK_LIFETIME_MINUTES
		If _DownloadLockLifetimeMinutes <= 0 Then _DownloadLockLifetimeMinutes = DEFAULT_DOWNLOAD_LOCK_LIFETIME_MINUTES
		If _InstallTimeoutMinutes <= 0 Then _InstallTimeoutMinutes = 10

		If _ConsoleRefreshIntervalMinutes <= 0 Then _ConsoleRefreshIntervalMinutes = DEFAULT_CONSOLE_REFRESH_INTERVAL_MINUTES
		If _LicenseRefreshIntervalMinutes <= 0 Then _LicenseRefreshIntervalMinutes = DEFAULT_LICENSE_REFRESH_INTERVAL_MINUTES

		' Guards against a key that exists but is blank.
		If Len(_WebServiceUri) = 0 Then _WebServiceUri = DEFAULT_WEB_SERVICE_URI
     
		'Check to ensure we actually have both read and write access
		'to the server data directory

		Dim tempFile As String = Path.Combine(Me.ServerDataPath, Path.GetFileNameWithoutExtension(Path.GetRandomFileName) & ".tmp")
		' Writes a randomly named .tmp file into ServerDataPath, whose getter creates the folder
		' first. A failure is reported through ExceptionHandler with a message naming the folder,
		' and Load carries on.
		Try
			Using SW As StreamWriter = File.CreateText(tempFile)
				SW.WriteLine(String.Format("DUS is using this file to test network I/O permissions for user ""{0}"" on computer ""{1}"".", Environment.UserName, Environment.MachineName))
				SW.Flush()
				SW.Close()
			End Using

		Catch ex As Exception
			ExceptionHandler.HandleException(ex, "Could not gain write access to """ & Me.ServerDataPath & """.  Please ensure you have write access to this directory on your computer or network.")
		End Try

		Try
			' Deletes every *.tmp file in ServerDataPath, not just the probe, so any other .tmp
			' file there is removed too. The loop reuses tempFile, so the error text names the
			' file that failed.
			For Each tempFile In Directory.GetFiles(Me.ServerDataPath, "*.tmp")
				File.Delete(tempFile)
			Next
		Catch ex As Exception
			ExceptionHandler.HandleException(ex, "Unable to delete TMP file: """ & tempFile & """.  Please ensure you have write access to this directory on your computer or network.")
		End Try

		' Raised even when the probe or cleanup failed, because both failures are caught above.
		OnLoaded()
	End Sub

#End Region

#Region " Private Methods "

	''' <summary>
	''' Matches the changed file's name to the primary INI name case-insensitively with ToUpper.
	''' FileSystemWatcher raises Changed on a thread-pool thread and often several times per save,
	''' so Load may run repeatedly; the lock keeps those runs from overlapping.
	''' </summary>
	Private Sub _Watcher_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles _Watcher.Changed
		If e.Name.ToUpper = Path.GetFileName(INIHelpers.PrimaryIniFilePath("")).ToUpper Then
			SyncLock _LoadLock
				Load()
			End SyncLock
		End If
	End Sub

#End Region

#Region " Constructors "

	''' <summary>
	''' The first Load runs before the watcher exists and outside _LoadLock, so INI edits made
	''' during construction are not observed.
	''' </summary>
	Public Sub New()
		MyBase.New()
		Load()

		Try
			Dim iniFilePath As String = INIHelpers.PrimaryIniFilePath("")

			Dim iniFileFolder As String = Path.GetDirectoryName(iniFilePath)
			Dim iniFileName As String = Path.GetFileName(iniFilePath)

			' AndAlso short-circuits, so the access checks run only when both the folder and the
			' file name are non-empty.
			If Len(iniFileFolder) > 0 AndAlso Len(iniFileName) > 0 AndAlso _
			   IOHelpers.EnsureDirectoryAccess(iniFileFolder, Globals.SupportMode) AndAlso _
			   IOHelpers.EnsureFileAccess(Path.Combine(iniFileFolder, iniFileName), Globals.SupportMode) Then

				Dim iniPath As String = Path.Combine(iniFileFolder, iniFileName)
				' The filter is the exact file name, so only that INI file in the folder triggers
				' Changed; the watcher's default notify filter includes last-write changes.
				_Watcher = New FileSystemWatcher(iniFileFolder, iniFileName)
				_Watcher.EnableRaisingEvents = True

			End If

		Catch ex As Exception
			' On failure _Watcher stays Nothing and the settings keep the values from the first
			' Load.
			ExceptionHandler.HandleException(ex)
		End Try

	End Sub

#End Region

	''' <summary>
	''' Property-only marker attributes with no members; nothing in this class reads either of them.
	''' </summary>
	<AttributeUsage(AttributeTargets.Property)> _
		Public Class CanOverrideAttribute
		Inherits Attribute
	End Class

	<AttributeUsage(AttributeTargets.Property)> _
 Public Class HideFromUserAttribute
		Inherits Attribute
	End Class

End Class
