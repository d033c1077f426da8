Imports System.IO
Imports System.Reflection
Imports Misario.Utility.Exceptions
Imports Misario.Utility.IO
Imports Misario.Utility.Net
Namespace Data
''' <summary>
''' A centralized location for INI file manipulations and interactions with the information stored in the DOLUPDATE.INI/DUS.INI file. When creating a
''' new component, "as is" or indirectly, through a facade (like a UI), always try to use this class (or, better, the Globals class) to access
''' information stored in the DOLUPDATE.INI/DUS.INI file or to access the file directly. 
''' </summary>
''' <remarks>
''' The information within this class may not reflect current configuration information stored within the INI file as caching is used.
''' </remarks>
Public Class IniSettings

#Region " Settings "

    ' Sections
    Private Const ENVIRONMENT_SECTION As String = "Environment"
    Private Const UPDATES_SECTION As String = "Updates"

    ' Defaults
    Private Const DEFAULT_REFRESH_COMPUTER_DATA_INTERVAL_MINUTES As Integer = 720 ' 12 hours
    ''' <summary>
    ''' Each default serves twice: as the initial field value, and as the value Load restores when
    ''' the INI holds an invalid value.
    ''' </summary>
    Private Const DEFAULT_START_DOWNLOADS_INTERVAL_MINUTES As Integer = 60 ' 1 hour
    Private Const DEFAULT_LOCK_LIFETIME_MINUTES As Integer = 360 '6 hours
    Private Const DEFAULT_CACHE_MINIMUM_LIFETIME_MINUTES As Integer = 360 ' 6 hours
    Private Const DEFAULT_CACHE_MAXIMUM_LIFETIME_DAYS As Integer = 7 '7 days in a week.
    Private Const DEFAULT_INCLUDE_SMALL_REMINDER_PERIODS As Boolean = False
    Private Const DEFAULT_SKIP_FILE_SECURITY_CHECKS As Boolean = False
    Private Const DEFAULT_CONSOLE_REFRESH_INTERVAL_MINUTES As Integer = 10 ' Not sure if this is necessary, but matches the DUSConsole.
    Private Const DEFAULT_LICENSE_REFRESH_INTERVAL_MINUTES As Integer = 720 ' 12 hours, default is to check the web server twice per day.


    ' Advanced options
    Private Const DEFAULT_INSTALL_TIMEOUT_MINUTES As Integer = 60 ' a longer period to give slow computers a chance to complete an installation
    ''' <summary>
    ''' This address is also restored by Load whenever WebServiceUri is empty.
    ''' </summary>
    Private Const DEFAULT_WEB_SERVICE_URI As String = "https://updates.example/ortho/srvSpanky.asmx"

    'Debuggin Settings
    Private _DebugMode As Boolean ' used to short circuit calls to the web and display the update in RED for identification during installation tests

    ' Paths
    Private _WebServiceUri As String = DEFAULT_WEB_SERVICE_URI
    Private _WorkingPath As String = "" ' local root storage for actual server path for updates
    ''' <summary>
    ''' Load sets this to SYS\DUS.
    ''' </summary>
    Private _LocalDataPath As String = "" '   \ DUS
    ''' <summary>
    ''' This is stored as Double so that fractional days read from the INI are kept.
    ''' </summary>
    Private _CacheMaximumLifetimeDays As Double = DEFAULT_CACHE_MAXIMUM_LIFETIME_DAYS ' how long, at the most, updates live in the download cache until being deleted
    Private _CacheMinimumLifetimeMinutes As Double = DEFAULT_CACHE_MINIMUM_LIFETIME_MINUTES ' how long, at the least, updates live in the download cache until being deleted
    Private _ProxyServer As String = "" ' allows proxy servers to be used for more secure sites
    Private _ProxyPort As Integer = 0 ' allows proxy servers to be used for more secure sites
    ''' <summary>
    ''' Load sets this to working\Data\DUS.
    ''' </summary>
    Private _ServerDataPath As String = ""
    Private _LocalSystemPath As String = ""
    Private _ConsoleRefreshIntervalMinutes As Integer = DEFAULT_CONSOLE_REFRESH_INTERVAL_MINUTES
    Private _LicenseRefreshIntervalMinutes As Integer = DEFAULT_LICENSE_REFRESH_INTERVAL_MINUTES
    Private _RefreshComputerDataIntervalMinutes As Integer = DEFAULT_REFRESH_COMPUTER_DATA_INTERVAL_MINUTES ' default to 12 hours
    Private _StartDownloadsIntervalMinutes As Integer = DEFAULT_START_DOWNLOADS_INTERVAL_MINUTES ' default to 1 hour
    Private _LockLifetimeMinutes As Integer = DEFAULT_LOCK_LIFETIME_MINUTES ' default is 6 hours
    Private _InstallTimeoutMinutes As Integer = DEFAULT_INSTALL_TIMEOUT_MINUTES
    Private _IncludeSmallReminderPeriods As Boolean = DEFAULT_INCLUDE_SMALL_REMINDER_PERIODS
    Private _SkipFileSecurityChecks As Boolean = DEFAULT_SKIP_FILE_SECURITY_CHECKS
    Private _DisableUpdateDownloads As Boolean = False
    Private _DisableRemoteTaskDownloads As Boolean = False
    Private _DisableInstalls As Boolean = False
    Private _DisableRemoteTasks As Boolean = False
    Private _DisableDigitalSignatureVerification As Boolean = False
    Private _DeleteUpdateFilesWithInvalidSignature As Boolean = True
    Private _InternetAlwaysAvailable As Boolean = False

    ''' <summary>
    ''' These initial values match the fallbacks passed in Load, so both places must change
    ''' together.
    ''' </summary>
    Private _DolDBServer As String = "(local)"
    Private _DolInitialCatalog As String = "MisarioPlatform"
    Private _AddlConnString As String = ""
    Private _OverrideConnectionString As String = ""
    Private _UseDB As Boolean = False

#End Region


    '<summary>
    ' A file system watcher to monitor our INI files for changes.
    '</summary>
    Private WithEvents _Watcher As FileSystemWatcher

    ''' <summary>
    ''' This is raised at the end of every Load, including reloads started by the file watcher on a
    ''' pool thread.
    ''' </summary>
    Public Event Loaded As EventHandler

    Protected Overridable Sub OnLoaded()
        ' VB declares a hidden LoadedEvent delegate field for Loaded. It stays Nothing until a
        ' handler is added.
        If (Not (IsNothing(Me.LoadedEvent))) Then
            RaiseEvent Loaded(Me, EventArgs.Empty)
        End If
    End Sub

#Region " File System Watcher "
    ' No need to monitor these directories any more, let client directories monitor these directories.
#End Region

#Region " Calculated Properties "

    ''' <summary>
    ''' Returns the path to the {Server}/Validators directory
    ''' </summary>
    ''' <remarks>
    ''' This directory is used by the verification component to discover additional signature validators that may be required to validate 
    ''' non-Microsoft based xml signatures.
    ''' </remarks>
    Public ReadOnly Property DigitalSigValidatorPath() As String
        Get
            Dim ServerDataPath As String = Path.Combine(UpdatesPath, "Validators")
            ' Reading this creates each missing level of the path, for example
            ' working\Data\DUS\Updates\Validators.
            IOHelpers.EnsureDirectoryExists(ServerDataPath, Globals.SupportMode)
            Return ServerDataPath
        End Get
    End Property

    Public ReadOnly Property LicenseFilePath() As String
        Get
            ' This reads WorkingPath from the Globals.IniSettings instance, not from Me, so a
            ' separately constructed IniSettings still resolves to the global working folder. For
            ' example, customer ID 1234 gives Working\DPDAT\1234.lic. The DPDAT folder itself is
            ' not created here.
            Return System.IO.Path.Combine(System.IO.Path.Combine(Globals.IniSettings.WorkingPath, "DPDAT"), Globals.DPDat.CustomerID & ".lic")
        End Get
    End Property

#End Region

#Region " New Database Settings "

    ''' <summary>
    ''' Additional connection string options specified in .ini
    ''' </summary>
    ''' <value>String</value>
    <CanOverride()> _
    Public ReadOnly Property AddlConnString() As String
        Get
            Return _AddlConnString
        End Get
    End Property

    ''' <summary>
    ''' Initial Catalog specified in .ini
    ''' </summary>
    ''' <value>String</value>
    <CanOverride()> _
    Public ReadOnly Property DolInitialCatalog() As String
        Get
            Return _DolInitialCatalog
        End Get
    End Property

    ''' <summary>
    ''' DBServer specified in .ini
    ''' </summary>
    ''' <value>String</value>
    <CanOverride()> _
    Public ReadOnly Property DolDBServer() As String
        Get
            Return _DolDBServer
        End Get
    End Property

    ''' <summary>
    ''' ConnectionString if configured in .ini
    ''' </summary>
    ''' <value>String</value>
    <CanOverride()> _
    Public ReadOnly Property OverrideConnectionString() As String
        Get
            Return _OverrideConnectionString
        End Get
    End Property

    ''' <summary>
    ''' True to use the database, false to not.
    ''' </summary>
    ''' <value>Boolean</value>
    <CanOverride()> _
    Public ReadOnly Property UseDB() As Boolean
        Get
            Return _UseDB
        End Get
    End Property

#End Region

#Region " Database Migrated Settings "

    ' For now this setting has not been migrated to the database.  Likeliy will be
    ' migrated, but at a lower priority than other settings.
    ''' <summary>
    ''' Allows administrators to set the maximum number of minutes to wait for installations to complete.
    ''' </summary>
    <CanOverride()> _
    Public ReadOnly Property InstallTimeoutMinutes() As Integer
        Get
            Return _InstallTimeoutMinutes
        End Get
    End Property

    <CanOverride()> _
    Public ReadOnly Property InternetAlwaysAvailable() As Boolean
        Get
            Return _InternetAlwaysAvailable
        End Get
    End Property

    <CanOverride()> _
    Public ReadOnly Property DisableUpdateDownloads() As Boolean
        Get
            Return _DisableUpdateDownloads
        End Get
    End Property

    <CanOverride()> _
    Public ReadOnly Property DeleteUpdateFilesWithInvalidSignature() As Boolean
        Get
            Return _DeleteUpdateFilesWithInvalidSignature
        End Get
    End Property

    <CanOverride()> _
    Public ReadOnly Property DisableRemoteTaskDownloads() As Boolean
        Get
            Return _DisableRemoteTaskDownloads
        End Get
    End Property

    <CanOverride()> _
    Public ReadOnly Property DisableDigitalSignatureVerification() As Boolean
        Get
            Return _DisableDigitalSignatureVerification
        End Get
    End Property

    <CanOverride()> _
    Public ReadOnly Property DisableInstalls() As Boolean
        Get
            Return _DisableInstalls
        End Get
    End Property

    <CanOverride()> _
    Public ReadOnly Property DisableRemoteTasks() As Boolean
        Get
            Return _DisableRemoteTasks
        End Get
    End Property

    ''' <summary>
    ''' Returns TRUE if this install is running on a Windows Terminal console session.
    ''' </summary>
    Public ReadOnly Property IsWtsClient() As String
        Get
            ' This returns text, not a Boolean: "Yes [client name]" or "No". IIf evaluates both
            ' branches, so WTS.ClientName is read even when this is not a terminal session.
            Return IIf(WTS.IsWTS, "Yes [" & WTS.ClientName & "]", "No")
        End Get
    End Property

    ''' <summary>
    ''' Returns TRUE if this install is running on the console session for Windows Terminal Services.
    ''' </summary>
    Public ReadOnly Property IsConsoleSession() As String
        Get
            ' This returns the text "Yes" or "No", not a Boolean.
            Return (IIf(WTS.IsConsoleSession, "Yes", "No"))
        End Get
    End Property

    ''' <summary>
    ''' Allows for customization of how often the DUSConsole refreshes the console, typically in minutes.
    ''' </summary>
    ''' <remarks>
    ''' This is the number of minutes between the refreshes, not the number of minutes between the last refresh (overall) 
    ''' and the current refresh (note the subtle difference).
    ''' </remarks>
    <CanOverride()> _
    Public ReadOnly Property ConsoleRefreshIntervalMinutes() As Integer
        Get
            Return _ConsoleRefreshIntervalMinutes
        End Get
    End Property

    ''' <summary>
    ''' Allows for customization of the interval where the server checks the web server for new license information, default is 12 hours.
    ''' </summary>
    <CanOverride()> _
    Public ReadOnly Property LicenseRefreshIntervalMinutes() As Integer
        Get
            Return _LicenseRefreshIntervalMinutes
        End Get
    End Property

    <CanOverride()> _
    Public ReadOnly Property IncludeSmallReminderPeriods() As Boolean
        Get
            Return _IncludeSmallReminderPeriods
        End Get
    End Property

    <CanOverride()> _
    Public ReadOnly Property SkipFileSecurityChecks() As Boolean
        Get
            Return _SkipFileSecurityChecks
        End Get
    End Property

    <CanOverride()> _
    Public ReadOnly Property ProxyServer() As String
        Get
            Return _ProxyServer
        End Get
    End Property

    <CanOverride()> _
    Public ReadOnly Property ProxyPort() As Integer
        Get
            Return _ProxyPort
        End Get
    End Property

    ''' <summary>
    ''' The minimum number of minutes before which no cached package will be considered eligible for removal during a cache cleanup.
    ''' </summary>
    ''' <remarks>
    ''' Cache files that are older than MAXIMUM minutes are deleted regardless of space issues.  This allows for the caching
    ''' of multiple packages with a higher number than the maximum.
    ''' </remarks>
    <CanOverride()> _
    Public ReadOnly Property CacheMinimumLifetimeMinutes() As Double
        Get
            Return _CacheMinimumLifetimeMinutes
        End Get
    End Property

    ''' <summary>
    ''' The maximum number of DAYS before a cache package is considered ready to be deleted (cleanup may occur before this, but in general,
    ''' this is the maximum number of DAYS that a cache item may persist.
    ''' </summary>
    <CanOverride()> _
    Public ReadOnly Property CacheMaximumLifetimeDays() As Double
        Get
            Return _CacheMaximumLifetimeDays
        End Get
    End Property

    ''' <summary>
    ''' The path to the local cache directory where recently cached files are stored.
    ''' </summary>
    ''' <remarks>
    ''' This directory is the place where cache items are stored.  By default, all items older than a week are deleted each day.  These settings
    ''' allow for customization of cache cleanup.
    ''' </remarks>
    Public ReadOnly Property CachePath() As String
        Get
            ' The cache lives under ServerDataPath (working\Data\DUS\Cache), not under
            ' LocalDataPath. Every read creates the folder if it is absent.
            Dim ServerDataPath As String = Path.Combine(Me.ServerDataPath, "Cache")
            IOHelpers.EnsureDirectoryExists(ServerDataPath, Globals.SupportMode)
            Return ServerDataPath
        End Get
    End Property

    ''' <summary>
    ''' Returns the path where update information is stored on the computer, that is, 
    ''' where updates are cached before being installed.  This is typically a network location.
    ''' 
    ''' </summary>
    ''' <remarks>
    ''' Any time this class is in need of the path for storing/retrieving updates, it calls this function.  This insures that the
    ''' path is only obtained once per execution (unless the user exits the application to modify the layout
    ''' of the package).  In general if other classes need to modify the directory they should make a
    ''' call on this class.
    ''' </remarks>
    Public ReadOnly Property UpdatesPath() As String
        Get
            ' Every read checks for the folder and creates it if needed, so callers need no
            ' existence check of their own.
            Dim ServerDataPath As String = Path.Combine(Me.ServerDataPath, "Updates")
            IOHelpers.EnsureDirectoryExists(ServerDataPath, Globals.SupportMode)
            Return ServerDataPath
        End Get
    End Property

    ''' <summary>
    ''' The location of remote task ticklers for a specific computer.
    ''' </summary>
    ''' <remarks>
    ''' For development reasons, the location is stored on the server at a location common to ALL computers, though this is not
    ''' optimal for debugging.  In this way we can ensure that computer-specific tickler files are not confused for templates
    ''' storing the location in a configuration file removes this requirement.
    ''' </remarks>
    Public ReadOnly Property LocalRemoteTasksPath() As String
        Get
            ' This is LocalDataPath\RemoteTasks, which is not the same folder as
            ' RemoteTaskTicklerPath (LocalDataPath\Ticklers\RemoteTasks).
            Dim LocalTasksPath As String = Path.Combine(Me.LocalDataPath, "RemoteTasks")
            IOHelpers.EnsureDirectoryExists(LocalTasksPath, Globals.SupportMode)
            Return LocalTasksPath
        End Get
    End Property

    ''' <summary>
    ''' The location of remote task ticklers for a specific computer, on the server.
    ''' </summary>
    ''' <remarks>
    ''' For development reasons, the location is stored on the server at a location common to ALL computers, though this is not
    ''' optimal for operation.  In this way we can ensure that computer-specific tickler files are not confused for templates
    ''' storing the location in a configuration file removes this requirement.
    ''' </remarks>
    Public ReadOnly Property ServerRemoteTasksPath() As String
        Get
            ' This is ServerDataPath\RemoteTasks, under the working folder rather than SYS\DUS.
            Dim RemoteTasksPath As String = Path.Combine(Me.ServerDataPath, "RemoteTasks")
            IOHelpers.EnsureDirectoryExists(RemoteTasksPath, Globals.SupportMode)
            Return RemoteTasksPath
        End Get
    End Property

    ''' <summary>
    ''' The path and filename of the DUSUpdater.
    ''' </summary>
    ''' <remarks>
    ''' The updater is the file that actually performs an installation.  The updater, by comparison, is also quite small, often
    ''' less than 200 KB.  It is used to both assist when installing system components and to perform service-based functions,
    ''' such as connecting to the server and self-updating.
    ''' 
    ''' When needing to customize the DUSUpdater on a per-environment basis, this is the method that allows this option to occur.  By
    ''' default, the updater is stored within this same directory (since it is the real delivery directory).
    ''' 
    ''' This option exists in case a developer must debug and connect to the actual DusUpdater deployed to the server.
    ''' </remarks>
    Public ReadOnly Property DusUpdaterPath() As String
        Get
            ' Neither the folder nor the file is created or checked here. The result is simply
            ' SYS\DusUpdater.exe.
            Return System.IO.Path.Combine(Me.LocalSystemPath, "DusUpdater.exe")
        End Get
    End Property

    ''' <summary>
    ''' Defines the path to the DUS Console log file.
    ''' </summary>
    ''' <remarks>
    ''' This isn't really a "good" setting as the DUS DLL should not contain any reference to it, but we're storing the path here 
    ''' anyway since all our Paths are managed through this single configuration class.
    ''' </remarks>
    Public ReadOnly Property ConsoleLogFilePath() As String
        Get
            ' The [[yyyyMM]] and [[yyyyMMdd]] placeholders come back unexpanded. This getter
            ' creates LogPath, but not the month folder inside it.
            Return Path.Combine(System.IO.Path.Combine(Me.LogPath, "[[yyyyMM]]"), "DUSErrorLog[[yyyyMMdd]].csv")
        End Get
    End Property

    ''' <summary>
    ''' The location where the update is expected to be "locked" for install.
    ''' </summary>
    ''' <remarks>
    ''' Typically this is merely a subdirectory of the data path.
    ''' </remarks>
    Public ReadOnly Property LocksPath() As String
        Get
            ' Locks are kept under the working-folder tree, for example working\Data\DUS\Locks.
            Dim ServerDataPath As String = Path.Combine(Me.ServerDataPath, "Locks")
            IOHelpers.EnsureDirectoryExists(ServerDataPath, Globals.SupportMode)
            Return ServerDataPath
        End Get
    End Property

    ''' <summary>
    ''' The location of the log path, typically stored locally on each machine.
    ''' </summary>
    Public ReadOnly Property LogPath() As String
        Get
            ' Logs stay under SYS\DUS\ErrorLogs, independent of the working key.
            Dim ErrorLogsPath As String = Path.Combine(Me.LocalDataPath, "ErrorLogs")
            IOHelpers.EnsureDirectoryExists(ErrorLogsPath, Globals.SupportMode)
            Return ErrorLogsPath
        End Get
    End Property

    ''' <summary>
    ''' Provides the local location for update ticklers for a specific computer
    ''' </summary>
    Public ReadOnly Property RemoteTaskTicklerPath() As String
        Get
            ' Reading LocalTicklerPath first creates SYS\DUS\Ticklers, and then this getter
            ' creates RemoteTasks inside it.
            Dim LocalTicklersPath As String = Path.Combine(Me.LocalTicklerPath, "RemoteTasks")
            IOHelpers.EnsureDirectoryExists(LocalTicklersPath, Globals.SupportMode)
            Return LocalTicklersPath
        End Get
    End Property

    ''' <summary>
    ''' Provides the local location for ticklers for a specific computer
    ''' </summary>
    Public ReadOnly Property LocalTicklerPath() As String
        Get
            Dim LocalTicklersPath As String = Path.Combine(Me.LocalDataPath, "Ticklers")
            IOHelpers.EnsureDirectoryExists(LocalTicklersPath, Globals.SupportMode)
            Return LocalTicklersPath
        End Get
    End Property

    ''' <summary>
    ''' Provides the local location for the message history of a specific computer
    ''' </summary>
    Public ReadOnly Property MessageHistoryPath() As String
        Get
            Dim HistoryPath As String = Path.Combine(Me.LocalDataPath, "MessageHistory")
            IOHelpers.EnsureDirectoryExists(HistoryPath, Globals.SupportMode)
            Return HistoryPath
        End Get
    End Property

    ''' <summary>
    ''' Returns the location relative to LOCAL where installation history
    ''' is stored.
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks>
    ''' All computers store this information.
    ''' </remarks>
    Public ReadOnly Property InstallHistoryPath() As String
        Get
            Dim InstallsPath As String = Path.Combine(Me.LocalDataPath, "InstallHistory")
            IOHelpers.EnsureDirectoryExists(InstallsPath, Globals.SupportMode)
            Return InstallsPath
        End Get
    End Property


    ''' <summary>
    ''' Provides the global location where web service calls are queued in case of failure
    ''' </summary>
    Public ReadOnly Property WebServiceCallQueuePath() As String
        Get
            ' Queued calls sit under ServerDataPath, not under the local SYS\DUS tree.
            Dim GlobalTicklersPath As String = Path.Combine(Me.ServerDataPath, "WebServiceCallQueue")
            IOHelpers.EnsureDirectoryExists(GlobalTicklersPath, Globals.SupportMode)
            Return GlobalTicklersPath
        End Get
    End Property

    ''' <summary>
    ''' Provides the global location where the download history is stored
    ''' </summary>
    Public ReadOnly Property DownloadHistoryPath() As String
        Get
            Dim DownloadsPath As String = Path.Combine(Me.ServerDataPath, "DownloadHistory")
            IOHelpers.EnsureDirectoryExists(DownloadsPath, Globals.SupportMode)
            Return DownloadsPath
        End Get
    End Property

    ''' <summary>
    ''' Provides the location where current state server based remote task information is stored
    ''' </summary>
    Public ReadOnly Property ServerRemoteTaskHistoryPath() As String
        Get
            Dim ServerHistoryPath As String = Path.Combine(Me.ServerDataPath, "RemoteTaskHistory")
            IOHelpers.EnsureDirectoryExists(ServerHistoryPath, Globals.SupportMode)
            Return ServerHistoryPath
        End Get
    End Property

    ''' <summary>
    ''' Provides the location where current state server based remote task results files are stored
    ''' </summary>
    Public ReadOnly Property ServerRemoteTaskHistoryResultsPath() As String
        Get
            ' Reading the parent property creates RemoteTaskHistory before Results is added
            ' beneath it.
            Dim ServerResultsPath As String = Path.Combine(Me.ServerRemoteTaskHistoryPath, "Results")
            IOHelpers.EnsureDirectoryExists(ServerResultsPath, Globals.SupportMode)
            Return ServerResultsPath
        End Get
    End Property

    ''' <summary>
    ''' Provides the location where current state computer based remote task information is stored
    ''' </summary>
    Public ReadOnly Property LocalRemoteTaskHistoryPath() As String
        Get
            Dim LocalHistoryPath As String = Path.Combine(Me.LocalDataPath, "RemoteTaskHistory")
            IOHelpers.EnsureDirectoryExists(LocalHistoryPath, Globals.SupportMode)
            Return LocalHistoryPath
        End Get
    End Property

    ''' <summary>
    ''' Provides the location where current state computer based remote task results files are stored
    ''' </summary>
    Public ReadOnly Property LocalRemoteTaskHistoryResultsPath() As String
        Get
            ' Reading the parent property creates RemoteTaskHistory before Results is added
            ' beneath it.
            Dim LocalResultsPath As String = Path.Combine(Me.LocalRemoteTaskHistoryPath, "Results")
            IOHelpers.EnsureDirectoryExists(LocalResultsPath, Globals.SupportMode)
            Return LocalResultsPath
        End Get
    End Property


    ''' <summary>
    ''' Returns the location on THIS computer where misario information should be stored.  This location is different
    ''' per "environment", that is per misario software environment.
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks>
    ''' This is a standard/locked down location because the DPDAT must know the location of DOLUPDATE.INI.  We could
    ''' change the name of the INI file, but we know the location of the DPDAT file, by definition.  So, we can always
    ''' determine the DusUpdater.exe path, either the live version and when it is validated via the delivery package.
    ''' Added Oid to make winners more unique on the server, more part of the working path
    ''' and not the Dus.ini working path
    ''' </remarks>
    <CanOverride()> _
    Public ReadOnly Property LocalSystemPath() As String
        Get
            Return _LocalSystemPath
        End Get
    End Property

    ''' <summary>
    ''' The location on THIS computer where the primary server path is located.
    ''' </summary>
    ''' <remarks>
    ''' Note that this variable was configurable in the past:  In this way we can ensure that, during debug, we can
    ''' redirect the working path to a different location.  For example:
    ''' 
    ''' "c:\working".  However, for the vast majority of purposes having it located in the same location as the DusUpdater.exe/DPDAT file
    ''' was more than sufficient.  Further, this reduces complexity and redundant configuration settings when packaging deliverables,
    '''  </remarks>
    <CanOverride()> _
    Public ReadOnly Property WorkingPath() As String
        Get
            ' The INI value is used as given. Reading this property creates the folder whenever it
            ' is missing.
            IOHelpers.EnsureDirectoryExists(Me._WorkingPath, Globals.SupportMode)
            Return _WorkingPath
        End Get
    End Property

    ''' <summary>
    ''' The location on THIS computer where our things are stored.
    ''' </summary>
    ''' <remarks>
    ''' We don't care where our stuff is stored only that it is consistent for each and EVERY computer on the network.
    ''' </remarks>
    Public ReadOnly Property LocalDataPath() As String
        Get
            ' This is empty until Load runs. Because New always calls Load, every constructed
            ' instance holds SYS\DUS here.
            IOHelpers.EnsureDirectoryExists(Me._LocalDataPath, Globals.SupportMode)
            Return _LocalDataPath
        End Get
    End Property

    ''' <summary>
    ''' The location on THIS computer where the server path is located.
    ''' </summary>
    ''' <remarks>
    ''' We don't care where our stuff is stored only that it is consistent for each and EVERY computer on the network.
    ''' </remarks>
    Public ReadOnly Property ServerDataPath() As String
        Get
            ' The folder is created on each read. The value is working\Data\DUS as built by Load.
            IOHelpers.EnsureDirectoryExists(Me._ServerDataPath, Globals.SupportMode)
            Return _ServerDataPath
        End Get
    End Property

#End Region

#Region " Miscellaneous Settings "

    ''' <summary>
    ''' Set to true if you want to load testing ticklers instead of information from the web service.
    ''' </summary>
    <CanOverride()> _
    Public ReadOnly Property DebugMode() As Boolean
        Get
            Return _DebugMode
        End Get
    End Property

    ''' <summary>
    ''' The web service namespace from which we should obtain our data.
    ''' </summary>
    <CanOverride()> _
    Public ReadOnly Property WebServiceUri() As String
        Get
            Return _WebServiceUri
        End Get
    End Property

    ''' <summary>
    ''' The number of minutes before we refresh computer data, in the hopes it would not have changed.
    ''' </summary>
    <CanOverride()> _
    Public ReadOnly Property RefreshComputerDataIntervalMinutes() As Integer
        Get
            Return _RefreshComputerDataIntervalMinutes
        End Get
    End Property

    ''' <summary>
    ''' The number of minutes before we attempt to start downloads.
    ''' </summary>
    <CanOverride()> _
    Public ReadOnly Property StartDownloadsIntervalMinutes() As Integer
        Get
            Return _StartDownloadsIntervalMinutes
        End Get
    End Property

    ''' <summary>
    ''' When updates are locked the length of time a lock is valid (in minutes).
    ''' </summary>
    <CanOverride()> _
    Public ReadOnly Property LockLifetimeMinutes() As Integer
        Get
            Return _LockLifetimeMinutes
        End Get
    End Property

#End Region

#Region " Load Code "

    ''' <summary>
    ''' Loads all the current configuration settings from the INI file.
    ''' </summary>
    Public Sub Load()
        ' Validate settings and give it some safe defaults
        _DebugMode = INIHelpers.GetValueBool("DebugMode", UPDATES_SECTION, "0")
        ' The cache lifetimes are read as Double, so fractional values such as 0.5 days are
        ' accepted.
        _CacheMinimumLifetimeMinutes = INIHelpers.GetValueDbl("CacheMinimumLifetimeMinutes", UPDATES_SECTION, DEFAULT_CACHE_MINIMUM_LIFETIME_MINUTES.ToString)
        _CacheMaximumLifetimeDays = INIHelpers.GetValueDbl("CacheMaximumLifetimeDays", UPDATES_SECTION, DEFAULT_CACHE_MAXIMUM_LIFETIME_DAYS.ToString)
        ' GetCallingAssembly names the assembly of the method that called Load. From New or the
        ' watcher that is this library, so SYS defaults to this library's folder. A direct Load
        ' call from another assembly defaults to that assembly's folder instead.
        _LocalSystemPath = INIHelpers.GetValueStr("SYS", ENVIRONMENT_SECTION, System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetCallingAssembly.Location))
        ' LocalDataPath always derives from SYS, never from the working key. For example, SYS =
        ' C:\App gives C:\App\DUS.
        _LocalDataPath = System.IO.Path.Combine(_LocalSystemPath, "DUS")
        ' With no working key, SYS = C:\App gives C:\App\Working.
        _WorkingPath = INIHelpers.GetValueStr("working", ENVIRONMENT_SECTION, _LocalSystemPath & System.IO.Path.DirectorySeparatorChar & "Working")

        ' Figure out of we should be using the database, if so, don't bother pulling in old ini settings.
        _UseDB = INIHelpers.GetValueBool("UseDB", ENVIRONMENT_SECTION, CInt(False).ToString)
        ' This must follow the _WorkingPath assignment. For example, C:\App\Working gives
        ' C:\App\Working\Data\DUS. It is set whatever UseDB holds.
        _ServerDataPath = System.IO.Path.Combine(_WorkingPath, "Data" & System.IO.Path.DirectorySeparatorChar & "DUS")


        ' ===============================================
        ' Section: UPDATES
        ' ===============================================
        _WebServiceUri = INIHelpers.GetValueStr("WebServiceUri", UPDATES_SECTION, DEFAULT_WEB_SERVICE_URI)

        _ProxyServer = INIHelpers.GetValueStr("ProxyServer", UPDATES_SECTION, "")
        ' A negative port is reset to 0 below, which is the same value used when the key is
        ' missing.
        _ProxyPort = INIHelpers.GetValueInt32("ProxyPort", UPDATES_SECTION, "0")


        _RefreshComputerDataIntervalMinutes = INIHelpers.GetValueInt32("RefreshComputerDataIntervalMinutes", UPDATES_SECTION, DEFAULT_REFRESH_COMPUTER_DATA_INTERVAL_MINUTES.ToString)
        _StartDownloadsIntervalMinutes = INIHelpers.GetValueInt32("StartDownloadsIntervalMinutes", UPDATES_SECTION, DEFAULT_START_DOWNLOADS_INTERVAL_MINUTES.ToString)
        _LockLifetimeMinutes = INIHelpers.GetValueInt32("LockLifetimeMinutes", UPDATES_SECTION, DEFAULT_LOCK_LIFETIME_MINUTES.ToString)

        ' Actually, let's make this a property people can set via the INI file.
        _InstallTimeoutMinutes = INIHelpers.GetValueInt32("InstallTimeoutMinutes", UPDATES_SECTION, DEFAULT_INSTALL_TIMEOUT_MINUTES.ToString)
        _IncludeSmallReminderPeriods = INIHelpers.GetValueBool("IncludeSmallReminderPeriods", UPDATES_SECTION, CInt(DEFAULT_INCLUDE_SMALL_REMINDER_PERIODS).ToString)

        ' This property rarely needs to ever be modified via the INI file.
        _ConsoleRefreshIntervalMinutes = INIHelpers.GetValueInt32("ConsoleRefreshIntervalMinutes", UPDATES_SECTION, DEFAULT_CONSOLE_REFRESH_INTERVAL_MINUTES.ToString)

        ' As above, this should rarely need to be set.
        _LicenseRefreshIntervalMinutes = INIHelpers.GetValueInt32("LicenseRefreshIntervalMinutes", UPDATES_SECTION, DEFAULT_LICENSE_REFRESH_INTERVAL_MINUTES.ToString)
        ' CInt(False).ToString yields "0". VB converts True to -1, so a True default passed this
        ' way would be the string "-1", not "1".
        _DisableUpdateDownloads = INIHelpers.GetValueBool("DisableUpdateDownloads", UPDATES_SECTION, CInt(False).ToString)
        _DisableRemoteTaskDownloads = INIHelpers.GetValueBool("DisableRemoteTaskDownloads", UPDATES_SECTION, CInt(False).ToString)
        _DisableInstalls = INIHelpers.GetValueBool("DisableInstalls", UPDATES_SECTION, CInt(False).ToString)
        _DisableRemoteTasks = INIHelpers.GetValueBool("DisableRemoteTasks", UPDATES_SECTION, CInt(False).ToString)

        ' Calling libraries or other connectors that need to test against live data must have this option turned on, which prevents the access to the path from becoming unavailable.
        _InternetAlwaysAvailable = INIHelpers.GetValueBool("InternetAlwaysAvailable", UPDATES_SECTION, CInt(False).ToString)
        _SkipFileSecurityChecks = INIHelpers.GetValueBool("SkipFileSecurityChecks", UPDATES_SECTION, CInt(DEFAULT_SKIP_FILE_SECURITY_CHECKS).ToString)

        ' Rarely want to set these, but in case someone really doesn't believe in digital signing of DLLs we should allow them the option of disabling DSV.
        _DisableDigitalSignatureVerification = INIHelpers.GetValueBool("DisableDigitalSignatureVerification", UPDATES_SECTION, CInt(False).ToString)
        ' On rare occasions we may want to not delete the file if it has an invalid signature, that is failed DSV.  Default is typically to delete the file, though.
        _DeleteUpdateFilesWithInvalidSignature = INIHelpers.GetValueBool("DeleteUpdateFilesWithInvalidSignature", UPDATES_SECTION, CInt(True).ToString)

        ' Sets app and host to support database connections
        _DolDBServer = INIHelpers.GetValueStr("DolDBServer", ENVIRONMENT_SECTION, "(local)")
        _DolInitialCatalog = INIHelpers.GetValueStr("DolInitialCatalog", ENVIRONMENT_SECTION, "MisarioPlatform")

        'Addl connection string options, i.e. "Connect Timeout=5"
        _AddlConnString = INIHelpers.GetValueStr("AddlConnString", ENVIRONMENT_SECTION, "")

        'Used to override the conn string set up in the system
        _OverrideConnectionString = INIHelpers.GetValueStr("OverrideConnectionString", ENVIRONMENT_SECTION, "")

        ' Correct any errors in the configuration file now.
        If (_ProxyPort < 0) Then : _ProxyPort = 0 : End If
        ' Corrections run only after every key has been read. The cache lifetimes reject only
        ' negatives, so 0 is kept as a valid value. The interval settings below also reset 0,
        ' because a zero interval or lifetime is replaced.
        If (_CacheMaximumLifetimeDays < 0) Then : _CacheMaximumLifetimeDays = DEFAULT_CACHE_MAXIMUM_LIFETIME_DAYS : End If
        If (_CacheMinimumLifetimeMinutes < 0) Then : _CacheMinimumLifetimeMinutes = DEFAULT_CACHE_MINIMUM_LIFETIME_MINUTES : End If
        ' With SYS = C:\App and no overrides, the result is 720 minutes, or 12 hours, whenever the
        ' INI holds 0, a negative value, or no key.
        If (_RefreshComputerDataIntervalMinutes <= 0) Then : _RefreshComputerDataIntervalMinutes = DEFAULT_REFRESH_COMPUTER_DATA_INTERVAL_MINUTES : End If
        If (_StartDownloadsIntervalMinutes <= 0) Then : _StartDownloadsIntervalMinutes = DEFAULT_START_DOWNLOADS_INTERVAL_MINUTES : End If
        If (_LockLifetimeMinutes <= 0) Then : _LockLifetimeMinutes = DEFAULT_LOCK_LIFETIME_MINUTES : End If
        If (_InstallTimeoutMinutes <= 0) Then : _InstallTimeoutMinutes = DEFAULT_INSTALL_TIMEOUT_MINUTES : End If
        If (_ConsoleRefreshIntervalMinutes <= 0) Then : _ConsoleRefreshIntervalMinutes = DEFAULT_CONSOLE_REFRESH_INTERVAL_MINUTES : End If
        If (_LicenseRefreshIntervalMinutes <= 0) Then : _LicenseRefreshIntervalMinutes = DEFAULT_LICENSE_REFRESH_INTERVAL_MINUTES : End If
        ' Only a zero-length value, such as "WebServiceUri=" with nothing after it, falls back to
        ' the default address.
        If (Len(_WebServiceUri) = 0) Then : _WebServiceUri = DEFAULT_WEB_SERVICE_URI : End If

        ' Loaded is raised after the corrections, so handlers only ever see corrected values.
        OnLoaded()
    End Sub

    ''' <summary>
    ''' Only Changed triggers a reload. Creating, deleting or renaming the INI file leaves the
    ''' cached values as they are.
    ''' </summary>
    Private Sub _Watcher_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles _Watcher.Changed
        ' Check the specific file, only reload DOLUPDATE.INI/DUS.INI 
        If (e.Name.ToUpper = Path.GetFileName(INIHelpers.PrimaryIniFilePath("")).ToUpper) Then
            ' This runs on the watcher's thread-pool thread while other threads may be reading.
            ' Load assigns the fields one at a time, so a reader can see a mix of old and new
            ' values until it returns. A single save can raise Changed more than once, and each
            ' one reloads the whole file.
            Load()
        End If
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="IniSettings"/> class, loads the contents from the DOLUPDATE.INI/DUS.INI file and validates the
    ''' available information.
    ''' </summary>
    Public Sub New()
        ' Load must run before the watcher is built, because the checks below read
        ' SkipFileSecurityChecks from the loaded values. Loaded is raised here too, but no handler
        ' can be attached to a new instance yet, so no subscriber ever hears this first load.
        Load()

        ' Attempt to create a watcher that monitors the INI file.
        Try

            ' This local named Path hides System.IO.Path for the rest of the block, which is why
            ' the calls below spell out System.IO.Path in full.
            Dim Path As String = INIHelpers.PrimaryIniFilePath("")
            Dim WatcherPath As String = System.IO.Path.GetDirectoryName(Path)
            Dim WatcherFile As String = System.IO.Path.GetFileName(Path)

            ' If the INI path has no folder or file part, no watcher is created, and later edits
            ' to the file are never picked up.
            If (Len(WatcherPath) > 0 AndAlso Len(WatcherFile) > 0) Then
                ' Check to be sure the file is accessible
                If (Me.SkipFileSecurityChecks OrElse IO.IOHelpers.EnsureDirectoryAccess(WatcherPath, Globals.SupportMode)) Then
                    ' When SkipFileSecurityChecks is on, both access checks are bypassed. When
                    ' either check returns False, the constructor completes silently without a
                    ' watcher.
                    If (Me.SkipFileSecurityChecks OrElse IO.IOHelpers.EnsureFileAccess(System.IO.Path.Combine(WatcherPath, WatcherFile), Globals.SupportMode)) Then
                        ' Get the quick filename.
                        Dim FullWatcherConfigPath As String = System.IO.Path.Combine(WatcherPath, WatcherFile)
                        ' Initialize the main class
                        _Watcher = New FileSystemWatcher(WatcherPath, WatcherFile)
                        ' No Changed events arrive until this flag is set.
                        _Watcher.EnableRaisingEvents = True
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure here is only handled, so the instance keeps the loaded values but never
            ' reloads them.
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' This is a marker attribute with no members. Only its presence on a property carries meaning.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)> Public Class CanOverrideAttribute
        Inherits Attribute
    End Class


End Class
End Namespace
