Namespace Net.Smtp

    ''' <summary>
    ''' An address with an optional name shown to recipients; only Address carries the mailbox.
    ''' </summary>
    Public Interface IEmailAddress

        ''' <summary>
        ''' Gets or sets the address of the email
        ''' </summary>
        ''' <example>smth@example.com</example>
        Property Address() As String

        ''' <summary>
        ''' Gets or sets the name associated with the address
        ''' </summary>
        ''' <example>somebody</example>
        Property DisplayName() As String


    End Interface


End Namespace
