' A List(Of EmailAddress) that also satisfies IEmailAddressList. The interface members take or
' return IEmailAddress and convert to the concrete type before using the base list. Shadows hides
' the inherited members of the same names, so calls through an EmailAddressList variable reach
' these versions.
Imports System.Collections.Generic

Namespace Net.Smtp
    Public Class EmailAddressList
        Inherits List(Of EmailAddress)
        Implements IEmailAddressList

#Region "IEmailAddressList Members"

        Public Shadows Sub Add(ByVal item As IEmailAddress) Implements IEmailAddressList.Add
            ' Throws InvalidCastException for an IEmailAddress that is not an EmailAddress.
            ' Nothing passes the cast and is appended as a Nothing entry.
            MyBase.Add(DirectCast(item, EmailAddress))
        End Sub

        ''' <summary>
        ''' Appends a blank address and returns it, so the caller fills in Address and DisplayName
        ''' on the object already in the list.
        ''' </summary>
        Public Shadows Function AddNew() As EmailAddress
            Dim address As New EmailAddress

            MyBase.Add(address)

            Return address
        End Function

        Function AddNew1() As IEmailAddress

            Return AddNew()
        End Function

        ''' <summary>
        ''' The interface's AddNew goes through AddNew1, which only widens the new EmailAddress to
        ''' IEmailAddress.
        ''' </summary>
        Private Function IEmailAddressList_AddNew() As IEmailAddress Implements IEmailAddressList.AddNew
            Return Me.AddNew1
        End Function

        ''' <summary>
        ''' Shadows the inherited Count property with a function that gives the same number.
        ''' </summary>
        Public Shadows Function Count() As Integer Implements IEmailAddressList.Count
            Return MyBase.Count
        End Function

        Public Shadows Function Remove(ByVal item As IEmailAddress) As Boolean Implements IEmailAddressList.Remove
            Return MyBase.Remove(DirectCast(item, EmailAddress))
        End Function

        Public Shadows Function GetEnumerator() As Generic.IEnumerator(Of IEmailAddress) Implements IEmailAddressList.GetEnumerator
            ' Wraps the base enumerator so that items come out as IEmailAddress, as the interface
            ' requires.
            Return New EmailAddressEnumerator(MyBase.GetEnumerator)
        End Function

#End Region

    End Class
End Namespace
