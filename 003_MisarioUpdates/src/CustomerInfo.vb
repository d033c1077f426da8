' Wraps a customer record from the web service in a serializable object that outside callers can
' read but not change. The constructor copies each field of the given record into a new instance
' that it owns. When given Nothing, it fills that instance with empty strings and
' NullHandler.NullDate instead. Every getter then reads from this private copy and never touches
' the caller's object. Code in the same assembly can reach the copy through the Friend Customer
' property.
Imports Misario.Web.Services
Imports Misario.Utility.Data

''' <summary>
''' external facing customer info object
''' </summary>
<Serializable()>
Public Class CustomerInfo
#Region "Delcares"
    ''' <summary>
    ''' Never Nothing after construction, because the constructor always assigns a new instance
    ''' before copying; the getters rely on this.
    ''' </summary>
    Private _Customer As SpankyWebSvc.Customer
#End Region

#Region "Public Properties"

#Region "Pass Through to internal object (read-only)"

    Public ReadOnly Property DateLastChecked As DateTime
        Get
            Return Me._Customer.DateLastChecked
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Returns the internal copy itself, not a further copy, so in-assembly code that changes its
    ''' fields changes what the public properties report.
    ''' </summary>
    Friend ReadOnly Property Customer As SpankyWebSvc.Customer
        Get
            Return Me._Customer
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Me._Customer.Name
        End Get
    End Property

    ''' <summary>
    ''' Only Address1 is exposed here; Address2 is copied by the constructor but can be reached only
    ''' through Customer.
    ''' </summary>
    Public ReadOnly Property Address As String
        Get
            Return Me._Customer.Address1
        End Get
    End Property

    Public ReadOnly Property City As String
        Get
            Return Me._Customer.City
        End Get
    End Property

    Public ReadOnly Property State As String
        Get
            Return Me._Customer.State
        End Get
    End Property

    Public ReadOnly Property PostalCode As String
        Get
            Return Me._Customer.PostalCode
        End Get
    End Property

    Public ReadOnly Property Country As String
        Get
            Return Me._Customer.Country
        End Get
    End Property

    ''' <summary>
    ''' PhoneNumber and AltPhoneNumber map to Phone1 and Phone2; EnrollmentID further down maps to
    ''' Code.
    ''' </summary>
    Public ReadOnly Property PhoneNumber As String
        Get
            Return Me._Customer.Phone1
        End Get
    End Property

    Public ReadOnly Property AltPhoneNumber As String
        Get
            Return Me._Customer.Phone2
        End Get
    End Property

    Public ReadOnly Property FaxNumber As String
        Get
            Return Me._Customer.Fax
        End Get
    End Property

    Public ReadOnly Property Email As String
        Get
            Return Me._Customer.Email
        End Get
    End Property

    Public ReadOnly Property EnrollmentID As String
        Get
            Return Me._Customer.Code
        End Get
    End Property

#End Region

#Region "New"
    Friend Sub New(ByVal cust As SpankyWebSvc.Customer)

        Me._Customer = New SpankyWebSvc.Customer

        ' The field-by-field copy keeps this object independent of later changes to cust. ID and
        ' BackLine are copied too, although no public property exposes them.
        If Not cust Is Nothing Then

            Me._Customer.ID = cust.ID
            Me._Customer.Code = cust.Code
            Me._Customer.Name = cust.Name
            Me._Customer.Address1 = cust.Address1
            Me._Customer.Address2 = cust.Address2
            Me._Customer.City = cust.City
            Me._Customer.State = cust.State
            Me._Customer.PostalCode = cust.PostalCode
            Me._Customer.Country = cust.Country
            Me._Customer.Phone1 = cust.Phone1
            Me._Customer.Phone2 = cust.Phone2
            Me._Customer.BackLine = cust.BackLine
            Me._Customer.Fax = cust.Fax
            Me._Customer.Email = cust.Email
            Me._Customer.DateLastChecked = cust.DateLastChecked

        Else

            ' With no source record, the string fields become empty and the date becomes
            ' NullHandler.NullDate, so the getters return blanks rather than Nothing.
            Me._Customer.ID = ""
            Me._Customer.Code = ""
            Me._Customer.Name = ""
            Me._Customer.Address1 = ""
            Me._Customer.Address2 = ""
            Me._Customer.City = ""
            Me._Customer.State = ""
            Me._Customer.PostalCode = ""
            Me._Customer.Country = ""
            Me._Customer.Phone1 = ""
            Me._Customer.Phone2 = ""
            Me._Customer.BackLine = ""
            Me._Customer.Fax = ""
            Me._Customer.Email = ""
            Me._Customer.DateLastChecked = NullHandler.NullDate

        End If

    End Sub

#End Region

#Region "Privates"
#End Region

End Class
