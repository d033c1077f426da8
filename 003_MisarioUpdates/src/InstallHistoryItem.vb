Imports Misario.Utility.IO
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions

''' <summary>
''' One install record, saved as a signed XML file in InstallHistoryPath whose name comes only from
''' its Date.
''' </summary>
<Serializable()> Public Class InstallHistoryItem

#Region " Private Members "

    ''' <summary>
    ''' Defaults to construction time. Changing Date changes the file that Save and Delete act on,
    ''' and leaves any file under the old name in place.
    ''' </summary>
    Private _Date As Date = Date.Now
    Private _UpdateName As String = ""
    Private _ProductID As String = ""
    Private _ProductUpdateID As String = ""
    Private _Product As String = ""
    Private _Version As String = ""
    ''' <summary>
    ''' The three dates stay at NullHandler.NullDate until they are set or loaded.
    ''' </summary>
    Private _DateReleased As Date = NullHandler.NullDate
    Private _DateReceived As Date = NullHandler.NullDate
    Private _DateVerified As Date = NullHandler.NullDate
    ''' <summary>
    ''' The local computer name in upper case; LoadByFileName replaces it with the stored value.
    ''' </summary>
    Private _ComputerName As String = My.Computer.Name.ToUpper()
    Private _InstallType As enumInstallType = enumInstallType.Unknown
    ''' <summary>
    ''' New records start as Pending_Verification with InstallType Unknown.
    ''' </summary>
    Private _InstallStatus As enumInstallHistoryStatus = enumInstallHistoryStatus.Pending_Verification
    Private _ProductNotRequired As Boolean = False

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Properties "

    <Xml.Serialization.XmlAttribute()> _
    Public Property ProductNotRequired() As Boolean
        Get
            Return Me._ProductNotRequired
        End Get
        Set(ByVal value As Boolean)
            Me._ProductNotRequired = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property InstallStatus() As enumInstallHistoryStatus
        Get
            Return Me._InstallStatus
        End Get
        Set(ByVal value As enumInstallHistoryStatus)
            Me._InstallStatus = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property InstallType() As enumInstallType
        Get
            Return Me._InstallType
        End Get
        Set(ByVal value As enumInstallType)
            Me._InstallType = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property ProductID() As String
        Get
            Return _ProductID
        End Get
        Set(ByVal value As String)
            _ProductID = value
        End Set
    End Property
    <Xml.Serialization.XmlAttribute()> _
    Public Property ProductUpdateID() As String
        Get
            Return _ProductUpdateID
        End Get
        Set(ByVal value As String)
            _ProductUpdateID = value
        End Set
    End Property
    ''' <summary>
    ''' Not serialized. Product and Version are joined by one space, for example Product "Tools" and
    ''' Version "2.1" give "Tools 2.1", and both empty give a single space.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property Description() As String
        Get
            Return _Product + " " + _Version
        End Get
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property Product() As String
        Get
            Return _Product
        End Get
        Set(ByVal value As String)
            _Product = value
        End Set
    End Property
    <Xml.Serialization.XmlAttribute()> _
    Public Property Version() As String
        Get
            Return _Version
        End Get
        Set(ByVal value As String)
            _Version = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property DateReleased() As Date
        Get
            Return _DateReleased
        End Get
        Set(ByVal value As Date)
            _DateReleased = value
        End Set
    End Property
    <Xml.Serialization.XmlAttribute()> _
    Public Property DateReceived() As Date
        Get
            Return _DateReceived
        End Get
        Set(ByVal value As Date)
            _DateReceived = value
        End Set
    End Property
    <Xml.Serialization.XmlAttribute()> _
    Public Property DateVerified() As Date
        Get
            Return _DateVerified
        End Get
        Set(ByVal value As Date)
            _DateVerified = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property ComputerName() As String
        Get
            Return _ComputerName
        End Get
        Set(ByVal value As String)
            _ComputerName = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property UpdateName() As String
        Get
            Return _UpdateName
        End Get
        Set(ByVal value As String)
            _UpdateName = value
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

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property FileName() As String
        Get
            Dim s As String = ""
            ' The name is a 14-digit stamp down to the second, so records with Dates in the same
            ' second map to one file, and the later Save replaces the earlier.
            s = IOHelpers.GetValidFileName(Format(_Date, "yyyyMMddHHmmss"))
            ' If GetValidFileName gives an empty result, FileName is empty, and Save and Delete do
            ' nothing.
            If Len(s) > 0 Then
                s = IO.Path.Combine(Globals.IniSettings.InstallHistoryPath, s + ".xml")
            End If
            Return s
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Copies all thirteen stored fields into this instance. A field added to the class must be
    ''' added here too, or reloading drops it.
    ''' </summary>
    Public Function LoadByFileName(ByVal sHistoryItemFileName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            ' An empty path or a missing file returns False without reading anything.
            If Len(sHistoryItemFileName) > 0 AndAlso IOHelpers.FileExists(sHistoryItemFileName, Globals.SupportMode) Then
                Dim ihi As InstallHistoryItem = Globals.GetSignedObjectFromFile(Of InstallHistoryItem)(sHistoryItemFileName)
                ' A read that gives Nothing leaves every field unchanged and returns False.
                If ihi IsNot Nothing Then
                    Me._UpdateName = ihi.UpdateName
                    Me._ComputerName = ihi.ComputerName
                    Me._Date = ihi.Date
                    Me._DateReceived = ihi.DateReceived
                    Me._DateReleased = ihi.DateReleased
                    Me._DateVerified = ihi.DateVerified
                    Me._Product = ihi.Product
                    Me._ProductID = ihi.ProductID
                    Me._ProductUpdateID = ihi.ProductUpdateID
                    Me._Version = ihi.Version
                    Me._InstallType = ihi.InstallType
                    Me._InstallStatus = ihi.InstallStatus
                    Me._ProductNotRequired = ihi.ProductNotRequired
                    bResult = True
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Replaces any file already at the Date-derived path. Returns True only if the file exists
    ''' afterwards.
    ''' </summary>
    Public Function Save() As Boolean
        Dim sPath As String = Me.FileName
        Dim bSuccess As Boolean = False
        Try
            If Len(sPath) > 0 Then
                ' The result of Delete is ignored, so the signed write still runs if the old file
                ' could not be removed.
                If IOHelpers.FileExists(sPath, Globals.SupportMode) Then Me.Delete()
                Globals.SaveSignedObjectToFile(Of InstallHistoryItem)(Me, sPath)
                ' Success is judged by the file being present, not by the save call.
                bSuccess = IOHelpers.FileExists(sPath, Globals.SupportMode)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' Returns True when there is nothing to delete; returns False only when deletion throws.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim sPath As String = Me.FileName
        Dim bSuccess As Boolean = True
        Try
            If Len(sPath) > 0 AndAlso IOHelpers.FileExists(sPath, Globals.SupportMode) Then IO.File.Delete(sPath)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
            bSuccess = False
        End Try
        Return bSuccess
    End Function

#End Region

End Class
