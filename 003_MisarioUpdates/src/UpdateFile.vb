' Wraps one file of a product update, as described by the web service, in a read-only serializable
' object. UpdateFiles turns a whole list of such records into a list of wrappers. The UpdateFile
' constructor copies each field of the service record into a private instance, passing ProductID
' through DataHelpers.InsertGUID on the way. Every property then reads from that copy. A Nothing
' record yields a wrapper whose values are the defaults of a fresh record.
Imports Misario.Web.Services
Imports Misario.Utility.Data

''' <summary>
''' external facing interface for Customer Update File
''' This is just 1 of many files that make up a product update
''' </summary>
<Serializable()>
Public Class UpdateFile

#Region "Declares"
    ''' <summary>
    ''' Assigned in every constructor call, so the getters never dereference Nothing.
    ''' </summary>
    Private _File As SpankyWebSvc.CustomerUpdateFile4
#End Region

#Region "Public Properties"
    Public ReadOnly Property MisarioApplication As SpankyWebSvc.enumMisarioApplication
        Get
            Return Me._File.MisarioApplication
        End Get
    End Property

    Public ReadOnly Property FileDate As DateTime
        Get
            Return Me._File.FileDate
        End Get
    End Property

    Public ReadOnly Property FileName As String
        Get
            Return Me._File.FileName
        End Get
    End Property

    Public ReadOnly Property FileSize As Long
        Get
            Return Me._File.FileSize
        End Get
    End Property

    Public ReadOnly Property FileURL As String
        Get
            Return Me._File.FileURL
        End Get
    End Property

    Public ReadOnly Property UpdateDescription As String
        Get
            Return Me._File.UpdateDescription
        End Get
    End Property

    Public ReadOnly Property DusBlurb As String
        Get
            Return Me._File.DusBlurb
        End Get
    End Property

    Public ReadOnly Property HasDocumentation As Boolean
        Get
            Return Me._File.HasDocumentation
        End Get
    End Property

    Public ReadOnly Property SupportInstallOnly As Boolean
        Get
            Return Me._File.SupportInstallOnly
        End Get
    End Property

    Public ReadOnly Property ProductNotRequired As Boolean
        Get
            Return Me._File.ProductNotRequired
        End Get
    End Property

    Public ReadOnly Property Version As String
        Get
            Return Me._File.Version
        End Get
    End Property

    Public ReadOnly Property ProductID As String
        Get
            Return Me._File.ProductID
        End Get
    End Property

    Public ReadOnly Property ProductUpdateID As String
        Get
            Return Me._File.ProductUpdateID
        End Get
    End Property

    ''' <summary>
    ''' ProductName reads the record's AppName field.
    ''' </summary>
    Public ReadOnly Property ProductName As String
        Get
            Return Me._File.AppName
        End Get
    End Property

    ''' <summary>
    ''' Returns the array shared with the source record, because the constructor copies the
    ''' reference rather than the elements; a change to an element shows through both.
    ''' </summary>
    Public ReadOnly Property Dependencies As SpankyWebSvc.CustomerUpdateFileDependency()
        Get
            Return Me._File.Dependencies
        End Get
    End Property
#End Region

#Region "New"
    Public Sub New(ByVal file As SpankyWebSvc.CustomerUpdateFile4)

        Me._File = New SpankyWebSvc.CustomerUpdateFile4

        If Not IsNothing(file) Then
            Me._File.AppName = file.AppName
            Me._File.ProductUpdateID = file.ProductUpdateID
            Me._File.MisarioApplication = file.MisarioApplication
            Me._File.FileDate = file.FileDate
            Me._File.FileName = file.FileName
            Me._File.FileSize = file.FileSize
            Me._File.FileURL = file.FileURL
            Me._File.UpdateDescription = file.UpdateDescription
            Me._File.Version = file.Version

            ' ProductID is the only field not copied verbatim: it is stored as
            ' DataHelpers.InsertGUID returns it.
            Me._File.ProductID = DataHelpers.InsertGUID(file.ProductID)
            Me._File.Dependencies = file.Dependencies
            Me._File.DusBlurb = file.DusBlurb
            Me._File.HasDocumentation = file.HasDocumentation
            Me._File.SupportInstallOnly = file.SupportInstallOnly
            Me._File.ProductNotRequired = file.ProductNotRequired

        End If

    End Sub

#End Region
End Class

<Serializable()>
Public Class UpdateFiles
    Inherits List(Of UpdateFile)
    ''' <summary>
    ''' A Nothing list yields an empty collection. Each entry, including a Nothing entry, becomes
    ''' one UpdateFile in the same order.
    ''' </summary>
    Public Sub New(ByVal filelist As IList(Of SpankyWebSvc.CustomerUpdateFile4))
        If Not filelist Is Nothing Then
            For Each file As SpankyWebSvc.CustomerUpdateFile4 In filelist
                Me.Add(New UpdateFile(file))
            Next
        End If
    End Sub
End Class
