Namespace Data

    ''' <summary>
    ''' The database keys of Misario.INI's [Environment] section that GetMisarioPlatformConnectString
    ''' reads (the settings class IniSettings.vb, which also held them, stays out of the build).
    ''' </summary>
    Public Class DbConnectionSettings
        Private Const ENVIRONMENT_SECTION As String = "Environment"

        Public ReadOnly Property DolDBServer() As String
            Get
                Return INIHelpers.GetValueStr("DolDBServer", ENVIRONMENT_SECTION, "(local)")
            End Get
        End Property

        Public ReadOnly Property DolInitialCatalog() As String
            Get
                Return INIHelpers.GetValueStr("DolInitialCatalog", ENVIRONMENT_SECTION, "MisarioPlatform")
            End Get
        End Property

        Public ReadOnly Property AddlConnString() As String
            Get
                Return INIHelpers.GetValueStr("AddlConnString", ENVIRONMENT_SECTION, "")
            End Get
        End Property

        Public ReadOnly Property OverrideConnectionString() As String
            Get
                Return INIHelpers.GetValueStr("OverrideConnectionString", ENVIRONMENT_SECTION, "")
            End Get
        End Property
    End Class

End Namespace
