Imports System.Collections.Generic

Namespace Net.Smtp

    ''' <summary>
    ''' Attachment list. AddNew creates an attachment, adds it and returns it for filling in; Remove
    ''' reports through its result whether an item was removed.
    ''' </summary>
    Public Interface IEmailAttachmentList
        Inherits IEnumerable(Of IEmailAttachment)

        ''' <summary>
        ''' Adds a new item to the collection
        ''' </summary>
        ''' <param name="item"></param>
        Sub Add(ByVal item As IEmailAttachment)

        ''' <summary>
        ''' Adds a new item to the collections
        ''' </summary>
        Function AddNew() As IEmailAttachment

        ''' <summary>
        ''' Gets the number of tiems currently in the conllection
        ''' </summary>
        Function Count() As Integer

        ''' <summary>
        ''' Removes an item from the collection
        ''' </summary>
        ''' <param name="item"></param>
        Function Remove(ByVal item As IEmailAttachment) As Boolean

    End Interface


End Namespace
