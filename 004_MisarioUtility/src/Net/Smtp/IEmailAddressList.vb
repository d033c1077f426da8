Imports System.Collections.Generic

Namespace Net.Smtp

    ''' <summary>
    ''' Recipient list. AddNew creates an address, adds it and returns it for filling in; Remove
    ''' reports through its result whether an item was removed.
    ''' </summary>
    Public Interface IEmailAddressList
        Inherits IEnumerable(Of IEmailAddress)

        ''' <summary>
        ''' Adds a new item to the collection
        ''' </summary>
        ''' <param name="item"></param>
        Sub Add(ByVal item As IEmailAddress)

        ''' <summary>
        ''' Adds a new item to the collection
        ''' </summary>
        Function AddNew() As IEmailAddress

        ''' <summary>
        ''' Get the number of email addresses
        ''' </summary>
        Function Count() As Integer

        ''' <summary>
        ''' Removes an item from the collection
        ''' </summary>
        ''' <param name="item"></param>
        Function Remove(ByVal item As IEmailAddress) As Boolean

    End Interface

End Namespace
