' Holds connection-string settings as ConnectionStringItem entries keyed by name in the inherited
' _List, and turns them back into text. Parse fills the collection from text. ToString walks it
' with ConnectionStringEnumerator, which reads items by position through the Integer indexer. Each
' item quotes its own value, so separators inside a value survive the trip back to text.
Namespace Data.Providers
	Public Class ConnectionString
		Inherits SortedListBase
		Default Public ReadOnly Property Item(ByVal key As String) As ConnectionStringItem
			Get
				Return _List(key)
			End Get
		End Property
		Default Public ReadOnly Property Item(ByVal index As Integer) As ConnectionStringItem
			Get
				Return _List.GetByIndex(index)
			End Get
		End Property

		Public Sub Add( _
		   ByVal key As String _
	   )
			Dim nvp As New ConnectionStringItem(key)
			_List.Add(nvp.Key, nvp)
		End Sub
		Public Sub Add( _
		   ByVal key As String, _
		   ByVal value As String _
	   )
			Dim nvp As New ConnectionStringItem(key, value)
			_List.Add(nvp.Key, nvp)
		End Sub
		Public Overloads Function Contains(ByVal item As ConnectionStringItem) As Boolean
			Return _List.Contains(item.Key)
		End Function
		Public Overloads Function Contains(ByVal key As String) As Boolean
			Return _List.Contains(key)
		End Function

		Public Overloads Sub Remove(ByVal item As ConnectionStringItem)
			_List.Remove(item.Key)
		End Sub
		Public Overloads Sub Remove(ByVal key As String)
			_List.Remove(key)
		End Sub

		Public Function GetEnumerator() As IEnumerator
			Return New ConnectionStringEnumerator(Me)
		End Function

		''' <summary>
		''' Every entry, the last one included, is followed by ";", so keys server=a and uid=b give
		''' "server=a;uid=b;"; an empty collection gives "".
		''' </summary>
		Public Overrides Function ToString() As String
			Dim s As String = ""

			Dim KCEnum As IEnumerator
			Dim KCItem As ConnectionStringItem

			KCEnum = GetEnumerator()
			Try
				Do While KCEnum.MoveNext
					KCItem = CType(KCEnum.Current(), ConnectionStringItem)
					s &= KCItem.ToString & ";"
				Loop
			Finally
				If TypeOf KCEnum Is IDisposable Then
					CType(KCEnum, IDisposable).Dispose()
				End If
			End Try
			Return s
		End Function

		''' <summary>
		''' Existing entries are cleared first. Splitting ignores quotes: "a=b=c" stores a with the
		''' value b, "x" stores x with "", and empty pieces such as the one after a trailing ";" are
		''' skipped; names and values are not trimmed.
		''' </summary>
		Public Sub Parse(ByVal sConnectionString As String)
			Dim sPairs() As String = sConnectionString.Split(";")

			Me.Clear()

			Dim NameValue() As String
			Dim sName As String
			Dim sValue As String

			For Each s As String In sPairs
				NameValue = s.Split("=")
				sName = ""
				sValue = ""
				If NameValue IsNot Nothing Then
					If NameValue.Length > 0 Then
						sName = NameValue(0)
					End If
					If NameValue.Length > 1 Then
						sValue = NameValue(1)
					End If
					If sName IsNot Nothing AndAlso sName.Length > 0 Then
						Me.Add(sName, sValue)
					End If
				End If
			Next
		End Sub
	End Class

	Friend Class ConnectionStringEnumerator
		Implements IEnumerator
		Private _ConnString As ConnectionString = Nothing
		''' <summary>
		''' -1 marks the position before the first item, so MoveNext must run before Current is
		''' read.
		''' </summary>
		Private _Index As Integer = -1

		Sub Reset() Implements System.Collections.IEnumerator.Reset
			_Index = -1
		End Sub

		Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
			Get
				Return _ConnString(_Index)
			End Get
		End Property
		ReadOnly Property Current() As ConnectionStringItem
			Get
				Return _ConnString(_Index)
			End Get
		End Property

		Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
			' The comparison uses the live Count, so removing items during enumeration shortens
			' the walk.
			If (_Index < _ConnString.Count - 1) Then
				_Index += 1
				MoveNext = True
			Else
				MoveNext = False
			End If
		End Function

		Public Sub New(ByVal ConnString As ConnectionString)
			_ConnString = ConnString
		End Sub
	End Class
	Public Class ConnectionStringItem
		Inherits NameValueStringPair
		Overrides Function ToString() As String
			Return _Key & "=" & QuoteValue(_Value)
		End Function

		''' <summary>
		''' A value that is Nothing or has none of ; = " ' is returned as is. Otherwise it is
		''' wrapped in double quotes with its inner quotes doubled: pass;word becomes "pass;word",
		''' and say "hi" becomes "say ""hi""".
		''' </summary>
		Private Shared Function QuoteValue(ByVal value As String) As String
			If value Is Nothing OrElse value.IndexOfAny(New Char() {";"c, "="c, """"c, "'"c}) < 0 Then
				Return value
			End If
			' A value that Parse took already quoted, such as Application Name='x', stays as written.
			If value.Length > 1 AndAlso (value(0) = "'"c OrElse value(0) = """"c) AndAlso value(value.Length - 1) = value(0) Then
				Return value
			End If
			Return """" & value.Replace("""", """""") & """"
		End Function

		Friend Sub New(ByVal key As String)
			MyBase.New(key)
		End Sub
		Friend Sub New(ByVal key As String, ByVal value As String)
			MyBase.New(key, value)
		End Sub
	End Class
End Namespace
