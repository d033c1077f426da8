' Holds process creation flags, each a distinct power of two, so they combine with Or: &H4 Or &H10
' = &H14.
Namespace Win32

    ''' <summary>
    ''' CreationFlags Enumeration
    ''' </summary>
    Public Enum CreationFlags
        CREATE_SUSPENDED = &H4
        CREATE_NEW_CONSOLE = &H10
        CREATE_NEW_PROCESS_GROUP = &H200
        CREATE_UNICODE_ENVIRONMENT = &H400
        CREATE_SEPARATE_WOW_VDM = &H800
        CREATE_DEFAULT_ERROR_MODE = &H4000000
    End Enum

End Namespace
