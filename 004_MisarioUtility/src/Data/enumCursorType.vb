Namespace Data

    ''' <summary>
    ''' CursorType Enumeration
    ''' </summary>
    Public Enum enumCursorType
        ''' <summary>
        ''' Dynamic is 0, so an unset cursor type means Dynamic.
        ''' </summary>
        Dynamic
        Firehose
    End Enum

End Namespace
