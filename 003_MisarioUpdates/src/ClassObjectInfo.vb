Imports System

''' <summary>
''' Text combines the runtime type's short name with its UnmangledTypeName form; the type is
''' captured once in the constructor, so Refresh only rebuilds strings from it.
''' </summary>
Friend Class ClassObjectInfo
    Inherits ObjectInfo

    Private _Owner As Object
    Private _TypeInfo As System.Type

    Sub New(ByVal obj As Object)
        _Object = obj
        _ImageIndex = 0
        _TypeInfo = obj.GetType()

        Refresh()
    End Sub

    Public Overrides Sub Refresh()
        _Text = _TypeInfo.Name & " : " & UnmangledTypeName(_TypeInfo) & ""
        _Name = _TypeInfo.Name
    End Sub
End Class
