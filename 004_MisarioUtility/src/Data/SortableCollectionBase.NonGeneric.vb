' Base for keyed collections held in a VB Collection. It gives 1-based index and string-key
' access, removal and clear events, and reordering by a property read through reflection. Sort
' builds a new Collection in the chosen order and swaps it into mCol. It re-adds each item under
' the string form of its key property, so it needs every item stored under that same key. Cleared,
' ItemRemoved and Sorted are raised after the change they report.
Imports Misario.Utility.Exceptions

Namespace Data

<System.Runtime.InteropServices.ComVisible(False)> _
<CLSCompliant(True)> _
Public MustInherit Class SortableCollectionBase
    Implements IEnumerable
    Implements IDisposable

    ''' <summary>
    ''' Replaced as a whole by Clear and Sort, so a reference taken earlier through
    ''' InternalCollection keeps pointing at the old contents.
    ''' </summary>
    Protected mCol As New Collection

    Event Cleared(ByVal sender As Object, ByVal e As EventArgs)
    Event ItemRemoved(ByVal sender As Object, ByVal item As Object)
    Event Sorted(ByVal sender As Object, ByVal PropertyName As String, ByVal SortOrder As enumSortOrder)

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Enum enumSortOrder
        Ascending = 0
        Descending = 1
    End Enum

    Friend ReadOnly Property InternalCollection() As Collection
        Get
            Return mCol
        End Get
    End Property

    Public Overridable ReadOnly Property Count() As Integer
        Get
            Return mCol.Count
        End Get
    End Property

    Default Protected ReadOnly Property Item(ByVal key As String) As Object
        Get
            Return mCol.Item(key)
        End Get
    End Property

    ''' <summary>
    ''' Indexes start at 1; a missing key or an index outside 1 to Count throws, which Contains
    ''' relies on.
    ''' </summary>
    Default Protected ReadOnly Property Item(ByVal index As Integer) As Object
        Get
            Return mCol.Item(index)
        End Get
    End Property

    Public Sub Add(ByVal item As Object)
        mCol.Add(item)
    End Sub

    Protected Sub Add(ByVal item As Object, ByVal key As String)
        ' add it to our private collection
        mCol.Add(item, key)
    End Sub

    ''' <summary>
    ''' A new Collection is made only when items exist, but Cleared is raised even for an empty
    ''' collection.
    ''' </summary>
    Public Overridable Sub Clear()
        If Count > 0 Then
            mCol = Nothing
            mCol = New Collection
        End If
        Me.OnCleared()
    End Sub

    ''' <summary>
    ''' ClearedEvent is the hidden field VB creates for the Cleared event, Nothing while no handler
    ''' is attached; the other On methods test theirs the same way.
    ''' </summary>
    Protected Overridable Sub OnCleared()
        If Not IsNothing(ClearedEvent) Then
            RaiseEvent Cleared(Me, New System.EventArgs)
        End If
    End Sub

    Protected Overridable Sub OnSorted(ByVal PropertyName As String, ByVal SortOrder As enumSortOrder)
        If Not IsNothing(SortedEvent) Then
            RaiseEvent Sorted(Me, PropertyName, SortOrder)
        End If
    End Sub

    Protected Overridable Sub OnItemRemoved(ByVal item As Object)
        If Not IsNothing(ItemRemovedEvent) Then
            RaiseEvent ItemRemoved(Me, item)
        End If
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mCol.GetEnumerator
    End Function

    ''' <summary>
    ''' The item is fetched before removal so ItemRemoved handlers receive it; a missing key throws
    ''' before anything is removed.
    ''' </summary>
    Public Overridable Sub Remove(ByVal key As String)
        Dim o As Object = Me.Item(key)
        mCol.Remove(key)
        Me.OnItemRemoved(o)
    End Sub

    Public Overridable Sub Remove(ByVal index As Integer)
        Dim o As Object = Me.Item(index)
        mCol.Remove(index)
        Me.OnItemRemoved(o)
    End Sub

    ''' <summary>
    ''' Property values go into ar with each item's key in the same slot, and Array.Sort reorders
    ''' both arrays by the values, which must be comparable. Example: keys A, B, C with values
    ''' "pear", "apple", "fig" become B, C, A; Ascending re-adds B, C, A and Descending A, C, B.
    ''' Equal values may come out in any order.
    ''' </summary>
    Public Overridable Function Sort(ByVal PropertyName As String, ByVal ObjectType As Type, Optional ByVal SortOrder As enumSortOrder = enumSortOrder.Ascending, Optional ByVal KeyPropertyName As String = "ID") As Boolean

        ' sorts the items in the proper order
        ' calls the onSorted() event

        On Error GoTo ErrorHandler

        Dim idx As Integer
        Dim ar() As Object
        Dim sSortKey() As String
        Dim pi As Reflection.PropertyInfo

        Dim e() As Object = {}

        ' get the property that we're going to sort by
        pi = ObjectType.GetProperty(PropertyName)

        ' A missing property or key property shows a message box and returns False with the order
        ' unchanged.
        If IsNothing(pi) Then
            MsgBox("A collection sort operation was attempted on the property """ & PropertyName & """, but that property does not exist for objects of type & """ & ObjectType.Name & """.  Please contact support.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Nothing)
            Return False
        End If

        Dim piKey As Reflection.PropertyInfo = ObjectType.GetProperty(KeyPropertyName)

        Dim o As Object
        ' An empty collection gives zero-length arrays, the loops do nothing, and Sort returns
        ' True with a new empty Collection.
        ReDim ar(mCol.Count - 1)
        ReDim sSortKey(mCol.Count - 1)

        If IsNothing(piKey) Then
            MsgBox("A sort operation was attempted on property """ & PropertyName & """ of class type """ & ObjectType.Name & ".  However, members of the sortable collection were missing the primary key """ & KeyPropertyName & """ property, which contains an identifier unique to an object in the collection and serves as the collection key.  Please contact support.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Nothing)
            Return False
        End If

        For idx = 1 To Me.Count
            o = Me.Item(idx)
            ar(idx - 1) = pi.GetValue(o, e)
            sSortKey(idx - 1) = CStr(piKey.GetValue(o, e))
        Next idx

        Array.Sort(ar, sSortKey)

        Dim colNew As Collection

        colNew = New Collection

        If SortOrder = enumSortOrder.Ascending Then
            For idx = 0 To ar.Length - 1
                ' Items are fetched by their key string, so an item stored without that key, or
                ' under a different one, is not found here.
                colNew.Add(Me.Item(sSortKey(idx)), sSortKey(idx))
            Next idx
        Else
            For idx = ar.Length - 1 To 0 Step -1
                colNew.Add(Me.Item(sSortKey(idx)), sSortKey(idx))
            Next idx
        End If

        mCol = colNew
        Me.OnSorted(PropertyName, SortOrder)
        Return True

ErrorHandler:
        Select Case basErrors.HandleError(Err)
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function

    ''' <summary>
    ''' True exactly when Item(index) does not throw, so 0 and values above Count give False.
    ''' </summary>
    Public Function Contains(ByVal index As Integer) As Boolean
        Try
            Dim t As Object
            t = Me.Item(index)
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function Contains(ByVal key As String) As Boolean
        Try
            Dim t As Object
            t = Me.Item(key)
            Return True
        Catch
            Return False
        End Try
    End Function

#Region " IDisposable Support "
    Private disposed As Boolean

    ''' <summary>
    ''' Only records the disposal and suppresses finalization; items are not cleared or released.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If Not Me.disposed Then
            GC.SuppressFinalize(Me)
            Me.disposed = True
        End If
    End Sub
#End Region

End Class

End Namespace
