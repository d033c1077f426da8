Namespace Win32

    ''' <summary>
    ''' AllocMethod Enumeration
    ''' </summary>
    Public Enum AllocMethod
        ''' <summary>
        ''' Memory must be freed with the matching Marshal call: FreeHGlobal or FreeCoTaskMem.
        ''' </summary>
        HGlobal
        CoTaskMem
    End Enum

End Namespace
