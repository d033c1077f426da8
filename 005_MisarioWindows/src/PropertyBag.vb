''' <summary>
''' The property-grid bag of this library. The program uses it only as the anchor type of this
''' assembly's embedded resources (the task bar notifier skins, see FormsHelpers).
''' </summary>
Public Class PropertyBag
End Class

''' <summary>
''' Event data of PropertySpecEventHandler: the property being read or written and its value.
''' </summary>
Public Class PropertySpecEventArgs
    Inherits EventArgs

    Private _PropertyName As String
    Private _Value As Object

    Public Sub New(ByVal propertyName As String, ByVal value As Object)
        _PropertyName = propertyName
        _Value = value
    End Sub

    Public ReadOnly Property PropertyName() As String
        Get
            Return _PropertyName
        End Get
    End Property

    Public Property Value() As Object
        Get
            Return _Value
        End Get
        Set(ByVal value As Object)
            _Value = value
        End Set
    End Property
End Class
