Imports System.Collections.Specialized
Imports System.Text

Namespace Net.Smtp

    ''' <summary>
    ''' A message to send. To, CC, BCC and Attachments are read-only, so recipients and files are
    ''' changed by adding to or removing from the lists, never by replacing them. Sender is kept
    ''' apart from From for mail sent on behalf of someone else; leave it unset when both are the
    ''' same. The two encoding properties decide how Subject and Body text is encoded, and Headers
    ''' holds extra header lines to send with the message.
    ''' </summary>
    Public Interface IEmail

        ''' <summary>
        ''' Gets the collection of TO addresses
        ''' </summary>
        ReadOnly Property [To]() As IEmailAddressList

        ''' <summary>
        ''' Gets the collection of CC addresses
        ''' </summary>
        ReadOnly Property CC() As IEmailAddressList

        ''' <summary>
        ''' Gets the collection of BCC addresses
        ''' </summary>
        ReadOnly Property BCC() As IEmailAddressList

        ''' <summary>
        ''' Gets or sets the FROM address
        ''' </summary>
        Property From() As IEmailAddress

        ''' <summary>
        ''' Gets or sets the SENDER of the message
        ''' </summary>
        ''' <example>&lt;list&gt;
        ''' Use the SENDER field when doing smtp relays
        ''' With a relay we stamp the FROM address with the
        ''' original sender so the RECIPIENT knows who orifinally sent
        ''' the message.
        '''
        ''' Also, according to RFC821 this must be set if the from is something other than the actual sender.
        '''
        ''' Do not set this field if you want an invalid
        ''' &lt;/list&gt;
        '''</example>
        Property Sender() As IEmailAddress

        ''' <summary>
        ''' Gets or sets the REPLY address
        ''' </summary>
        Property ReplyTo() As IEmailAddress

        ''' <summary>
        ''' Gets or sets the SUBJECT of the message
        ''' </summary>
        Property Subject() As String

        ''' <summary>
        ''' Gets or sets the TEXT encoding of the subject
        ''' </summary>
        Property SubjectEncoding() As Encoding

        ''' <summary>
        ''' Gets or seys the BODY of the message
        ''' </summary>
        Property Body() As String

        ''' <summary>
        ''' Gets or sets the TEXT encoding of the body
        ''' </summary>
        Property BodyEncoding() As Encoding

        ''' <summary>
        ''' Collection of msg headers that we added or need to send
        ''' </summary>
        ReadOnly Property Headers() As NameValueCollection

        ''' <summary>
        ''' Gets or sets the priority of the message
        ''' </summary>
        Property Priority() As eEmailPriority

        ''' <summary>
        ''' Gets or sets if the msg body contains HTML
        ''' </summary>
        Property IsBodyHtml() As Boolean

        ''' <summary>
        ''' Gets the collection of attachments to the message
        ''' </summary>
        ReadOnly Property Attachments() As IEmailAttachmentList

    End Interface

End Namespace
