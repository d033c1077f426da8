Imports System.Text

Namespace Net.Smtp

    ''' <summary>
    ''' Describes one attachment. ContentType is a MIME type string such as image/gif; NameEncoding
    ''' covers names with non-ASCII characters.
    ''' </summary>
    Public Interface IEmailAttachment

        ''' <summary>
        ''' Gets or sets the name of the attachment
        ''' </summary>
        ''' <example>readme.txt</example>
        Property Name() As String

        ''' <summary>
        ''' Gets or ssts the TEXT encoding of the name
        ''' </summary>
        Property NameEncoding() As Encoding

        ''' <summary>
        ''' Gets or sets the type of attachment according to MIME type
        ''' </summary>
        ''' <example>image/gif</example>
        Property ContentType() As String


    End Interface

End Namespace
