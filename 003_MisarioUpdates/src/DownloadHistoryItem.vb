Imports Misario.Utility.IO
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions

''' <summary>
''' One download record, saved as a signed XML file whose name comes only from its Date.
''' </summary>
<Serializable()> Public Class DownloadHistoryItem

#Region " Private Members "

    ''' <summary>
    ''' Defaults to construction time, which also fixes the file name until Date is changed.
    ''' </summary>
    Private _Date As Date = Date.Now
    Private _UpdateName As String = ""
    Private _FileSize As Long = 0
    Private _ProductUpdateID As String = ""
    Private _RemoteTaskID As String = ""
    Private _Type As enumDownloadType = enumDownloadType.Update
    ''' <summary>
    ''' The local computer name in upper case; LoadByFileName replaces it with the stored value.
    ''' </summary>
    Private _ComputerName As String = My.Computer.Name.ToUpper

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Properties "

    <Xml.Serialization.XmlAttribute()> _
    Public Property FileSize() As Long
        Get
            Return Me._FileSize
        End Get
        Set(ByVal value As Long)
            Me._FileSize = value
        End Set
    End Property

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
    Public Property ProductUpdateID() As String
        Get
            Return Me._ProductUpdateID
        End Get
        Set(ByVal value As String)
            Me._ProductUpdateID = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property RemoteTaskID() As String
        Get
            Return Me._RemoteTaskID
        End Get
        Set(ByVal value As String)
            Me._RemoteTaskID = value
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
            ' The name is a 14-digit stamp down to the second, so two items with Dates in the same
            ' second share one file, and the later Save replaces the earlier.
            s = IOHelpers.GetValidFileName(Format(_Date, "yyyyMMddHHmmss"))
            ' If GetValidFileName gives an empty result, FileName is empty, and Save and Delete do
            ' nothing.
            If Len(s) > 0 Then
                s = IO.Path.Combine(Globals.IniSettings.DownloadHistoryPath, s + ".xml")
            End If
            Return s
        End Get
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property Type() As enumDownloadType
        Get
            Return _Type
        End Get
        Set(ByVal value As enumDownloadType)
            _Type = value
        End Set
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Copies all seven stored fields into this instance. A field added to the class must be added
    ''' here too, or it is lost on reload. Returns False, with fields unchanged, when the path is
    ''' empty, the file is missing, the read gives Nothing or anything throws.
    ''' </summary>
    Public Function LoadByFileName(ByVal sHistoryItemFileName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If Len(sHistoryItemFileName) > 0 AndAlso IOHelpers.FileExists(sHistoryItemFileName, Globals.SupportMode) Then
                Dim dhi As DownloadHistoryItem = Globals.GetSignedObjectFromFile(Of DownloadHistoryItem)(sHistoryItemFileName)
                If dhi IsNot Nothing Then
                    Me._ProductUpdateID = dhi.ProductUpdateID
                    Me._RemoteTaskID = dhi.RemoteTaskID
                    Me._UpdateName = dhi.UpdateName
                    Me._ComputerName = dhi.ComputerName
                    Me._FileSize = dhi.FileSize
                    Me._Date = dhi.Date
                    Me._Type = dhi.Type
                    bResult = True
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Replaces any file already at the Date-derived path.
    ''' </summary>
    Public Function Save() As Boolean
        Dim sPath As String = Me.FileName
        Dim bSuccess As Boolean = False
        Try
            If Len(sPath) > 0 Then
                ' The result of Delete is ignored, so the signed write runs even if the old file
                ' stays.
                If IOHelpers.FileExists(sPath, Globals.SupportMode) Then Me.Delete()
                Globals.SaveSignedObjectToFile(Of DownloadHistoryItem)(Me, sPath)
                ' Success is judged by the file being present afterwards, not by the save call.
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
