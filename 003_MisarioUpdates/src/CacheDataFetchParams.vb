Friend Class CacheDataFetchParams
    Inherits Misario.Utility.Data.Cache.DataFetchParams

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Each call returns a new instance, never a shared one.
    ''' </summary>
    Public Shared Function Empty() As CacheDataFetchParams
        Return New CacheDataFetchParams()
    End Function

End Class
