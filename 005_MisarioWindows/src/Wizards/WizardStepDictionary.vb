Imports System.Runtime.InteropServices
Imports System.Collections
Namespace Wizards
	''' <summary>
	''' WizardStepDictionary is a specialized collection type class. It provides a convenient way to group
	''' a indexed list of steps.
	''' </summary>
	''' <remarks>
	''' <para>The WizardStepDictionary is a typed collection to provide polymorphism. This class</para>
	''' <para>deals in KeyValue type pairs. Therefore each element consists of a Key (type String)</para>
	''' <para>and Value (type WizardBaseStep).</para>
	''' </remarks>
	<ComVisible(False)> Public Class WizardStepDictionary
		Implements IDictionary, ICollection, IEnumerable, ICloneable

#Region "Member Implementation - Hashtable"
		''' <summary>
		''' Hashtable does not enforce types; Add and Item cast to String keys and WizardBaseStep
		''' values.
		''' </summary>
		Protected _InnerHash As Hashtable

		''' <summary>
		''' Initializes a new instance of the WizardStepDictionary class that is empty
		''' </summary>
		Public Sub New()
			_InnerHash = New Hashtable
		End Sub

		''' <summary>
		''' This constructor initializes the WizardStepDictionary object from an existing WizardStepDictionary object
		''' and is used as a cloning operation
		''' </summary>
		''' <param name="original">The dictionary to copy</param>
		Public Sub New(ByVal original As WizardStepDictionary)
			' Shallow copy. The new table is separate, but the WizardBaseStep objects are shared
			' with original.
			_InnerHash = New Hashtable(original._InnerHash)
		End Sub

		''' <summary>
		''' This constructor initializes the WizardStepDictionary object from any type of collection
		''' which implements the IDictionary interface
		''' </summary>
		''' <param name="dictionary">The dictionary to copy</param>
		Public Sub New(ByVal dictionary As IDictionary)
			' Entries are copied without type checks, so a value that is not a WizardBaseStep
			' throws InvalidCastException when read through Item or Value.
			_InnerHash = New Hashtable(dictionary)
		End Sub

		''' <summary>
		''' This constructor initializes the WizardStepDictionary object with a preset minimum storage capacity.
		''' If the exact number of elements is not certain a larger value should be used. This will minimize
		''' resizing until the collection has reached its maximum size.
		''' </summary>
		''' <param name="capacity">The initial capacity</param>
		Public Sub New(ByVal capacity As Integer)
			' A negative capacity makes Hashtable throw ArgumentOutOfRangeException.
			_InnerHash = New Hashtable(capacity)
		End Sub


		''' <summary>
		''' Returns an implementation of the IDictionaryEnumerator interface which enumerates the contents
		''' of this object's collection in the form of DictionaryEntries. This method hides the base object's
		''' GetEnumerator method. This has been done to prevent dual typing of the returned enumerator between requests
		''' for the GetEnumerator method through the IDictionary and IEnumerable. It is possible to enumerate
		''' a WizardStepDictionary directly, accessing each element using the DictionaryEntry structure.
		''' If you cast the object to the base IDictionary type (or a ByRef parameter is passed which accepts it),
		''' then both the Key and Value properties can be accessed through the structure.
		'''
		''' It is possible to obtain the base interface through a host of calls:
		''' myBase = CType(myDerived, IDictionary).
		''' </summary>
		''' <returns>A strongly-typed enumerator</returns>
		Public Function GetEnumerator() As WizardStepDictionaryEnumerator
			Return New WizardStepDictionaryEnumerator(Me)
		End Function

		Private Function idictionary_GetEnumerator() As IDictionaryEnumerator Implements IDictionary.GetEnumerator
			' Both enumerator routes return the same typed enumerator, so Key and Value are cast
			' the same way.
			Return New WizardStepDictionaryEnumerator(Me)
		End Function

		Public Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			Return GetEnumerator()
		End Function

		''' <summary>
		''' WizardStepDictionaryEnumerator is a strongly-typed wrapper to hide the plain nature of the DictionaryEnumerator
		''' </summary>
		''' <remarks>This enumerator is a wrapper around the default hash enumerator as provided by the base class. It
		''' overrides the Key, Value, Entry, and Current properties to be strongly-typed.
		'''
		''' Note: This class is automatically instantiated as part of the For Each statement, and should not be
		''' instantiated directly from client code.</remarks>
		<ComVisible(False)> Public Class WizardStepDictionaryEnumerator
			Implements IDictionaryEnumerator

			Private _InnerEnumerator As IDictionaryEnumerator

			Friend Sub New(ByVal enumerable As WizardStepDictionary)
				' This wraps the table's own enumerator. Adding or removing entries during a For
				' Each makes MoveNext throw InvalidOperationException. Order is unspecified.
				_InnerEnumerator = enumerable._InnerHash.GetEnumerator
			End Sub

			Public ReadOnly Property Key() As String
				Get
					Return CStr(_InnerEnumerator.Key)
				End Get
			End Property

			Private ReadOnly Property idictionaryenumerator_key() As Object Implements IDictionaryEnumerator.Key
				Get
					Return (Me.Key)
				End Get
			End Property

			Public ReadOnly Property Value() As WizardBaseStep
				Get
					Return CType(_InnerEnumerator.Value, WizardBaseStep)
				End Get
			End Property

			Private ReadOnly Property idictionaryenumerator_value() As Object Implements IDictionaryEnumerator.Value
				Get
					Return (Me.Value)
				End Get
			End Property

			Public Overridable ReadOnly Property Entry() As System.Collections.DictionaryEntry Implements System.Collections.IDictionaryEnumerator.Entry
				Get
					' Returns the untyped entry, so Key and Value here are plain Object.
					Return _InnerEnumerator.Entry
				End Get
			End Property

			Public Sub Reset() Implements IEnumerator.Reset
				_InnerEnumerator.Reset()
			End Sub

			Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
				Return _InnerEnumerator.MoveNext
			End Function

			Private ReadOnly Property ienumerator_current() As Object Implements IEnumerator.Current
				Get
					Return (_InnerEnumerator.Current)
				End Get
			End Property

			Public ReadOnly Property Current() As DictionaryEntry
				Get
					Return (Me.Entry)
				End Get
			End Property

		End Class

		Public Sub Remove(ByVal key As String)
			' A missing key is ignored. A key of Nothing throws ArgumentNullException.
			_InnerHash.Remove(key)
		End Sub

		Public Sub Remove(ByVal key As Object) Implements IDictionary.Remove
			' CStr lets a non-String key match its string form, e.g. the Integer 1 finds key "1".
			Me.Remove(CStr(key))
		End Sub

		Public Function Contains(ByVal key As String) As Boolean
			Return _InnerHash.Contains(key)
		End Function

		Private Function idictionary_contains(ByVal key As Object) As Boolean Implements IDictionary.Contains
			Return (Me.Contains(CStr(key)))
		End Function

		Public Sub Clear() Implements IDictionary.Clear
			_InnerHash.Clear()
		End Sub

		Public Sub Add(ByVal key As String, ByVal value As WizardBaseStep)
			' A duplicate key throws ArgumentException. Use Item to replace an existing entry.
			_InnerHash.Add(key, value)
		End Sub

		Public Sub Add(ByVal key As Object, ByVal value As Object) Implements IDictionary.Add
			Me.Add(CStr(key), CType(value, WizardBaseStep))
		End Sub

		Public ReadOnly Property IsReadOnly() As Boolean Implements IDictionary.IsReadOnly
			Get
				Return _InnerHash.IsReadOnly
			End Get
		End Property


		Default Public Property Item(ByVal key As String) As WizardBaseStep
			Get
				' A missing key returns Nothing rather than throwing.
				Return CType(_InnerHash(key), WizardBaseStep)
			End Get
			Set(ByVal Value As WizardBaseStep)
				' Adds the key if it is absent and replaces it otherwise, so no duplicate error
				' occurs.
				_InnerHash(key) = Value
			End Set
		End Property

		Default Public Property Item(ByVal key As Object) As Object Implements IDictionary.Item
			Get
				Return (Me.Item(CStr(key)))
			End Get
			Set(ByVal Value As Object)
				' A value that is not a WizardBaseStep throws InvalidCastException.
				Me.Item(CStr(key)) = CType(Value, WizardBaseStep)
			End Set
		End Property

		Public ReadOnly Property Values() As System.Collections.ICollection Implements IDictionary.Values
			Get
				Return _InnerHash.Values
			End Get
		End Property

		Public ReadOnly Property Keys() As System.Collections.ICollection Implements IDictionary.Keys
			Get
				Return _InnerHash.Keys
			End Get
		End Property


		Public ReadOnly Property IsFixedSize() As Boolean Implements IDictionary.IsFixedSize
			Get
				Return _InnerHash.IsFixedSize
			End Get
		End Property

		Private Sub icollection_copyto(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
			' Copies DictionaryEntry structures, not bare steps.
			_InnerHash.CopyTo(array, index)
		End Sub

		''' <summary>
		''' Copy list of steps to another step dictionary
		''' </summary>
		''' <param name="wsc">The dictionary to copy to</param>
		''' <param name="index">The 0-based index to start copying at</param>
		Public Sub CopyTo(ByVal wsc As WizardStepDictionary, ByVal index As Integer)
			' Keys and Values enumerate in the same order for an unchanged Hashtable, so walking
			' both together keeps each key paired with its step.
			Dim Enumerator As System.Collections.IEnumerator = Me.Keys.GetEnumerator
			Dim Enumerator2 As System.Collections.IEnumerator = Me.Values.GetEnumerator

			Dim c As Integer = Me.Count

			' index skips entries in this dictionary, not positions in wsc. With Count = 5 and
			' index = 2, the last 3 entries are copied.
			For i As Integer = 0 To index - 1
				Enumerator.MoveNext()
				Enumerator2.MoveNext()
			Next

			For i As Integer = index To c - 1
				Enumerator.MoveNext()
				Enumerator2.MoveNext()
				' A key already in wsc throws here, and entries added before it stay in wsc.
				wsc.Add(CType(Enumerator.Current, String), CType(Enumerator2.Current, WizardBaseStep))
			Next

		End Sub

		Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
			Get
				Return _InnerHash.IsSynchronized
			End Get
		End Property

		Public ReadOnly Property Count() As Integer Implements ICollection.Count
			Get
				Return _InnerHash.Count
			End Get
		End Property

		Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
			Get
				Return _InnerHash.SyncRoot
			End Get
		End Property

		Public Function Clone() As WizardStepDictionary
			Clone = New WizardStepDictionary
			' Shallow clone. This replaces the empty table from New, and the steps are shared with
			' this dictionary.
			Clone._InnerHash = CType(_InnerHash.Clone, Hashtable)
		End Function

		Private Function icloneable_clone() As Object Implements ICloneable.Clone
			Return (Me.Clone)
		End Function

		Public Function ContainsKey(ByVal key As String) As Boolean
			Return _InnerHash.ContainsKey(key)
		End Function

		Public Function ContainsValue(ByVal value As WizardBaseStep) As Boolean
			' A linear scan over all values.
			Return _InnerHash.ContainsValue(value)
		End Function

		Public Function Synchronized() As WizardStepDictionary
			' The result wraps the same table, so changes made through either dictionary show in
			' both. Enumeration is still not thread-safe.
			Return New WizardStepDictionary With {._InnerHash = Hashtable.Synchronized(_InnerHash)}
		End Function
#End Region


	End Class

End Namespace
