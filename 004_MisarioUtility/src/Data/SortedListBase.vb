' Wraps a SortedList so subclasses hold entries kept in key order, exposed through IDictionary
' and, for data binding, through IListSource as the list of values. Keys, Values, Add, Contains,
' Remove and the dictionary enumerator are private interface implementations. They are reachable
' only through an IDictionary reference, while subclasses work on _List directly.
Namespace Data

Public MustInherit Class SortedListBase
    Implements IDictionary
    Implements ComponentModel.IListSource

    ''' <summary>
    ''' Keys are kept ordered by comparing them with each other, so every key must be comparable
    ''' with the rest; a Nothing key throws.
    ''' </summary>
    Protected _List As SortedList = New SortedList

    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Setting adds the key if absent or replaces its value; getting a missing key returns Nothing
    ''' instead of throwing.
    ''' </summary>
    Public Property Item(ByVal key As Object) As Object Implements System.Collections.IDictionary.Item
        Get
            Return _List.Item(key)
        End Get
        Set(ByVal Value As Object)
            _List.Item(key) = Value
        End Set
    End Property

    Private ReadOnly Property Keys() As System.Collections.ICollection Implements System.Collections.IDictionary.Keys
        Get
            Return _List.Keys
        End Get
    End Property

    Private ReadOnly Property Values() As System.Collections.ICollection Implements System.Collections.IDictionary.Values
        Get
            Return _List.Values
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IDictionary.IsReadOnly
        Get
            Return _List.IsReadOnly
        End Get
    End Property

    Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IDictionary.IsFixedSize
        Get
            Return _List.IsFixedSize
        End Get
    End Property

    ''' <summary>
    ''' Throws when the key is already present, unlike setting Item.
    ''' </summary>
    Private Sub Add(ByVal key As Object, ByVal value As Object) Implements System.Collections.IDictionary.Add
        _List.Add(key, value)
    End Sub

    Private Function Contains(ByVal key As Object) As Boolean Implements System.Collections.IDictionary.Contains
        Return _List.Contains(key)
    End Function

    Public Sub Clear() Implements System.Collections.IDictionary.Clear
        _List.Clear()
    End Sub

    Private Function GetEnumerator() As System.Collections.IDictionaryEnumerator Implements System.Collections.IDictionary.GetEnumerator
        Return _List.GetEnumerator
    End Function

    Private Sub Remove(ByVal key As Object) Implements System.Collections.IDictionary.Remove
        _List.Remove(key)
    End Sub

    ''' <summary>
    ''' The index is 0-based and counts positions in key order, not insertion order.
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Integer)
        _List.RemoveAt(index)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return _List.Count
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return _List.SyncRoot
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return _List.IsSynchronized
        End Get
    End Property

    Public Sub CopyTo(ByVal array As System.Array, _
                      ByVal arrayIndex As Integer) Implements System.Collections.ICollection.CopyTo
        _List.CopyTo(array, arrayIndex)
    End Sub

    Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _List.GetEnumerator
    End Function

    ''' <summary>
    ''' Binding sees the values in key order; the keys are not part of the list.
    ''' </summary>
    Public Function GetList() As System.Collections.IList Implements System.ComponentModel.IListSource.GetList
        Return _List.GetValueList
    End Function

    ''' <summary>
    ''' False because GetList returns the values themselves, not a list of further lists.
    ''' </summary>
    Public ReadOnly Property ContainsListCollection() As Boolean Implements System.ComponentModel.IListSource.ContainsListCollection
        Get
            Return False
        End Get
    End Property
End Class

End Namespace
