' Holds the data for one outgoing mail message: recipients in three address lists, single From,
' ReplyTo and Sender addresses, subject and body with their encodings, extra headers, an HTML
' flag, a priority and attachments. Every backing field is created with the instance, so a new
' Email never returns Nothing from a getter unless a caller later assigns Nothing to one of the
' settable address properties. Each public, strongly typed member is paired with a private
' explicit IEmail implementation that returns the same field. Code holding an Email and code
' holding an IEmail therefore read and change the same objects. Nothing here sends the message.
Imports System.Text
Imports System.Collections.Specialized

Namespace Net.Smtp
    Public Class Email
        Implements IEmail

        ''' <summary>
        ''' Created once and never replaced, because the property is read-only. Recipients are added
        ''' to this same list in place, whether through To or through IEmail.To.
        ''' </summary>
        Private _To As New EmailAddressList
        Public ReadOnly Property [To]() As EmailAddressList
            Get
                Return _To
            End Get
        End Property
        ''' <summary>
        ''' The interface asks for IEmailAddressList while the public property exposes the concrete
        ''' EmailAddressList. Because that class implements the interface, the same field can be
        ''' returned unchanged.
        ''' </summary>
        Private ReadOnly Property _To2() As IEmailAddressList Implements IEmail.To
            Get
                Return _To
            End Get
        End Property

        Private _CC As New EmailAddressList
        Private ReadOnly Property _CC2() As IEmailAddressList Implements IEmail.CC
            Get
                Return _CC
            End Get
        End Property
        Public ReadOnly Property CC() As EmailAddressList
            Get
                Return _CC
            End Get
        End Property

        Private _BCC As New EmailAddressList
        Private ReadOnly Property _BCC2() As IEmailAddressList Implements IEmail.BCC
            Get
                Return _BCC
            End Get
        End Property
        Public ReadOnly Property BCC() As EmailAddressList
            Get
                Return _BCC
            End Get
        End Property

        ''' <summary>
        ''' The code does not check the comment's rule. The field starts as an empty EmailAddress
        ''' rather than Nothing, so From.Address on a fresh message reads as an empty string, and
        ''' the setter stores whatever it is given.
        ''' </summary>
        Private _From As New EmailAddress 'Must be exactly one
        Public Property From() As EmailAddress
            Get
                Return _From
            End Get
            Set(ByVal Value As EmailAddress)
                _From = Value
            End Set
        End Property

        Private _ReplyTo As New EmailAddress
        Public Property ReplyTo() As EmailAddress
            Get
                Return _ReplyTo
            End Get
            Set(ByVal Value As EmailAddress)
                _ReplyTo = Value
            End Set
        End Property

        Private _Sender As New EmailAddress
        Public Property Sender() As EmailAddress
            Get
                Return _Sender
            End Get
            Set(ByVal Value As EmailAddress)
                _Sender = Value
            End Set
        End Property

        Private Property _From2() As IEmailAddress Implements IEmail.From
            Get
                Return _From
            End Get
            Set(ByVal Value As IEmailAddress)
                ' DirectCast passes Nothing through, but throws InvalidCastException when the
                ' IEmailAddress is any implementation other than EmailAddress. The same holds for
                ' ReplyTo and Sender below.
                _From = DirectCast(Value, EmailAddress)
            End Set
        End Property
        Private Property _ReplyTo2() As IEmailAddress Implements IEmail.ReplyTo
            Get
                Return _ReplyTo
            End Get
            Set(ByVal Value As IEmailAddress)
                _ReplyTo = DirectCast(Value, EmailAddress)
            End Set
        End Property
        Private Property _Sender2() As IEmailAddress Implements IEmail.Sender
            Get
                Return _Sender
            End Get
            Set(ByVal Value As IEmailAddress)
                _Sender = DirectCast(Value, EmailAddress)
            End Set
        End Property

        Private _Subject As String = String.Empty
        Public Property Subject() As String Implements IEmail.Subject
            Get
                Return _Subject
            End Get
            Set(ByVal Value As String)
                _Subject = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to ASCII. Callers with non-ASCII subject text set a different encoding here.
        ''' Body and attachment names each have their own encoding setting.
        ''' </summary>
        Private _SubjectEncoding As Encoding = Encoding.ASCII
        Public Property SubjectEncoding() As Encoding Implements IEmail.SubjectEncoding
            Get
                Return _SubjectEncoding
            End Get
            Set(ByVal Value As Encoding)
                _SubjectEncoding = Value
            End Set
        End Property

        Private _Body As String = String.Empty
        Public Property Body() As String Implements IEmail.Body
            Get
                Return _Body
            End Get
            Set(ByVal Value As String)
                _Body = Value
            End Set
        End Property

        Private _BodyEncoding As Encoding = Encoding.ASCII
        Public Property BodyEncoding() As Encoding Implements IEmail.BodyEncoding
            Get
                Return _BodyEncoding
            End Get
            Set(ByVal Value As Encoding)
                _BodyEncoding = Value
            End Set
        End Property

        ''' <summary>
        ''' Created once and exposed read-only, so extra headers are added to this collection in
        ''' place. NameValueCollection allows several values under one name.
        ''' </summary>
        Private _Headers As New NameValueCollection
        Public ReadOnly Property Headers() As NameValueCollection Implements IEmail.Headers
            Get
                Return _Headers
            End Get
        End Property

        Private _IsBodyHtml As Boolean = False
        Public Property IsBodyHtml() As Boolean Implements IEmail.IsBodyHtml
            Get
                Return _IsBodyHtml
            End Get
            Set(ByVal Value As Boolean)
                _IsBodyHtml = Value
            End Set
        End Property

        Private _Priority As eEmailPriority = eEmailPriority.Normal
        Public Property Priority() As eEmailPriority Implements IEmail.Priority
            Get
                Return _Priority
            End Get
            Set(ByVal Value As eEmailPriority)
                _Priority = Value
            End Set
        End Property

        ''' <summary>
        ''' Like the address lists, this is created once per message. It is reached either as the
        ''' concrete list or, through IEmail.Attachments, as IEmailAttachmentList.
        ''' </summary>
        Private _Attachments As New EmailAttachmentList
        Public ReadOnly Property Attachments() As EmailAttachmentList
            Get
                Return _Attachments
            End Get
        End Property
        Private ReadOnly Property _Attachments2() As IEmailAttachmentList Implements IEmail.Attachments
            Get
                Return _Attachments
            End Get
        End Property

    End Class
End Namespace
