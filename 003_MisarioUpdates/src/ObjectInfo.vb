''' <summary>
''' Abstract base for an item that wraps an object together with its display text, name and image
''' index. Subclasses fill the protected fields and reload them through Refresh. Instances sort by
''' display text using a current-culture string comparison. UnmangledTypeName builds a readable type
''' name by cutting the backtick arity suffix and recursively appending the generic arguments. For
''' example, a Dictionary with String and Int32 arguments becomes "Dictionary(Of String,Int32)",
''' with no space after the comma.
''' </summary>
Friend MustInherit Class ObjectInfo
    Implements IComparable(Of ObjectInfo)
    Protected Sub New()
    End Sub

    Protected Function UnmangledTypeName(ByVal type As Type) As String
        If Not (type.IsGenericType) Then Return type.Name
        Dim iIndex As Integer = type.Name.LastIndexOf("`"c)
        Dim sName As String = If((iIndex >= 0), type.Name.Substring(0, iIndex), type.Name)
        sName += "(Of "
        Dim bFirstArg As Boolean = True
        For Each argType As Type In type.GetGenericArguments
            If Not bFirstArg Then sName = sName + ","
            sName += UnmangledTypeName(argType)
            bFirstArg = False
        Next argType
        sName += ")"
        Return sName
    End Function

    Public MustOverride Sub Refresh()

    Public ReadOnly Property [Object]() As Object
        Get
            Return _Object
        End Get
    End Property

    Public ReadOnly Property ImageIndex() As Integer
        Get
            Return _ImageIndex
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return _Text
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Protected _Object As Object
    Protected _ImageIndex As Integer
    Protected _Text As String
    Protected _Name As String

#Region "IComparable Members"

    Public Function CompareTo(ByVal other As ObjectInfo) As Integer Implements IComparable(Of ObjectInfo).CompareTo
        Return [String].Compare(_Text, other._Text, StringComparison.CurrentCulture)
    End Function

#End Region
End Class
