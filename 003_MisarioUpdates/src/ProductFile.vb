Imports System.Xml.Serialization
Imports Misario.Utility.Data

''' <summary>
''' Read-only wrapper that copies a web-service product file.
''' </summary>
<Serializable()>
Public Class ProductFile
    Private _File As New Web.Services.SpankyWebSvc.ProductFile

    Public ReadOnly Property ProductID As String
        Get
            Return _File.ProductID
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            Return _File.Path
        End Get
    End Property

    ''' <summary>
    ''' Worked out again on every read; nothing is cached.
    ''' </summary>
    Public ReadOnly Property InstalledPath As String
        Get
            Return GetInstalledFilePath(Path)
        End Get
    End Property

    Public ReadOnly Property CheckVersion() As Boolean
        Get
            Return _File.CheckVersion
        End Get
    End Property

    Public ReadOnly Property InstallIndicator() As Boolean
        Get
            Return _File.InstallIndicator
        End Get
    End Property

    Public ReadOnly Property VersionMaster() As Boolean
        Get
            Return _File.VersionMaster
        End Get
    End Property

    ''' <summary>
    ''' A Nothing file leaves every property at its default.
    ''' </summary>
    Public Sub New(ByVal file As Web.Services.SpankyWebSvc.ProductFile)
        If Not file Is Nothing Then
            _File.CheckVersion = file.CheckVersion
            _File.InstallIndicator = file.InstallIndicator
            _File.Path = file.Path
            ' The product ID is stored as returned by DataHelpers.InsertGUID, not as received.
            _File.ProductID = DataHelpers.InsertGUID(file.ProductID)
            _File.VersionMaster = file.VersionMaster
        End If
    End Sub
End Class

<Serializable()>
Public Class ProductFiles
    Inherits List(Of ProductFile)
    ''' <summary>
    ''' A Nothing list gives an empty collection. Order follows the input, and Nothing entries
    ''' become default ProductFile objects.
    ''' </summary>
    Public Sub New(filelist As Collections.Generic.IList(Of Web.Services.SpankyWebSvc.ProductFile))
        If Not filelist Is Nothing Then
            For Each f As Web.Services.SpankyWebSvc.ProductFile In filelist
                Add(New ProductFile(f))
            Next
        End If
    End Sub
End Class
