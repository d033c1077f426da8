' Exposes a customer's update schedule settings from the web service as a serializable object that
' callers can edit. The constructor copies the service record into a private instance and converts
' DateUpdated to local time; the properties then read and write that instance. Most setters
' compare the new value with the stored one and call OnChanged only on a real change. OnChanged
' sets the dirty flag and raises Changed for any subscriber. Refreshed is raised only through
' OnRefreshed.
Imports System.Linq
Imports Misario.Web.Services
Imports Misario.Utility.Data

''' <summary>
''' external facing settings object
''' </summary>
<System.Serializable()>
Public Class Settings

#Region "Events"
    Public Delegate Sub SettingsEventHandler(ByVal sender As Object, ByVal e As SettingsEventArgs)

    ''' <summary>
    ''' SettingsEventArgs carries no data, so a handler must read the new values from the sender.
    ''' </summary>
    Public Event Changed As SettingsEventHandler
    ''' <summary>
    ''' Sets the dirty flag before raising, so handlers run after the change is recorded. An
    ''' override that skips MyBase.OnChanged leaves _IsDirty unchanged and raises no event.
    ''' </summary>
    Protected Overridable Sub OnChanged()
        Me._IsDirty = True
        ' ChangedEvent is the delegate behind Changed and is Nothing while no handler is attached.
        If Not IsNothing(ChangedEvent) Then
            RaiseEvent Changed(Me, New SettingsEventArgs)
        End If
    End Sub
    Public Event Refreshed As SettingsEventHandler
    Protected Overridable Sub OnRefreshed()
        If Not IsNothing(RefreshedEvent) Then
            RaiseEvent Refreshed(Me, New SettingsEventArgs)
        End If
    End Sub
    <System.Serializable()>
    Public Class SettingsEventArgs
        Inherits EventArgs
    End Class
#End Region

#Region "Declares"
    ''' <summary>
    ''' Always a copy created in the constructor, never the caller's object. In-assembly code
    ''' reaching it through CustomerUpdateSetting can change it without raising Changed.
    ''' </summary>
    Private _Settings As SpankyWebSvc.CustomerUpdateSetting
    Private _IsDirty As Boolean = False
#End Region

#Region "Public Properties"

#Region "Pass Through to internal object (read-only)"
    Friend ReadOnly Property CustomerUpdateSetting As SpankyWebSvc.CustomerUpdateSetting
        Get
            Return _Settings
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Unlike the scheduling setters, this setter assigns unconditionally and neither marks the
    ''' object dirty nor raises Changed; AdminPasswordHash behaves the same way.
    ''' </summary>
    Public Property CustomerID As String
        Get
            Return Me._Settings.CustomerID
        End Get
        Set(value As String)
            Me._Settings.CustomerID = value
        End Set
    End Property


    Public Property InstallType As enumAutoManualInstall
        Get
            Return Me._Settings.InstallType
        End Get
        Set(value As enumAutoManualInstall)
            ' Comparing first means that assigning the value already held raises no event and
            ' leaves the dirty flag as it was.
            If Not Me._Settings.InstallType = value Then
                Me._Settings.InstallType = value
                OnChanged()
            End If

        End Set
    End Property

    Public Property AutoPeriod As enumAutoPeriod
        Get
            Return Me._Settings.AutoPeriod
        End Get
        Set(value As enumAutoPeriod)
            If Not Me._Settings.AutoPeriod = value Then
                Me._Settings.AutoPeriod = value
                OnChanged()
            End If
        End Set
    End Property

    Public Property AutoInstallTime As DateTime
        Get
            Return Me._Settings.AutoInstallTime
        End Get
        Set(value As DateTime)
            If Not Me._Settings.AutoInstallTime = value Then
                Me._Settings.AutoInstallTime = value
                OnChanged()
            End If
        End Set
    End Property

    Public Property AutoDailyWeeklyDays As enumDaysOfWeek
        Get
            Return Me._Settings.AutoDailyWeeklyDays
        End Get
        Set(value As enumDaysOfWeek)
            If Not Me._Settings.AutoDailyWeeklyDays = value Then
                Me._Settings.AutoDailyWeeklyDays = value
                OnChanged()
            End If

        End Set
    End Property

    Public Property AutoMonthlyType As enumMonthlyType
        Get
            Return Me._Settings.AutoMonthlyType
        End Get
        Set(value As enumMonthlyType)
            If Not Me._Settings.AutoMonthlyType = value Then
                Me._Settings.AutoMonthlyType = value
                OnChanged()
            End If
        End Set
    End Property

    Public Property AutoMonthlyDay As Byte
        Get
            Return Me._Settings.AutoMonthlyDay
        End Get
        Set(value As Byte)
            If Not Me._Settings.AutoMonthlyDay = value Then
                Me._Settings.AutoMonthlyDay = value
                OnChanged()
            End If

        End Set
    End Property

    Public Property AutoMonthlyDayInstance As enumMonthlyDayInstance
        Get
            Return Me._Settings.AutoMonthlyDayInstance
        End Get
        Set(value As enumMonthlyDayInstance)
            If Not Me._Settings.AutoMonthlyDayInstance = value Then
                Me._Settings.AutoMonthlyDayInstance = value
                OnChanged()
            End If
        End Set
    End Property

    Public Property AutoMonthlyDayOfWeek As enumDaysOfWeek
        Get
            Return Me._Settings.AutoMonthlyDayOfWeek
        End Get
        Set(value As enumDaysOfWeek)
            If Not Me._Settings.AutoMonthlyDayOfWeek = value Then
                Me._Settings.AutoMonthlyDayOfWeek = value
                OnChanged()
            End If
        End Set
    End Property

    Public Property ManualReminderPeriod As enumReminderPeriod
        Get
            Return Me._Settings.ManualReminderPeriod
        End Get
        Set(value As enumReminderPeriod)
            If Not Me._Settings.ManualReminderPeriod = value Then
                Me._Settings.ManualReminderPeriod = value
                OnChanged()
            End If
        End Set
    End Property


    Public Property ManualPasswordHash As String
        Get
            Return Me._Settings.ManualPasswordHash
        End Get
        Set(value As String)
            ' Visual Basic string = treats Nothing and an empty string as equal, so switching
            ' between them counts as no change and raises nothing.
            If Not Me._Settings.ManualPasswordHash = value Then
                Me._Settings.ManualPasswordHash = value
                OnChanged()
            End If
        End Set
    End Property


    Public Property AdminPasswordHash As String
        Get
            Return Me._Settings.AdminPasswordHash
        End Get
        Set(value As String)
            Me._Settings.AdminPasswordHash = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the local-time value produced by the constructor, not the raw value from the service.
    ''' </summary>
    Public ReadOnly Property DateUpdated As DateTime
        Get
            Return Me._Settings.DateUpdated
        End Get
    End Property


#End Region

#Region "New"
    ''' <summary>
    ''' constructor, called from client
    ''' </summary>
    Friend Sub New(ByVal settings As SpankyWebSvc.CustomerUpdateSetting)
        MyBase.New()

        ' A new record is always created, so the getters never see Nothing. If settings is
        ' Nothing, every field keeps that type's defaults.
        Me._Settings = New SpankyWebSvc.CustomerUpdateSetting
        If Not IsNothing(settings) Then
            ' ID and ComputerName are copied although no public property exposes them; other code
            ' reaches them only through CustomerUpdateSetting.
            Me._Settings.ID = settings.ID
            Me._Settings.CustomerID = settings.CustomerID
            Me._Settings.ComputerName = settings.ComputerName
            Me._Settings.InstallType = settings.InstallType
            Me._Settings.AutoPeriod = settings.AutoPeriod
            Me._Settings.AutoInstallTime = settings.AutoInstallTime
            Me._Settings.AutoDailyWeeklyDays = settings.AutoDailyWeeklyDays
            Me._Settings.AutoMonthlyType = settings.AutoMonthlyType
            Me._Settings.AutoMonthlyDay = settings.AutoMonthlyDay
            Me._Settings.AutoMonthlyDayInstance = settings.AutoMonthlyDayInstance
            Me._Settings.AutoMonthlyDayOfWeek = settings.AutoMonthlyDayOfWeek
            Me._Settings.ManualReminderPeriod = settings.ManualReminderPeriod
            Me._Settings.ManualPasswordHash = settings.ManualPasswordHash
            Me._Settings.AdminPasswordHash = settings.AdminPasswordHash
            ' ToLocalTime treats a Utc or Unspecified value as UTC and leaves a Local one
            ' unchanged. For example, 14:00 UTC on a machine at UTC-5 becomes 09:00.
            Me._Settings.DateUpdated = settings.DateUpdated.ToLocalTime
            ' Fields are copied directly rather than through the setters, so construction raises
            ' no Changed event.
            Me._IsDirty = False
        End If

    End Sub

#End Region
End Class
