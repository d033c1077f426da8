Imports Misario.Utility.IO
Imports Misario.Utility.Data

''' <summary>
''' A lock file in LocksPath named from ID, recording which computer took it and when. It is written
''' as plain XML, unlike the signed history files.
''' </summary>
<Serializable()> Public Class Lock

#Region " Private Members "

    Private _ID As String = ""
    Private _Date As Date = Date.Now
    Private _ComputerName As String = My.Computer.Name.ToUpper
    ''' <summary>
    ''' Zero means the expiry check uses Globals.IniSettings.LockLifetimeMinutes instead.
    ''' </summary>
    Private _LifetimeMinutes As Integer = 0

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal sID As String)
        MyBase.New()
        _ID = sID
    End Sub

    Public Sub New(ByVal sID As String, ByVal iLifetimeMinutes As Integer)
        MyBase.New()
        _ID = sID
        _LifetimeMinutes = iLifetimeMinutes
    End Sub

#End Region

#Region " Properties "

    <Xml.Serialization.XmlAttribute()> _
    Public Property ComputerName() As String
        Get
            Return Me._ComputerName
        End Get
        Set(ByVal value As String)
            Me._ComputerName = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property [Date]() As Date
        Get
            Return _Date
        End Get
        Set(ByVal value As Date)
            _Date = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property LifetimeMinutes() As Integer
        Get
            Return _LifetimeMinutes
        End Get
        Set(ByVal value As Integer)
            _LifetimeMinutes = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property IsMyLock() As Boolean
        Get
            ' Compares against the local computer name without regard to case.
            Return Me.IsComputerLock(My.Computer.Name)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Default Public ReadOnly Property IsComputerLock(ByVal sComputerName As String) As Boolean
        Get
            Dim bResult As Boolean = False
            ' sComputerName must not be Nothing. Both sides are upper-cased, so "pc1" matches
            ' "PC1".
            If _ComputerName.ToUpper = sComputerName.ToUpper Then
                bResult = True
            End If
            Return bResult
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property IsExpired() As Boolean
        Get
            Dim iLifetimeMinutes As Integer = Globals.IniSettings.LockLifetimeMinutes
            Dim bResponse As Boolean = False
            ' A positive stored lifetime overrides the configured one; zero or a negative value
            ' falls back to LockLifetimeMinutes.
            If Me._LifetimeMinutes > 0 Then iLifetimeMinutes = Me._LifetimeMinutes
            ' Strictly after, for example a lock taken at 10:00 with 30 minutes still holds at
            ' exactly 10:30 and expires only after that.
            If DateNow() > DateAdd(DateInterval.Minute, iLifetimeMinutes, Me._Date) Then
                bResponse = True
            End If
            Return bResponse
        End Get
    End Property


#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Reads a lock file into this instance. Any error is swallowed and gives False, with fields
    ''' unchanged.
    ''' </summary>
    Public Function LoadByFileName(ByVal sLockFile As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If Len(sLockFile) > 0 AndAlso IOHelpers.FileExists(sLockFile, Globals.SupportMode) Then
                Dim oLoaded As Lock = ClassSerialization.DeserializeObjectFromXmlFile(Of Lock)(sLockFile)
                If oLoaded IsNot Nothing Then
                    Me._ID = oLoaded.ID
                    Me._ComputerName = oLoaded.ComputerName
                    Me._Date = oLoaded.Date
                    Me._LifetimeMinutes = oLoaded.LifetimeMinutes
                    bResult = True
                End If
            End If
        Catch
        End Try
        Return bResult
    End Function

    Public Function LoadByID(ByVal sID As String) As Boolean
        Return LoadByFileName(Locks.GetLockFileNameByID(sID))
    End Function

    ''' <summary>
    ''' Save does not check which computer holds an existing file; it deletes and rewrites it.
    ''' Locks.SetLock does the ownership check before saving.
    ''' </summary>
    Public Function Save() As Boolean
        Dim sLockFile As String = Locks.GetLockFileNameByID(Me._ID)
        Dim bSuccess As Boolean = False
        Try
            If Len(sLockFile) > 0 Then
                If IOHelpers.FileExists(sLockFile, Globals.SupportMode) Then Me.Delete()
                ClassSerialization.SerializeObjectToXmlFile(sLockFile, Me, Nothing, "")
                ' Success is judged by the file being present afterwards.
                bSuccess = IOHelpers.FileExists(sLockFile, Globals.SupportMode)
            End If
        Catch
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' Returns True when there is nothing to delete; returns False only when deletion throws.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim sLockFile As String = Locks.GetLockFileNameByID(Me._ID)
        Dim bSuccess As Boolean = True
        Try
            If Len(sLockFile) > 0 AndAlso IOHelpers.FileExists(sLockFile, Globals.SupportMode) Then IO.File.Delete(sLockFile)
        Catch
            bSuccess = False
        End Try
        Return bSuccess
    End Function

#End Region

End Class
