' Replaces database null values with plain defaults and turns empty strings into DBNull for
' writing. The Object-based FixNull* methods test the value itself. The Recordset.Field overloads
' go through FixNullField, which chooses the default from the field's DataType rather than from
' the value. For every null date the class uses the OLE Automation zero date that NullDate
' returns, and IsNullDate accepts it as empty. The two ToString overloads give callers a string
' for any value, including DBNull.
Imports Misario.Utility.Exceptions
Namespace Data
	''' <summary>
	''' Utility class for handling database Null values.
	''' </summary>
	''' <remarks></remarks>
	Public Class NullHandler
		''' <summary>
		''' Converts a string to a value that represents a null value in a database column.
		''' </summary>
		''' <param name="str">The input string to operate on.</param>
		''' <returns>Returns a value that represents a database null, if the input string was 
		''' an empty string (length of zero).  Otherwise, the input string is returned.</returns>
		''' <remarks></remarks>
		Public Shared Function ConvertStrToNull(ByVal str As String) As Object
			' Len returns 0 for Nothing as well as for "", so both become DBNull.Value; any other
			' string, even one of only spaces, passes through unchanged.
			If Len(str) = 0 Then
				ConvertStrToNull = System.DBNull.Value
			Else
				ConvertStrToNull = str
			End If
		End Function

		''' <summary>
		''' Unwraps the field's Value and defers to the Object overload, so all three IsDBNull
		''' overloads end in Microsoft.VisualBasic.IsDBNull.
		''' </summary>
		Public Shared Function IsDBNull(ByVal Value As Recordset.Field) As Boolean
			Return IsDBNull(Value.Value)
		End Function
		''' <summary>
		''' A String can never hold DBNull, so this overload returns False for every string, Nothing
		''' included.
		''' </summary>
		Public Shared Function IsDBNull(ByVal Value As String) As Boolean
			Return IsDBNull(CType(Value, Object))
		End Function
		Public Shared Function IsDBNull(ByVal Value As Object) As Boolean
			Return Microsoft.VisualBasic.IsDBNull(Value)
		End Function
		''' <summary>
		''' Both the OLE Automation zero date (30 Dec 1899, the value NullDate returns) and
		''' DateTime.MinValue count as empty; every other value returns False, midnight of any other
		''' day included.
		''' </summary>
		Public Shared Function IsNullDate(ByVal dt As DateTime) As Boolean
			If IsNothing(dt) OrElse _
				dt.Equals(DateTime.FromOADate(0)) OrElse _
				dt.Equals(DateTime.MinValue) Then
				Return True
			Else
				Return False
			End If
		End Function
		Public Shared Function NullDate() As DateTime
			Return DateTime.FromOADate(0)
		End Function
		''' <summary>
		''' A value that is not DBNull comes back unchanged, with no conversion; only DBNull is
		''' swapped for the value chosen by the VarType cases.
		''' </summary>
		Public Shared Function FixNull(ByVal vField As Object) As Object

			If IsDBNull(vField) Then
				Select Case VarType(vField)
					Case VariantType.Short, VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.Date, VariantType.Boolean, VariantType.Decimal, VariantType.Byte
						FixNull = 0
					Case VariantType.String, VariantType.Object, VariantType.Variant
						FixNull = ""
					Case Else
						FixNull = ""
				End Select
			Else
				FixNull = vField
			End If

		End Function
		''' <summary>
		''' Picks the default from the type the caller expects rather than from the value. It gives
		''' 0 for integral, floating and Decimal types, False for Boolean, "" for String, Char and
		''' Guid, NullDate() for Date, and Nothing for any other type. A non-null Guid requested as
		''' String becomes its text; other values pass through unconverted.
		''' </summary>
		Private Shared Function FixNull(ByVal value As Object, ByVal expectedType As Type) As Object
			Dim ft As Object = Nothing
			If IsDBNull(value) Then
				If expectedType.Equals(GetType(Short)) OrElse _
					expectedType.Equals(GetType(Integer)) OrElse _
					expectedType.Equals(GetType(Long)) OrElse _
					expectedType.Equals(GetType(Single)) OrElse _
					expectedType.Equals(GetType(Double)) OrElse _
					expectedType.Equals(GetType(Byte)) OrElse _
					expectedType.Equals(GetType(Decimal)) Then
					ft = 0
				ElseIf expectedType.Equals(GetType(Boolean)) Then
					Return False
				ElseIf expectedType.Equals(GetType(String)) OrElse _
					expectedType.Equals(GetType(Char)) Then
					ft = ""
				ElseIf expectedType.Equals(GetType(Date)) Then
					ft = NullDate()
				ElseIf expectedType.Equals(GetType(Guid)) Then
					ft = ""
				End If
			Else
				If value.GetType.Equals(GetType(System.Guid)) AndAlso _
					expectedType.Equals(GetType(String)) Then
					ft = value.ToString()
				Else
					ft = value
				End If
			End If
			Return ft
		End Function
		''' <summary>
		''' Each typed Field overload takes its default from FixNullField and relies on implicit
		''' conversion to the return type, so where FixNullField yields Nothing (a null Boolean or
		''' UInt64 column) the result is False or 0.
		''' </summary>
		Public Overloads Shared Function FixNullSng(ByVal vField As Recordset.Field) As Single
			Return FixNullField(vField)
		End Function
		Public Overloads Shared Function FixNullDec(ByVal vField As Recordset.Field) As Decimal
			Return FixNullField(vField)
		End Function
		Public Overloads Shared Function FixNullDec(ByVal obj As Object) As Decimal
			If IsDBNull(obj) OrElse Not IsNumeric(obj) Then
				Return Nothing
			Else
				Return obj
			End If
		End Function
		''' <summary>
		''' DBNull and non-numeric input such as "abc" both give 0 (in FixNullDec, Nothing for a
		''' Decimal is also 0), numeric text such as "12" is converted, and a value outside the
		''' Short range raises OverflowException.
		''' </summary>
		Public Overloads Shared Function FixNullInt16(ByVal obj As Object) As Short
			If IsDBNull(obj) OrElse Not IsNumeric(obj) Then
				Return 0
			Else
				Return obj
			End If
		End Function
		Public Overloads Shared Function FixNullInt16(ByVal vField As Recordset.Field) As Short
			Return FixNullField(vField)
		End Function
		Public Overloads Shared Function FixNullInt32(ByVal vField As Recordset.Field) As Integer
			Return FixNullField(vField)
		End Function
		Public Overloads Shared Function FixNullUInt64(ByVal vField As Recordset.Field) As UInt64
			Return FixNullField(vField)
		End Function
		Public Overloads Shared Function FixNullInt64(ByVal vField As Recordset.Field) As Long
			Return FixNullField(vField)
		End Function
		Public Overloads Shared Function FixNullInt32(ByVal obj As Object) As Integer
			If IsDBNull(obj) OrElse Not IsNumeric(obj) Then
				Return 0
			Else
				Return obj
			End If
		End Function
		Public Overloads Shared Function FixNullStr(ByVal vField As Recordset.Field) As String
			Return FixNullField(vField)
		End Function
		''' <summary>
		''' A Guid is rendered with its ToString; any other value is converted to String implicitly,
		''' so the number 5 returns "5".
		''' </summary>
		Public Overloads Shared Function FixNullStr(ByVal obj As Object) As String
			If IsDBNull(obj) Then
				Return ""
			ElseIf TypeOf obj Is Guid Then
				Return obj.ToString()
			Else
				Return obj
			End If
		End Function
		Public Overloads Shared Function FixNullByte(ByVal obj As Object) As Byte
			If IsDBNull(obj) OrElse Not IsNumeric(obj) Then
				Return 0
			Else
				Return obj
			End If
		End Function
		Public Overloads Shared Function FixNullDate(ByVal vField As Recordset.Field) As Date
			Return FixNullField(vField)
		End Function
		''' <summary>
		''' Text that is not a date, such as "abc", also gets the OLE Automation zero date, the same
		''' value NullDate returns.
		''' </summary>
		Public Overloads Shared Function FixNullDate(ByVal obj As Object) As Date
			If IsDBNull(obj) OrElse Not IsDate(obj) Then
				Return DateTime.FromOADate(0)
			Else
				Return obj
			End If
		End Function
		Public Overloads Shared Function FixNullBool(ByVal vField As Recordset.Field) As Boolean
			Return FixNullField(vField)
		End Function
		''' <summary>
		''' No IsNumeric guard here: a non-null value goes straight to Boolean conversion, so "True"
		''' or 1 gives True and unconvertible text throws InvalidCastException.
		''' </summary>
		Public Overloads Shared Function FixNullBool(ByVal obj As Object) As Boolean
			If IsDBNull(obj) Then
				Return False
			Else
				Return obj
			End If
		End Function
		Public Overloads Shared Function FixNullByte(ByVal vField As Recordset.Field) As Byte
			Return FixNullField(vField)
		End Function
		''' <summary>
		''' The replacement depends on the field's declared DataType, not on the value: numeric
		''' types give 0, String, Char and Guid give "", and Date gives the OLE Automation zero
		''' date; any other type, Boolean or UInt64 for example, leaves Nothing.
		''' </summary>
		Public Overloads Shared Function FixNullField(ByVal vField As Recordset.Field) As Object
			Dim o As Object = Nothing
			If IsDBNull(vField.Value) Then
				If vField.DataType.Equals(GetType(Int16)) OrElse _
					vField.DataType.Equals(GetType(Integer)) OrElse _
					vField.DataType.Equals(GetType(Int64)) OrElse _
					vField.DataType.Equals(GetType(Single)) OrElse _
					vField.DataType.Equals(GetType(Double)) OrElse _
					vField.DataType.Equals(GetType(Byte)) OrElse _
					vField.DataType.Equals(GetType(Decimal)) Then
					o = 0
				ElseIf vField.DataType.Equals(GetType(String)) OrElse _
					vField.DataType.Equals(GetType(Char)) Then
					o = ""
				ElseIf vField.DataType.Equals(GetType(Date)) Then
					o = DateTime.FromOADate(0)
				ElseIf vField.DataType.Equals(GetType(Guid)) Then
					o = ""
				End If
			Else
				o = vField.Value
			End If
			Return o
		End Function
		''' <summary>
		''' Shadows hides Object.ToString by name; the field is passed as Object, so the public
		''' FixNull overload receives the field object itself.
		''' </summary>
		Public Shared Shadows Function ToString(ByVal vField As Recordset.Field) As String
			Return FixNull(CType(vField, Object)).ToString()
		End Function
		''' <summary>
		''' Gives "" for DBNull and the text of a Guid; any other value must already be a String,
		''' because DirectCast does not convert, so an Integer raises InvalidCastException.
		''' </summary>
		Public Shared Shadows Function ToString(ByVal obj As Object) As String
			Return DirectCast(FixNull(obj, GetType(System.String)), System.String)
		End Function
	End Class
End Namespace
