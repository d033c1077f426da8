' Builds a Database by getting a provider for the requested type from DataProviderFactory. It then
' passes that provider, with either a full connection string or separate server, database, user
' and password values, to the matching Database constructor.
Imports Misario.Utility.Data.Providers


Namespace Data

    Public Class DatabaseFactory
        Public Shared Function GetDatabase(ByVal type As enumDataProviderType, ByVal ConnectionString As String) As Database
            Dim provider As DataProviderBase = DataProviderFactory.GetProvider(type)
            Return New Database(provider, ConnectionString)
        End Function

        Public Shared Function GetDatabase(ByVal type As enumDataProviderType, ByVal sServerName As String, ByVal sDatabaseName As String, ByVal sUserName As String, ByVal sPassword As String) As Database
            Dim provider As DataProviderBase = DataProviderFactory.GetProvider(type)
            Return New Database(provider, sServerName, sDatabaseName, sUserName, sPassword)
        End Function
    End Class

End Namespace
