' Stores one mail address and an optional display name. ToString turns them into the usual header
' form, or returns the bare address when no display name is set.
Namespace Net.Smtp
    Public Class EmailAddress
        Implements IEmailAddress

        Private _Address As String = String.Empty
        Public Property Address() As String Implements IEmailAddress.Address
            Get
                Return _Address
            End Get
            Set(ByVal Value As String)
                _Address = Value
            End Set
        End Property

        Private _DisplayName As String = String.Empty
        Public Property DisplayName() As String Implements IEmailAddress.DisplayName
            Get
                Return _DisplayName
            End Get
            Set(ByVal Value As String)
                _DisplayName = Value
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' Len returns 0 for Nothing as well as for an empty string. For example, DisplayName
            ' "Sales" with Address "x" gives "Sales <x>", while an empty or Nothing display name
            ' gives just "x".
            If Len(_DisplayName) > 0 Then
                Return _DisplayName & " <" & _Address & ">"
            Else
                Return _Address
            End If
        End Function

        Public Sub New()
            'Do nothing
        End Sub
        ''' <summary>
        ''' Leaves DisplayName at its empty default.
        ''' </summary>
        Public Sub New(ByVal sAddress As String)
            _Address = sAddress
        End Sub
        Public Sub New(ByVal sAddress As String, ByVal sDisplayName As String)
            _Address = sAddress
            _DisplayName = sDisplayName
        End Sub
    End Class
End Namespace
