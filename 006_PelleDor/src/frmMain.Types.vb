' Declares the nested types used by the main form's partial class: delegate signatures, a
' notification structure carrying a message with optional context, and enums naming tabs, menu and
' message images, and service states. The delegates use these enums as parameter types, such as a
' service state for status indicators and a tab to show.
Option Explicit On
Option Strict On


Imports Misario.Updates.Common
Imports Misario.Updates.Common.Forms
Imports Misario.Updates.Client
Imports Misario.Utility
Imports Misario.BITS
Imports Misario.Utility.BaseClasses
Imports Misario.Utility.Net
Imports Misario.Utility.Security

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Implements ISingleInstanceForm

#Region "Controls"

#End Region

#Region "Variables"

    ''' <summary>
    ''' Each delegate fixes one signature; a method wrapped by it must match its parameters and
    ''' return type.
    ''' </summary>
    Private Delegate Sub CreateTrayIconDelegate()
    Private Delegate Sub DisposeDiagnosticsFormDelegate()
    Private Delegate Sub DisposeTrayIconDelegate()
    Private Delegate Sub EnableDisableSettingsUIDelegate()
    Private Delegate Function HandleInstallReminderDelegate() As Boolean
    Private Delegate Sub LoadFormDelegate()
    Private Delegate Function LoadHistoryDelegate() As Boolean
    Private Delegate Sub PendingUpdatesUIDelegate()
    Private Delegate Sub SetStatusIndicatorsDelegate(ByVal status As enumServiceState)
    Private Delegate Sub SetStatusMsgDelegate(ByVal msg As String)
    Private Delegate Sub SettingsChangedDelegate()
    Private Delegate Sub ShowMeDelegate(ByVal tab As enumTabs)
    Private Delegate Sub SupportModeOnOffDelegate(ByVal bOn As Boolean)
    Private Delegate Sub UpdateDownloadStatusDelegate()
    Private Delegate Sub UpdateInstalledDelegate()
    Private Delegate Sub UpdateInstallingDelegate(ByVal sUpdateDescription As String)
    Private Delegate Sub UpdateNextAutoInstallDateTextDelegate()

#End Region

#Region "Structures"

    ''' <summary>
    ''' A value type, so assigning or passing it copies both fields.
    ''' </summary>
    Private Structure TaskBarNotification
        Public Message As String
        Public Context As Object

        ''' <summary>
        ''' Context stays Nothing here, the default for an Object field.
        ''' </summary>
        Public Sub New(ByVal sMessage As String)
            Message = sMessage
        End Sub

        Public Sub New(ByVal sMessage As String, ByVal oContext As Object)
            Message = sMessage
            Context = oContext
        End Sub
    End Structure

#End Region

#Region "Enums"
    ''' <summary>
    ''' Friend, so other code in the assembly can name a tab; implicit values run from 0 in declared
    ''' order, so Settings is 0 and About is 3.
    ''' </summary>
    Friend Enum enumTabs
        Settings
        Updates
        Enrollment
        About
    End Enum

    Private Enum enumMenuImages
        Settings
        Update
        Messages
        Enrollment
        About
        Diagnostics
        ExitProgram
        DScore
    End Enum

    Private Enum enumMessageImages
        OpenNormal
        ClosedNormal
        OpenHigh
        ClosedHigh
    End Enum

    ''' <summary>
    ''' Normal is 0 through Blacklisted at 9; inserting a member shifts every later value.
    ''' </summary>
    Private Enum enumServiceState
        Normal
        Downloading
        Connecting
        Installing
        Offline
        OfflineProblem
        NewUpdateAvailable
        NewMessages
        Unknown
        Blacklisted
    End Enum

#End Region
End Class
