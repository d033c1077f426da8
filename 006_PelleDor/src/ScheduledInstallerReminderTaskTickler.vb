' Persists one schedule date to ScheduledInstallerReminderTask.xml in the configured local tickler
' folder, so the reminder schedule can be restored later. Save removes any old file and writes
' this object through SaveSignedObjectToFile; Load reads it back with GetSignedObjectFromFile and
' copies only ScheduleDate. IsLoaded records whether the last Save or Load succeeded. Save, Load
' and Delete catch all errors and report failure as False.
Imports Misario.Utility.IO
Imports Misario.Updates
Imports Misario.Updates.Globals
Imports System.IO
Imports System.Xml.Serialization

<Serializable()> _
Public Class ScheduledInstallerReminderTaskTickler

    ''' <summary>
    ''' Stored as an XML attribute; it is the only member here not marked XmlIgnore.
    ''' </summary>
    <XmlAttribute()> _
    Public Property ScheduleDate() As Date

    <XmlIgnore()> _
    Public ReadOnly Property FilePath() As String
        Get
            Return Path.Combine(Globals.IniSettings.LocalTicklerPath, "ScheduledInstallerReminderTask.xml")
        End Get
    End Property

    Private _IsLoaded As Boolean = False
    <XmlIgnore()> _
    Public ReadOnly Property IsLoaded() As Boolean
        Get
            Return _IsLoaded
        End Get
    End Property

    Public Function Save() As Boolean
        Dim bReturn As Boolean = False
        Try
            Dim sFilePath As String = FilePath
            If Len(sFilePath) > 0 Then
                ' The old file is removed first; a failed Delete is not checked, and the save
                ' still proceeds.
                If IOHelpers.FileExists(sFilePath, SupportMode) Then
                    Delete()
                End If

                SaveSignedObjectToFile(Of ScheduledInstallerReminderTaskTickler)(Me, sFilePath)

                ' Success is judged by the file existing afterwards.
                bReturn = IOHelpers.FileExists(sFilePath, SupportMode)
            End If
        Catch
        End Try
        ' A successful Save also marks the instance as loaded.
        _IsLoaded = bReturn
        Return bReturn
    End Function

    Public Function Load() As Boolean
        _IsLoaded = False
        Try
            If IOHelpers.FileExists(FilePath, SupportMode) Then
                Dim obj As ScheduledInstallerReminderTaskTickler = GetSignedObjectFromFile(Of ScheduledInstallerReminderTaskTickler)(FilePath)
                If obj IsNot Nothing Then
                    _ScheduleDate = obj.ScheduleDate
                    _IsLoaded = True
                End If
            End If
        Catch
        End Try
        Return _IsLoaded
    End Function

    Public Function Delete() As Boolean
        Dim bReturn As Boolean = False
        Try
            If IOHelpers.FileExists(FilePath, SupportMode) Then
                File.Delete(FilePath)
                bReturn = True
            End If
        Catch
        End Try
        Return bReturn
    End Function

    Public Sub New()
    End Sub

    Public Sub New(ByVal dtSchedule As Date)
        _ScheduleDate = dtSchedule
    End Sub
End Class
