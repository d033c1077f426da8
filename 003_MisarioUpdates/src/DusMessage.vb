Imports System.IO
Imports System.Xml.Serialization
Imports Misario.Utility.Data
Imports Misario.Utility.IO
Imports Misario.Utility.Exceptions
Imports System.Text.RegularExpressions

''' <summary>
''' Wraps a web-service message and adds the site delivery date and this computer's history.
''' Only members marked XmlAttribute go into the message file.
''' </summary>
<Serializable()>
Public Class Message
    Private _Msg As New Web.Services.SpankyWebSvc.DusMessage
    Private _DateDeliveredToSite As Date = NullHandler.NullDate
    Private _Deleted As Boolean = False

    Private _History As New MessageHistoryItem

    <XmlAttribute()>
    Public Property ID() As String
        Get
            Return _Msg.ID
        End Get
        Set(value As String)
            _Msg.ID = value
        End Set
    End Property

    ''' <summary>
    ''' A message with no expiration date never expires. One whose expiration equals the current
    ''' time already counts as expired.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property IsExpired() As Boolean
        Get
            If NullHandler.IsNullDate(ExpirationDate) Then
                Return False
            Else

                Return (ExpirationDate <= DataHelpers.DateNow)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Empty when the ID yields no valid file name; Save and Delete then do nothing. ID must
    ''' not be Nothing, or ToUpper throws. The ID is upper-cased, so "abc" and "ABC" share the
    ''' file "ABC.xml".
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property ActiveFileName() As String
        Get
            Dim FileName As String = ""
            FileName = IOHelpers.GetValidFileName(ID.ToUpper)
            If Len(FileName) > 0 Then FileName = IO.Path.Combine(Globals.IniSettings.MessageReceivedPath, FileName & ".xml")
            Return FileName
        End Get
    End Property

    ''' <summary>
    ''' Same naming rule as ActiveFileName, but in the expired folder. Moving a message keeps
    ''' its file name.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property ExpiredFileName() As String
        Get
            Dim FileName As String = ""
            FileName = IOHelpers.GetValidFileName(ID.ToUpper)
            If Len(FileName) > 0 Then FileName = IO.Path.Combine(Globals.IniSettings.MessageExpiredPath, FileName & ".xml")
            Return FileName
        End Get
    End Property

    <XmlAttribute()>
    Public Property Body() As String
        Get
            Return _Msg.Body
        End Get
        Set(value As String)
            _Msg.Body = value
        End Set
    End Property

    <XmlAttribute()>
    Public Property Subject() As String
        Get
            Return _Msg.Subject
        End Get
        Set(value As String)
            _Msg.Subject = value
        End Set
    End Property

    <XmlAttribute()>
    Public Property IsRtf() As Boolean
        Get
            Return _Msg.IsRtf
        End Get
        Set(value As Boolean)
            _Msg.IsRtf = value
        End Set
    End Property

    <XmlAttribute()>
    Public Property DeliveryDate() As Date
        Get
            Return _Msg.DeliveryDate
        End Get
        Set(value As Date)
            _Msg.DeliveryDate = value
        End Set
    End Property

    <XmlAttribute()>
    Public Property ExpirationDate() As Date
        Get
            Return _Msg.ExpirationDate
        End Get
        Set(value As Date)
            _Msg.ExpirationDate = value
        End Set
    End Property

    <XmlAttribute()>
    Public Property DateDeliveredToSite() As Date
        Get
            Return _DateDeliveredToSite
        End Get
        Set(value As Date)
            _DateDeliveredToSite = value
        End Set
    End Property

    ''' <summary>
    ''' The words match anywhere in the upper-cased text, including inside longer words. Any
    ''' exception reports the message as not offensive.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property IsOffensiveMessage As Boolean
        Get
            Try
                Dim r As New Regex("FUCK|SHIT|PUSSY|PISS|CUNT|BITCH|BASTARD|DAMN|COCK|NIGGER|TWAT|PUSSIES|BLOWJOB|DICK|SLUT")
                ' The space keeps the end of the subject and the start of the body from
                ' joining into a match.
                Dim match As Match = r.Match((Subject & " " & Body).ToUpper)
                If Not match Is Nothing Then If match.Success = True Then Return True
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Read-state members are XmlIgnore because they live in the separate per-computer history
    ''' file, not in the message file.
    ''' </summary>
    <XmlIgnore()>
    Public Property DateDeliveredToComputer() As Date
        Get
            Return _History.DateDelivered
        End Get
        Set(value As Date)
            _History.DateDelivered = value
        End Set
    End Property

    ''' <summary>
    ''' Priority is set only by the web-service constructor. The message file has no priority,
    ''' so a message loaded from disk has the default priority.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property HighPriority() As Boolean
        Get
            Return _Msg.Priority = Web.Services.SpankyWebSvc.enumDusMessagePriority.High
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property IsDeliveredToComputer As Boolean
        Get
            Return Not NullHandler.IsNullDate(DateDeliveredToComputer)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property IsRead As Boolean
        Get
            Return Not NullHandler.IsNullDate(DateRead)
        End Get
    End Property

    <XmlIgnore()>
    Public Property DateRead() As Date
        Get
            Return _History.DateRead
        End Get
        Set(value As Date)
            _History.DateRead = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property DeletedForComputer As Boolean
        Get
            Return _History.Deleted
        End Get
        Set(value As Boolean)
            _History.Deleted = value
        End Set
    End Property

    <XmlIgnore()>
    Public ReadOnly Property History As MessageHistoryItem
        Get
            Return _History
        End Get
    End Property


    ''' <summary>
    ''' Copies fields from a deserialized instance because Me cannot be replaced. Returns False
    ''' for an empty name, a missing or unreadable file, or an error. Errors are reported only
    ''' in SupportMode.
    ''' </summary>
    Function LoadByFileName(ByVal sMsgFileName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If Len(sMsgFileName) > 0 Then
                If IOHelpers.FileExists(sMsgFileName, SupportMode) Then
                    Dim m As Message = GetSignedObjectFromFile(Of Message)(sMsgFileName)
                    If Not m Is Nothing Then
                        Me.ID = m.ID
                        Me.Body = m.Body
                        Me.DateDeliveredToSite = m.DateDeliveredToSite
                        Me.Subject = m.Subject
                        Me.IsRtf = m.IsRtf

                        Me.DeliveryDate = m.DeliveryDate
                        Me.ExpirationDate = m.ExpirationDate

                        ' Must follow the ID assignment, since the history file is found by
                        ' message ID.
                        _History.LoadByDusMessageID(Me.ID)

                        bResult = True
                    End If
                End If
            End If
        Catch ex As Exception
            If SupportMode Then Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Removes any existing file first and judges success by whether the file exists
    ''' afterwards. Errors are always reported, unlike in LoadByFileName.
    ''' </summary>
    Function Save(ByVal sFileName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If Len(sFileName) > 0 Then
                If IOHelpers.FileExists(sFileName, SupportMode) Then Delete(sFileName)
                SaveSignedObjectToFile(Of Message)(Me, sFileName)
                bResult = IOHelpers.FileExists(sFileName, SupportMode)
            End If
        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
        Return bResult
    End Function

    Function SaveToActive() As Boolean
        Return Save(ActiveFileName)
    End Function
    Function SaveToExpired() As Boolean
        Return Save(ExpiredFileName)
    End Function
    Function DeleteFromActive() As Boolean
        Return Delete(ActiveFileName)
    End Function
    Function DeleteFromExpired() As Boolean
        Return Delete(ExpiredFileName)
    End Function

    ''' <summary>
    ''' Returns True when the name is empty or the file is absent. It returns False only when
    ''' the delete throws.
    ''' </summary>
    Function Delete(ByVal sFileName As String) As Boolean
        Dim bResult As Boolean = True
        Try
            If Len(sFileName) > 0 Then
                If IOHelpers.FileExists(sFileName, SupportMode) Then
                    File.Delete(sFileName)
                End If
            End If
        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
            bResult = False
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Writes this computer's history to its own file, keyed by message ID.
    ''' </summary>
    Function SaveHistory() As Boolean
        Try
            If Not _History Is Nothing Then
                _History.Save()
            End If
        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Function

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Copies each field into the message's own instance. A Nothing message leaves an empty
    ''' message with default history.
    ''' </summary>
    Public Sub New(ByVal msg As Web.Services.SpankyWebSvc.DusMessage)
        Me.New
        If Not msg Is Nothing Then
            _Msg.Body = msg.Body
            _Msg.Deleted = msg.Deleted
            _Msg.DeliveryDate = msg.DeliveryDate
            _Msg.ExpirationDate = msg.ExpirationDate
            _Msg.ID = msg.ID
            _Msg.IsRtf = msg.IsRtf
            _Msg.Priority = msg.Priority
            _Msg.Subject = msg.Subject

            _History.LoadByDusMessageID(_Msg.ID)
        End If
    End Sub
End Class

''' <summary>
''' Per-computer delivery, read and deleted state for one message, stored as one file per
''' message ID.
''' </summary>
<Serializable()>
Public Class MessageHistoryItem
    Private _DateDelivered As Date = NullHandler.NullDate
    Private _DateRead As Date = NullHandler.NullDate
    Private _DusMessageID As String = ""
    ''' <summary>
    ''' Defaults to this machine's upper-cased name. Loading a file replaces it with the stored
    ''' name.
    ''' </summary>
    Private _ComputerName As String = My.Computer.Name.ToUpper
    Private _Deleted As Boolean = False

    <XmlAttribute()>
    Public Property ComputerName() As String
        Get
            Return _ComputerName
        End Get
        Set(value As String)
            _ComputerName = value
        End Set
    End Property

    <XmlAttribute()>
    Public Property DusMessageID() As String
        Get
            Return _DusMessageID
        End Get
        Set(value As String)
            _DusMessageID = value
        End Set
    End Property

    <XmlAttribute()>
    Public Property DateDelivered() As Date
        Get
            Return _DateDelivered
        End Get
        Set(value As Date)
            _DateDelivered = value
        End Set
    End Property

    <XmlAttribute()>
    Public Property DateRead() As Date
        Get
            Return _DateRead
        End Get
        Set(value As Date)
            _DateRead = value
        End Set
    End Property

    <XmlAttribute()>
    Public Property Deleted() As Boolean
        Get
            Return _Deleted
        End Get
        Set(value As Boolean)
            _Deleted = value
        End Set
    End Property

    <XmlIgnore()>
    Public ReadOnly Property FileName() As String
        Get
            Dim s As String = ""
            s = IOHelpers.GetValidFileName(_DusMessageID.ToUpper)
            If DataHelpers.Len(s) > 0 Then
                s = IO.Path.Combine(Globals.IniSettings.MessageHistoryPath, s & ".xml")
            End If
            Return s
        End Get
    End Property

    ''' <summary>
    ''' The ID is kept even when no file exists, so a later Save creates the file for this ID.
    ''' </summary>
    Function LoadByDusMessageID(ByVal sDusMessageID As String) As Boolean
        Dim bResult As Boolean = False
        Try
            _DusMessageID = sDusMessageID
            bResult = LoadByFileName(FileName)
        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' If the file is missing or unreadable, all fields keep their current values.
    ''' </summary>
    Function LoadByFileName(ByVal sHistoryItemFileName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If DataHelpers.Len(sHistoryItemFileName) > 0 Then
                If IOHelpers.FileExists(sHistoryItemFileName, SupportMode) Then
                    Dim hi As MessageHistoryItem = GetSignedObjectFromFile(Of MessageHistoryItem)(sHistoryItemFileName)
                    If Not hi Is Nothing Then
                        _DusMessageID = hi.DusMessageID
                        _ComputerName = hi.ComputerName
                        _DateDelivered = hi.DateDelivered
                        _DateRead = hi.DateRead
                        _Deleted = hi.Deleted

                        bResult = True
                    End If
                End If
            End If
        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Same pattern as Message.Save: delete, write, then check that the file exists.
    ''' </summary>
    Function Save() As Boolean
        Dim s As String = FileName
        Dim bResult As Boolean = False
        Try
            If DataHelpers.Len(s) > 0 Then
                If IOHelpers.FileExists(s, SupportMode) Then Delete()
                SaveSignedObjectToFile(Of MessageHistoryItem)(Me, s)
                bResult = IOHelpers.FileExists(s, SupportMode)
            End If
        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
        Return bResult
    End Function

    Function Delete() As Boolean
        Dim s As String = FileName
        Dim bResult As Boolean = True
        Try
            If DataHelpers.Len(s) > 0 Then
                If IOHelpers.FileExists(s, SupportMode) Then
                    File.Delete(s)
                End If
            End If
        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
            bResult = False
        End Try
        Return bResult
    End Function

    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' In-memory list of the received messages that are current for this computer.
''' </summary>
<Serializable()>
Public Class Messages
    Inherits List(Of Message)

    ''' <summary>
    ''' Expired messages are moved to the expired folder and left out of the list. Messages
    ''' deleted for this computer stay on disk but are skipped. Files that fail to load are
    ''' skipped silently.
    ''' </summary>
    Function LoadReceived() As Boolean
        Dim bResult As Boolean = False
        Try
            Dim ar() As String = Directory.GetFiles(Globals.IniSettings.MessageReceivedPath, "*.xml")
            ' Clear runs after the folder is listed. If listing throws, the previous contents
            ' stay and the result is False.
            Clear()
            Dim sFileName As String
            For Each sFileName In ar
                Dim m As New Message
                If m.LoadByFileName(sFileName) Then
                    If m.IsExpired Then
                        ' The active copy is removed before the expired copy is written.
                        m.DeleteFromActive()
                        m.SaveToExpired()
                    ElseIf Not m.DeletedForComputer Then
                        Add(m)
                    End If
                End If
            Next

            SortByDateDescending()
            bResult = True
        Catch ex As Exception
            If SupportMode Then ExceptionHandler.HandleException(ex)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Sorts ascending and then reverses. List.Sort is not stable, so messages with equal site
    ''' dates have no fixed order.
    ''' </summary>
    Public Sub SortByDateDescending()
        Sort(New ByDateComparer)
        Reverse()
    End Sub
    Public Sub SortByDateAscending()
        Sort(New ByDateComparer)
    End Sub

    ''' <summary>
    ''' Orders by site delivery date. Messages with no date sort wherever NullHandler.NullDate
    ''' compares.
    ''' </summary>
    Private Class ByDateComparer
        Implements IComparer(Of Message)
        Public Function Compare(ByVal x As Message, ByVal y As Message) As Integer Implements IComparer(Of Message).Compare
            Return x.DateDeliveredToSite.CompareTo(y.DateDeliveredToSite)
        End Function
    End Class
End Class
