' Supplies the storage for a CacheItem whose payload is a Recordset: both hooks get and set one
' field, so the base Read, Write, Dispose and HasData all act on it.
Namespace Data.Cache

    Public MustInherit Class SqlCacheItem(Of T As {Structure})
        Inherits CacheItem(Of T, Recordset)


#Region " Class Attributes "

        Protected _Data As Recordset

#End Region


#Region " Properties "

        Public ReadOnly Property RecordCount() As Integer
            Get
                ' cnt stays 0 when no Recordset is stored.
                Dim cnt As Integer
                If Not IsNothing(_Data) Then cnt = _Data.RecordCount
                Return cnt
            End Get
        End Property

#End Region


#Region " Overrides CacheItem "

        Protected Overrides Function OnReadData() As Recordset
            Return _Data
        End Function

        Protected Overrides Sub OnWriteData(ByVal data As Recordset)
            _Data = data
        End Sub

#End Region

    End Class

End Namespace
