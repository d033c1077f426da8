Imports System.Reflection

Friend Class PropertyObjectInfo
    Inherits ObjectInfo

#Region "Private Members"

    Private _Owner As Object
    Private _PropInfo As PropertyInfo

#End Region

#Region "Constructors"

    Public Sub New(ByVal owner As Object, ByVal propInfo As PropertyInfo)
        _Owner = owner
        _PropInfo = propInfo
        ' A property with two public accessors (get and set) gets image 2; a property with one
        ' public accessor gets image 1.
        _ImageIndex = CInt(IIf(_PropInfo.GetAccessors.Length > 1, 2, 1))
        Me.Refresh()
    End Sub

#End Region

#Region "Methods"

    Public Overrides Sub Refresh()
        Dim sValue As String
        Try
            _Object = _PropInfo.GetValue(_Owner, Nothing)
            sValue = CStr(IIf(_Object IsNot Nothing, _Object.ToString(), "(null)"))
        Catch ex As Exception
            ' A getter that throws still produces an entry, with the exception message shown in
            ' place of the value.
            sValue = "(" + ex.Message + ")"
        End Try
        _Text = _PropInfo.Name + " : " + UnmangledTypeName(_PropInfo.PropertyType) + " {" + sValue + "}"
        _Name = _PropInfo.Name
    End Sub

#End Region

End Class
