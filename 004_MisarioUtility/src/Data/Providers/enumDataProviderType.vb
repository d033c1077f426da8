' Names the database provider kinds; SQLServer comes first, so it is 0 and the default.
Namespace Data.Providers

    ''' <summary>
    ''' DataProviderType Enumeration
    ''' </summary>
    Public Enum enumDataProviderType
        SQLServer
        ODBC
        OleDb
        Oracle
        SQLServerCE
        MSAccess
    End Enum

End Namespace
