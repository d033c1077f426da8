' Describes query parameters without tying them to a provider. Each one holds a name, SqlDbType,
' value and optional size, and a provider's ToParameter copies these into a real parameter.
' QueryParameters is a list whose AddNew shortcuts build a parameter, append it and return it.
Namespace Data

	<CLSCompliant(True)> _
	Public Class QueryParameter
		Private _Name As String
		Private _Type As SqlDbType
		Private _Value As Object
		''' <summary>
		''' -1 means no size was given; ToParameter only sets Size when the value is above -1.
		''' </summary>
		Private _Size As Integer = -1
		Public ReadOnly Property Name() As String
			Get
				Return _Name
			End Get
		End Property
		Public ReadOnly Property Type() As SqlDbType
			Get
				Return _Type
			End Get
		End Property
		Public ReadOnly Property Value() As Object
			Get
				' Nothing becomes DBNull.Value; text for a UniqueIdentifier becomes a Guid, and
				' text the Guid constructor cannot parse throws FormatException.
				If IsNothing(_Value) Then
					Return DBNull.Value
				ElseIf _Type = SqlDbType.UniqueIdentifier AndAlso TypeOf _Value Is String Then
					Return New Guid(CStr(_Value))
				End If
				If _Type = SqlDbType.DateTime AndAlso TypeOf _Value Is DateTime Then
					Dim dt As DateTime = _Value
					dt = dt.Date
					' A DateTime whose date part is the year-1 minimum carries only a time of day.
					' It is replaced through DataHelpers.ParamTimeValue and stored back, so later
					' reads return the stored result directly.
					If dt.Equals(#1/1/0001#) Then
						_Value = DataHelpers.ParamTimeValue(_Value)
					End If
				End If
				Return _Value
			End Get
		End Property

		Public ReadOnly Property Size() As Integer
			Get
				Return _Size
			End Get
		End Property
		Public Sub New(ByVal sName As String, ByVal eType As SqlDbType, ByVal oValue As Object)
			_Name = sName
			_Type = eType

			If _Type = SqlDbType.UniqueIdentifier AndAlso TypeOf oValue Is String Then
				_Value = DataHelpers.InsertGUID(oValue, True)
			Else
				_Value = oValue
			End If

		End Sub
		Public Sub New(ByVal sName As String, ByVal eType As SqlDbType, ByVal oValue As Object, ByVal iSize As Integer)
			Me.New(sName, eType, oValue)
			_Size = iSize
		End Sub
	End Class
	<CLSCompliant(True)> _
	Public Class QueryParameters
		Inherits List(Of QueryParameter)

		Public Function AddNew(ByVal sName As String, ByVal eType As SqlDbType, ByVal oValue As Object) As QueryParameter
			Dim p As New QueryParameter(sName, eType, oValue)
			Me.Add(p)
			Return p
		End Function
		Public Function AddNew(ByVal sName As String, ByVal eType As SqlDbType, ByVal oValue As Object, ByVal iSize As Integer) As QueryParameter
			Dim p As New QueryParameter(sName, eType, oValue, iSize)
			Me.Add(p)
			Return p
		End Function
	End Class
End Namespace
