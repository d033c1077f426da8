' Records one product update as tracked in local or remote update history, in a form the
' XmlSerializer can write and read back. Most properties are plain get/set pairs over fields with
' defaults, serialized as XML attributes. DataFileName and the computed Description,
' StatusDescription and Installed are marked XmlIgnore and are not written. StatusDescription and
' Installed both derive from Status, so setting Status changes both the text shown and whether the
' update counts as installed. Three nested comparers sort items by release, install or receipt
' date.
Imports Misario.Web.Services
Imports Misario.Utility.Data

''' <summary>
''' local/remote update history item
''' </summary>
<Serializable()>
Public Class UpdateHistoryItem

#Region "Declares"
    ''' <summary>
    ''' Each new instance gets a fresh GUID string. XmlSerializer builds objects through the
    ''' parameterless constructor, so this value stands only until a stored ID attribute overwrites
    ''' it.
    ''' </summary>
    Private _ID As String = Guid.NewGuid.ToString
    Private _FileName As String = ""        'full path and file name
    Private _DataFileName As String = ""        'full path and file name
    Private _ProductUpdateID As String = ""
    Private _ProductID As String = ""
    Private _Product As String = ""
    Private _Version As String = ""
    Private _DusBlurb As String = ""
    Private _HasDocumentation As Boolean = False
    ''' <summary>
    ''' Dates start at NullHandler.NullDate rather than DateTime's default. The comparers below
    ''' order an unset date by that value like any other date.
    ''' </summary>
    Private _DateReleased As DateTime = NullHandler.NullDate
    Private _DateReceived As DateTime = NullHandler.NullDate
    Private _DateInstalled As DateTime = NullHandler.NullDate
    ''' <summary>
    ''' Status starts at None, which StatusDescription reports as Unknown and Installed treats as
    ''' not installed.
    ''' </summary>
    Private _InstallType As enumInstallType = enumInstallType.Unknown
    Private _Status As enumUpdateStatus = enumUpdateStatus.None
    Private _AllowManualInstallNow As Boolean = False
    Private _ProductNotRequired As Boolean = False
#End Region


#Region "Public Properties"
    ''' <summary>
    ''' XmlAttribute writes the value as an attribute of the item's element rather than as a child
    ''' element; every property marked this way is handled alike.
    ''' </summary>
    <Xml.Serialization.XmlAttribute()>
    Public Property ID As String
        Get
            Return Me._ID
        End Get
        Set(value As String)
            Me._ID = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property ProductNotRequired As Boolean
        Get
            Return Me._ProductNotRequired
        End Get
        Set(value As Boolean)
            Me._ProductNotRequired = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property AllowManualInstallNow As Boolean
        Get
            Return Me._AllowManualInstallNow
        End Get
        Set(value As Boolean)
            Me._AllowManualInstallNow = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property InstallType As enumInstallType
        Get
            Return Me._InstallType
        End Get
        Set(value As enumInstallType)
            Me._InstallType = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property ProductID As String
        Get
            Return Me._ProductID
        End Get
        Set(value As String)
            Me._ProductID = value
        End Set
    End Property
    <Xml.Serialization.XmlAttribute()>
    Public Property ProductUpdateID As String
        Get
            Return Me._ProductUpdateID
        End Get
        Set(value As String)
            Me._ProductUpdateID = value
        End Set
    End Property
    ''' <summary>
    ''' Joins Product and Version with one space; for example, Product "Ledger" and Version "4.2"
    ''' give "Ledger 4.2". It is not serialized.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute()>
    Public ReadOnly Property Description As String
        Get
            Return Me._Product & " " & Me._Version
        End Get
    End Property
    ''' <summary>
    ''' Not written to XML, so after deserialization this reverts to its initial value until code
    ''' sets it again.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute()>
    Public Property DataFileName As String
        Get
            Return Me._DataFileName
        End Get
        Set(value As String)
            Me._DataFileName = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property FileName As String
        Get
            Return Me._FileName
        End Get
        Set(value As String)
            Me._FileName = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property Product As String
        Get
            Return Me._Product
        End Get
        Set(value As String)
            Me._Product = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property Version As String
        Get
            Return Me._Version
        End Get
        Set(value As String)
            Me._Version = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property DateReleased As DateTime
        Get
            Return Me._DateReleased
        End Get
        Set(value As DateTime)
            Me._DateReleased = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property DateReceived As DateTime
        Get
            Return Me._DateReceived
        End Get
        Set(value As DateTime)
            Me._DateReceived = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property DateInstalled As DateTime
        Get
            Return Me._DateInstalled
        End Get
        Set(value As DateTime)
            Me._DateInstalled = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property Status As enumUpdateStatus
        Get
            Return Me._Status
        End Get
        Set(value As enumUpdateStatus)
            Me._Status = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property HasDocumentation As Boolean
        Get
            Return Me._HasDocumentation
        End Get
        Set(value As Boolean)
            Me._HasDocumentation = value
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()>
    Public Property DusBlurb As String
        Get
            Return Me._DusBlurb
        End Get
        Set(value As String)
            Me._DusBlurb = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()>
    Public ReadOnly Property StatusDescription As String
        Get
            Dim sDescription As String = ""
            ' Installed_and_Unreleased and Not_Installed_and_Unreleased share one message, so the
            ' text alone does not show whether the update is installed; Installed answers that.
            ' Case Else covers None and any value not listed.
            Select Case Me._Status
                Case enumUpdateStatus.Installed
                    sDescription = "Installed Ok"
                Case enumUpdateStatus.Installed_and_Incomplete
                    sDescription = "Installation incomplete"
                Case enumUpdateStatus.Installed_and_Incomplete_and_Product_Missing
                    sDescription = "Installation incomplete and product missing"
                Case enumUpdateStatus.Installed_and_Unreleased
                    sDescription = "Unreleased, deprecated or unrecognized"
                Case enumUpdateStatus.Installed_but_Not_By_DUS
                    sDescription = "Not installed by DUS"
                Case enumUpdateStatus.Not_Installed_and_Prerequisites_Missing
                    sDescription = "Prerequisite(s) not met"
                Case enumUpdateStatus.Not_Installed_and_Product_Missing
                    sDescription = "Product missing"
                Case enumUpdateStatus.Not_Installed_and_Unreleased
                    sDescription = "Unreleased, deprecated or unrecognized"
                Case enumUpdateStatus.Not_Installed_Bad_Signature
                    sDescription = "Bad or missing digital signature"
                Case enumUpdateStatus.Ready_To_Install
                    sDescription = "Ready to install"
                Case enumUpdateStatus.Ready_To_Install_By_Support
                    sDescription = "Ready to install by Support"
                Case Else
                    sDescription = "Unknown"
            End Select
            Return sDescription
        End Get
    End Property
    <Xml.Serialization.XmlIgnoreAttribute()>
    Public ReadOnly Property Installed As Boolean
        Get
            ' True for exactly the five statuses whose names begin with Installed, including
            ' incomplete installs and installs not done by DUS. None, every Not_Installed status
            ' and both Ready_To_Install statuses give False.
            Return (Me._Status = enumUpdateStatus.Installed _
                    OrElse Me._Status = enumUpdateStatus.Installed_and_Incomplete _
                    OrElse Me._Status = enumUpdateStatus.Installed_and_Incomplete_and_Product_Missing _
                    OrElse Me._Status = enumUpdateStatus.Installed_and_Unreleased _
                    OrElse Me._Status = enumUpdateStatus.Installed_but_Not_By_DUS)
        End Get
    End Property
#End Region

#Region "New"
    ''' <summary>
    ''' Lets XmlSerializer create instances; all fields take their initial values, including a new
    ''' ID.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Sets only FileName; every other field keeps its initial value.
    ''' </summary>
    Public Sub New(ByVal sFileName As String)
        MyBase.New()
        Me._FileName = sFileName
    End Sub
#End Region

#Region "Publics"

    ''' <summary>
    ''' Sorts ascending by DateReleased. A Nothing x or y throws NullReferenceException, so a list
    ''' sorted with it must hold no Nothing entries.
    ''' </summary>
    Public Class ByDateReleasedComparer
        Implements IComparer(Of UpdateHistoryItem)
        Public Function Compare(ByVal x As UpdateHistoryItem, ByVal y As UpdateHistoryItem) As Integer _
                Implements IComparer(Of UpdateHistoryItem).Compare
            Return x.DateReleased.CompareTo(y.DateReleased)
        End Function
    End Class
    ''' <summary>
    ''' Same ascending order and Nothing rule, keyed on DateInstalled.
    ''' </summary>
    Public Class ByDateInstalledComparer
        Implements IComparer(Of UpdateHistoryItem)
        Public Function Compare(ByVal x As UpdateHistoryItem, ByVal y As UpdateHistoryItem) As Integer _
                Implements IComparer(Of UpdateHistoryItem).Compare
            Return x.DateInstalled.CompareTo(y.DateInstalled)
        End Function
    End Class
    ''' <summary>
    ''' Same ascending order and Nothing rule, keyed on DateReceived.
    ''' </summary>
    Public Class ByDateReceivedComparer
        Implements IComparer(Of UpdateHistoryItem)
        Public Function Compare(ByVal x As UpdateHistoryItem, ByVal y As UpdateHistoryItem) As Integer _
                Implements IComparer(Of UpdateHistoryItem).Compare
            Return x.DateReceived.CompareTo(y.DateReceived)
        End Function
    End Class

#End Region

#Region "Privates"


#End Region

End Class
