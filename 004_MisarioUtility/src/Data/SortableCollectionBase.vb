#Region " Imports "

Imports System
Imports System.Reflection
Imports System.Collections
Imports System.Collections.Generic
Imports Misario.Utility.Exceptions.basErrors

#End Region

Namespace Data

    <System.CLSCompliant(True)> _
    Public MustInherit Class SortableCollectionBase(Of T)
        Implements IEnumerable, IDisposable

#Region " Attributes "

        ''' <summary>
        ''' A Visual Basic Collection: indexes start at 1, and string keys are compared without
        ''' regard to case.
        ''' </summary>
        Protected mCol As New Collection ' Holds the objects.

#End Region

#Region " Abstract Methods "

        Public MustOverride Function Add(ByVal objNewMember As T, Optional ByVal sKey As String = "") As T

#End Region

#Region " Events "

        Public Event Sorted(ByVal sender As Object, ByVal PropertyName As String, ByVal SortOrder As SortableCollectionBase(Of T).enumSortOrder)
        Public Event Cleared(ByVal sender As Object, ByVal e As System.EventArgs)
        Public Event ItemRemoved(ByVal sender As Object, ByVal item As Object)

#End Region

#Region " Properties "

        Public Overridable ReadOnly Property Count() As Integer
            Get
                Return mCol.Count
            End Get
        End Property

        ' Used to reference the contents of a specific item in the collection by 
        ' using either the integer index of the item, or it's "key."
        Default Public Overridable ReadOnly Property Item(ByVal key As String) As T
            Get
                Return mCol.Item(key)
            End Get
        End Property


        Default Public Overridable ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return mCol.Item(index)
            End Get
        End Property

#End Region

#Region " Public Methods "


        Public Overridable Sub Clear()
            ' Cleared is raised even when the collection was already empty.
            If Count > 0 Then
                mCol = Nothing
                mCol = New Collection
            End If

            OnCleared()
        End Sub

#End Region

#Region " Public Event Methods "

        Protected Overridable Sub OnCleared()

            ' ClearedEvent is the delegate field behind the Cleared event; it is Nothing while no
            ' handler is attached.
            If Not IsNothing(ClearedEvent) Then
                RaiseEvent Cleared(Me, New EventArgs)
            End If

        End Sub
        Protected Overridable Sub OnSorted(ByVal PropertyName As String, ByVal SortOrder As SortableCollectionBase(Of T).enumSortOrder)

            If Not IsNothing(SortedEvent) Then
                RaiseEvent Sorted(Me, PropertyName, SortOrder)
            End If

        End Sub

        Protected Overridable Sub OnItemRemoved(ByVal item As Object)

            If Not IsNothing(ItemRemovedEvent) Then
                RaiseEvent ItemRemoved(Me, item)
            End If

        End Sub

#End Region

#Region " IEnumerable Implementation "

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mCol.GetEnumerator
        End Function

#End Region

#Region " Public Methods "

        ' Used to remove an item from the collection by referring to either
        ' its "key" or its integer index.
        Public Overridable Sub Remove(ByVal key As String)
            ' Fetched before removal so ItemRemoved handlers receive the removed object; a missing
            ' key throws before anything changes.
            Dim objToRemove As Object = mCol.Item(key)
            mCol.Remove(key)

            OnItemRemoved(objToRemove)
        End Sub

        ''' <summary>
        ''' The index is 1-based, as for Item.
        ''' </summary>
        Public Overridable Sub Remove(ByVal index As Integer)
            Dim objToRemove As Object = mCol.Item(index)
            mCol.Remove(index)

            OnItemRemoved(objToRemove)
        End Sub

#End Region

#Region " Sortable Collection Implementation "

        ' Sort the collection according to the given property name.  The property must be
        ' readable on the objects in the collection.  A key property, unique to each object
        ' and used as its collection key, tracks which object is at which index during the sort.

        Public Enum enumSortOrder
            Ascending
            Descending
        End Enum

        ''' <summary>
        ''' Returns False after a message when either property is missing on ObjectType. Every item
        ''' must have been added under the string form of its KeyPropertyName value, because the
        ''' rebuild looks items up by that key.
        ''' </summary>
        Public Overridable Function Sort(ByVal PropertyName As String, ByVal ObjectType As Type, Optional ByVal SortOrder As enumSortOrder = enumSortOrder.Ascending, Optional ByVal KeyPropertyName As String = "ID") As Boolean
            On Error GoTo DBErrorHandler

            ' An empty argument array, because the properties read here take no index.
            Dim objParameters(-1) As Object  ' no parameters set on functions.

            Dim pdGet As PropertyInfo = ObjectType.GetProperty(PropertyName)

            If IsNothing(pdGet) Then
                MsgBox("A collection sort operation was attempted on the property """ & PropertyName & _
                       """, but that property does not exist for objects of type &  """ & ObjectType.Name & _
                       """.  Please contact support.", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
                Return False
            End If

            ' Get the collection's primary key, so that we can track which object is at 
            ' which index during the sort
            Dim pdKey As PropertyInfo = ObjectType.GetProperty(KeyPropertyName)

            Dim objCheck As Object

            ' This is an array within which we'll keep each object's property values,
            ' and its key.  This will be we pass to the Array.Sort member which will
            ' sort the array for us.
            Dim objActual(mCol.Count - 1) As Object
            ' Each key value is stored as a string, so an ID of 42 becomes "42" and must match the
            ' key used at Add. Array.Sort reorders this array alongside the values: values {3,1,2}
            ' with keys {"a","b","c"} give keys {"b","c","a"}.
            Dim objKeys(mCol.Count - 1) As String

            If IsNothing(pdKey) Then
                MsgBox("A sort operation was attempted on property """ & PropertyName & """ of class type """ & _
                       ObjectType.Name & ".  However, members of the sortable collection were missing the " & _
                       "primary key """ & KeyPropertyName & """ property, which contains an identifier unique " & _
                       "to an object in the collection and serves as the collection key.  Please contact support.", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
                Return False
            End If

            Dim ixIndex As Integer
            ' Array.Sort is not stable, so items with equal values may come out in any relative
            ' order; descending order walks the ascending result backward.
            Dim ixSubIndex As Integer

            ' Iterate through each member and get a string array of property values
            For ixIndex = 1 To mCol.Count

                ' Collection indexes start at 1. Property values must implement IComparable
                ' against each other; otherwise Array.Sort throws and the error handler runs.
                objCheck = mCol.Item(ixIndex)

                ' Fill the array with property values.
                objActual(ixIndex - 1) = pdGet.GetValue(objCheck, objParameters)

                ' Fill the array with key values
                objKeys(ixIndex - 1) = pdKey.GetValue(objCheck, objParameters)

            Next

            ' Now, sort the array. The property values array will be sorted with the
            ' values in the keys array as the index to the sorted order.
            Array.Sort(objActual, objKeys)

            ' Now we've got a nicely sorted array and are ready to create a new collection
            ' that has all of the objects in the sorted order.

            ' Re-create the collection with all the members in the new ordered
            Dim colNew As New Collection

            ' Now sort the Collection 
            If SortOrder = enumSortOrder.Ascending Then
                ' Note we iterate forward (array is in ascending order)
                For ixSubIndex = 0 To objActual.Length - 1

                    ' We get our key from the keys array, but it can still be used
                    ' to uniquely identify the object in the collection
                    colNew.Add(mCol.Item(objKeys(ixSubIndex)), objKeys(ixSubIndex))

                Next
            Else
                ' Note we iterate backward (array is in ascending order)
                For ixSubIndex = objActual.Length - 1 To 0 Step -1

                    ' We get our key from the keys array, but it can still be used
                    ' to uniquely identify the object in the collection
                    colNew.Add(mCol.Item(objKeys(ixSubIndex)), objKeys(ixSubIndex))

                Next
            End If

            ' Reassign the collection with the new order, and we're ready to go!
            mCol = colNew


            ' Raise the sorted event, but give it the enumerator of the
            ' property on which sorting was performed so that handlers
            ' may pick it up.
            OnSorted(PropertyName, SortOrder)

            ' Also reached for an empty collection: both arrays have length zero and the new
            ' collection is empty.
            Return True

DBErrorHandler:
            ' mCol is replaced only at the end, so Abort returns False with the order unchanged.
            ' Ignore resumes at the next statement, which inside the rebuild loop leaves that item
            ' out.
            Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
                Case MsgBoxResult.Retry
                    Resume
                Case MsgBoxResult.Ignore
                    Resume Next
            End Select

        End Function

#End Region

#Region " Public Methods "

        'Function: Contains
        'Parameters: index - the index to check
        'Returns: True if the collection contains member with the given index,
        '   false otherwise
        Public Function Contains(ByVal index As Integer) As Boolean
            Try
                ' Membership is tested by catching the lookup failure; valid indexes run from 1 to
                ' Count.
                Dim objItem As Object = mCol.Item(index)
                Return True
            Catch
                Return False
            End Try

        End Function

        'Function: Contains
        'Parameters: key - the key to check
        'Returns: True if the collection contains member with the given key,
        '   false otherwise
        Public Function Contains(ByVal key As String) As Boolean
            Try
                Dim objItem As Object = mCol.Item(key)
                Return True
            Catch
                Return False
            End Try

        End Function

        'Function: ToArray
        'Returns: An array of T
        Public Function ToArray() As T()
            Dim list As New List(Of T)

            ' Runs from 1 to Count through the overridable Item, so overrides apply; an empty
            ' collection gives an empty array.
            For i As Integer = 1 To Me.Count
                list.Add(Me.Item(i))
            Next

            Return list.ToArray
        End Function

#End Region

#Region " Constructor "

        'Class_Initialize
        'Sub: Initializes a SortableCollectionBase instance
        Protected Sub New()
            MyBase.New()
        End Sub

#End Region

#Region " Destructor "

        ' Class_Terminate
        ' Sub: Releases resources
        Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
            ' Only sets a flag; mCol is left as is, and repeated calls do nothing further.
            If Not IsDisposed Then
                GC.SuppressFinalize(Me)

                IsDisposed = True
            End If

        End Sub

        Private IsDisposed As Boolean

#End Region

    End Class

End Namespace
