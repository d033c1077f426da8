' Gives a typed list of Buttons that works directly on a container's ControlCollection, so adding
' or removing here changes the container's child controls. Typed Button overloads are public, and
' the Object versions required by IList are private explicit implementations, so callers outside
' the class only see the typed versions. Add skips values that are already present, and every
' other member passes straight through to the wrapped collection.
Option Explicit On
Option Infer Off
Option Strict On

Namespace Controls

	Public Class Buttons
		Implements IList

		''' <summary>
		''' Not read or assigned anywhere in this class.
		''' </summary>
		Private _Controls As ContainerControl
		Private _List As IList

		Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
			_List.CopyTo(array, index)
		End Sub

		Public ReadOnly Property Count() As Integer Implements ICollection.Count
			Get
				Return _List.Count
			End Get
		End Property

		Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
			Get
				Return _List.IsSynchronized
			End Get
		End Property

		Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
			Get
				Return _List.SyncRoot
			End Get
		End Property

		Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
			Return _List.GetEnumerator()
		End Function

		Private Function Add(ByVal value As Object) As Integer Implements IList.Add
			If Not Contains(value) Then
				Return _List.Add(value)
			End If
			' A duplicate is not added, and Nothing converts to 0 as the return value.
			Return Nothing
		End Function

		Public Function Add(ByVal value As Button) As Integer
			If Not Contains(value) Then
				Return _List.Add(value)
			End If
			Return Nothing
		End Function

		Public Sub Clear() Implements IList.Clear
			_List.Clear()
		End Sub

		Private Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
			Return _List.Contains(value)
		End Function

		Public Function Contains(ByVal value As Button) As Boolean
			Return _List.Contains(value)
		End Function

		Private Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
			Return _List.IndexOf(value)
		End Function

		Public Function IndexOf(ByVal value As Button) As Integer
			Return _List.IndexOf(value)
		End Function

		Private Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
			_List.Insert(index, value)
		End Sub

		''' <summary>
		''' Private, so callers outside the class have no typed Insert.
		''' </summary>
		Private Sub Insert(ByVal index As Integer, ByVal value As Button)
			_List.Insert(index, value)
		End Sub

		Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
			Get
				Return _List.IsFixedSize
			End Get
		End Property

		Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
			Get
				Return _List.IsReadOnly
			End Get
		End Property

		Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
			Get
				Return _List(index)
			End Get
			Set(ByVal value As Object)
				_List(index) = value
			End Set
		End Property

		Default Public Property Item(ByVal index As Integer) As Button
			Get
				' Throws InvalidCastException if the stored control is not a Button.
				Return CType(_List(index), Button)
			End Get
			Set(ByVal value As Button)
				_List(index) = value
			End Set
		End Property

		Private Sub Remove(ByVal value As Object) Implements IList.Remove
			_List.Remove(value)
		End Sub

		Public Sub Remove(ByVal value As Button)
			_List.Remove(value)
		End Sub

		Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
			' Reading through Item first means a non-Button entry or a bad index throws before
			' anything is removed.
			Dim o As Button = Item(index)

			_List.RemoveAt(index)
		End Sub

		Public Sub New(ByVal controls As Control.ControlCollection)
			' Keeps the reference rather than copying, so the list always matches the container's
			' current controls.
			_List = controls
		End Sub

	End Class

End Namespace
