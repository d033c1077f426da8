' Holds the state of a main window that implements ISingleInstanceForm: an update manager and its
' settings, paired small and large icons for four states, an animated tray icon, a taskbar
' notifier, a periodic timer, two background workers and the current scheduled installer and
' reminder tasks. Fields declared WithEvents let handlers elsewhere in the partial class attach
' through Handles clauses. Win32 functions are declared for locating windows, reading their bounds
' and animating a rectangle between two positions.
Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms

Imports Misario.Updates
Imports Misario.Windows
Imports Misario.Windows.Controls.Animation
Imports Misario.Windows.Controls
Imports Misario.Utility

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Implements ISingleInstanceForm


#Region "Constants"

    ''' <summary>
    ''' Given in seconds and multiplied by 1000 where the download timer is built, so 15 gives a
    ''' 15000 ms interval.
    ''' </summary>
    Private Const DEFAULT_DOWNLOAD_TIMER_SECS As Integer = 15

#End Region

#Region "Member Variables"

    Private WithEvents _Manager As UpdateManager
    Private WithEvents _DatabaseSettings As Misario.Updates.Settings
    ''' <summary>
    ''' Each state has a small and a large icon kept as separate fields, eight in all.
    ''' </summary>
    Private _NormalIconSmall As Icon
    Private _DisabledIconSmall As Icon
    Private _NewMessageIconSmall As Icon
    Private _OfflineIconSmall As Icon
    Private _NormalIconLarge As Icon
    Private _DisabledIconLarge As Icon
    Private _NewMessageIconLarge As Icon
    Private _OfflineIconLarge As Icon

#Region "UI/Animation"
    Private WithEvents _TrayIcon As AnimatedNotifyIcon
#End Region

#Region "Timers/Background Threads"

    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread unless a SynchronizingObject is
    ''' set, so handlers that touch controls must marshal to the UI thread. It is built with only an
    ''' interval, so it does not run until enabled.
    ''' </summary>
    Private WithEvents _DownloadTimer As New Timers.Timer(DEFAULT_DOWNLOAD_TIMER_SECS * 1000)
    ''' <summary>
    ''' The two workers are separate instances, so an install and a data refresh can each be busy
    ''' independently. A BackgroundWorker throws if RunWorkerAsync is called while it is already
    ''' busy.
    ''' </summary>
    Private WithEvents _InstallWorker As New System.ComponentModel.BackgroundWorker
    Private WithEvents _RefreshComputerDataWorker As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Stores the scheduled installer task that is due for a reminder
    ''' </summary>
    Private _CurrentInstallerTask As ScheduledInstallerTask
    ''' <summary>
    ''' Stores the scheduled installer task that is due for a reminder
    ''' </summary>
    Private _CurrentInstallerReminderTask As ScheduledInstallerReminderTask

#End Region

#Region "Taskbar Notifier/Balloon Tips"
    Private WithEvents _Notifier As New ctlTaskBarNotifier
#End Region

    Private _Ellipsoid As IControlAnimator
    Private _HoveredItem As ListViewItem

#Region "Implements"
    ''' <summary>
    ''' The event's signature comes from the interface's _WndProc delegate.
    ''' </summary>
    Public Event WndProc2 As ISingleInstanceForm._WndProc Implements ISingleInstanceForm.WndProc

    ''' <summary>
    ''' The A aliases bind the ANSI entry points, so string arguments are marshaled as ANSI text.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As System.IntPtr
    Private Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal hWnd1 As System.IntPtr, ByVal hWnd2 As System.IntPtr, ByVal lpsz1 As String, ByVal lpsz2 As String) As System.IntPtr
    ''' <summary>
    ''' The Win32 RECT holds left, top, right and bottom, so after this call the Rectangle's Width
    ''' and Height fields carry the right and bottom edges rather than sizes.
    ''' </summary>
    Private Declare Function GetWindowRect Lib "user32" (ByVal hWnd As System.IntPtr, ByRef lpRect As System.Drawing.Rectangle) As Integer
    ''' <summary>
    ''' With IDANI_CAPTION, value 3, Windows animates a window caption from lprcFrom to lprcTo. Both
    ''' rectangles are passed ByRef to match the RECT pointers.
    ''' </summary>
    Private Declare Function DrawAnimatedRects Lib "user32" (ByVal hWnd As System.IntPtr, ByVal idAni As Integer, ByRef lprcFrom As System.Drawing.Rectangle, ByRef lprcTo As System.Drawing.Rectangle) As Integer
    Private Const IDANI_OPEN As Short = &H1S
    Private Const IDANI_CLOSE As Short = &H2S
    Private Const IDANI_CAPTION As Short = &H3S

#End Region

#End Region


#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnSupportTest As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents mnuDiagnostics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxInstalled As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miReinstallNow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents linkRemoteSupport As System.Windows.Forms.LinkLabel
    Friend WithEvents btnCheckForUpdates As System.Windows.Forms.Button
    Friend WithEvents lblSupportMode As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents splitconHistory As System.Windows.Forms.SplitContainer
    Friend WithEvents CtlButtonStrip2 As Misario.Windows.Controls.ctlButtonStrip
    Friend WithEvents pnlScheduledTime As System.Windows.Forms.Panel
    Friend WithEvents btnInstallUpdates As System.Windows.Forms.Button
    Friend WithEvents miReadyReleaseNotes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miInstalledReleaseNotes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDScore As System.Windows.Forms.Button
    Friend WithEvents btnRefreshLicense As System.Windows.Forms.Button
    Friend WithEvents linkMinRequirements As System.Windows.Forms.LinkLabel

#End Region


End Class
