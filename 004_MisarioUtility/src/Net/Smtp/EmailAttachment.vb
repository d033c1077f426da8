' Describes one attachment by three values only: a content type, a name, and the encoding for that
' name. They default to empty strings and ASCII. The class holds no content of its own.
Imports System.Text

Namespace Net.Smtp
    Public Class EmailAttachment
        Implements IEmailAttachment

        Private _ContentType As String = String.Empty
        Public Property ContentType() As String Implements IEmailAttachment.ContentType
            Get
                Return _ContentType
            End Get
            Set(ByVal Value As String)
                _ContentType = Value
            End Set
        End Property

        Private _Name As String = String.Empty
        Public Property Name() As String Implements IEmailAttachment.Name
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to ASCII, so a name with non-ASCII characters needs a different encoding set
        ''' here. This is separate from the message's subject and body encodings.
        ''' </summary>
        Private _NameEncoding As Encoding = Encoding.ASCII
        Public Property NameEncoding() As Encoding Implements IEmailAttachment.NameEncoding
            Get
                Return _NameEncoding
            End Get
            Set(ByVal Value As Encoding)
                _NameEncoding = Value
            End Set
        End Property

    End Class
End Namespace
