' Maps SQLServer to a new SQLServerProvider; any other provider type returns Nothing.
Namespace Data.Providers
	Public Class DataProviderFactory
		Public Shared Function GetProvider(ByVal providerType As enumDataProviderType) As DataProviderBase
			Dim p As DataProviderBase = Nothing
			Select Case providerType
				Case enumDataProviderType.SQLServer
					p = New SQLServerProvider
			End Select
			Return p
		End Function
	End Class
End Namespace
