' A List(Of EmailAttachment) that also implements IEmailAttachmentList. The interface members
' accept or return IEmailAttachment and cast to the concrete type before reaching the base list.
' Shadows hides the inherited members of the same names for callers holding this type.
Imports System.Collections.Generic

Namespace Net.Smtp
    Public Class EmailAttachmentList
        Inherits List(Of EmailAttachment)
        Implements IEmailAttachmentList

        Public Shadows Sub Add(ByVal item As IEmailAttachment) Implements IEmailAttachmentList.Add
            ' DirectCast rejects, with InvalidCastException, any IEmailAttachment that is not an
            ' EmailAttachment. A Nothing item gets through and is stored.
            MyBase.Add(DirectCast(item, EmailAttachment))
        End Sub


        Public Function AddNew1() As IEmailAttachment
            Return AddNew()
        End Function
        Private Function IEmailAttachmentList_AddNew() As IEmailAttachment Implements IEmailAttachmentList.AddNew
            ' The interface's AddNew returns the new attachment through AddNew1 as
            ' IEmailAttachment.
            Return Me.AddNew1
        End Function
        Public Function AddNew() As EmailAttachment
            Dim attachment As New EmailAttachment
            ' Because Shadows hides every base Add overload, this call resolves to the
            ' IEmailAttachment Add above. That Add casts the item back and appends it through
            ' MyBase.Add, so the result matches EmailAddressList.AddNew, which calls MyBase.Add
            ' directly.
            Me.Add(attachment)
            Return attachment
        End Function

        ''' <summary>
        ''' A function in place of the inherited Count property. It returns the same value.
        ''' </summary>
        Public Shadows Function Count() As Integer Implements IEmailAttachmentList.Count
            Return MyBase.Count
        End Function

        Public Shadows Function Remove(ByVal item As IEmailAttachment) As Boolean Implements IEmailAttachmentList.Remove
            Return MyBase.Remove(DirectCast(item, EmailAttachment))
        End Function

        Public Shadows Function GetEnumerator() As Generic.IEnumerator(Of IEmailAttachment) Implements IEmailAttachmentList.GetEnumerator
            ' The base enumerator is wrapped so that items are typed IEmailAttachment.
            Return New EmailAttachmentEnumerator(MyBase.GetEnumerator)
        End Function

    End Class
End Namespace
