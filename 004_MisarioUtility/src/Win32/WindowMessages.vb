Namespace Win32

    ''' <summary>
    ''' Window message numbers (Message.Msg).
    ''' </summary>
    Public Enum WindowMessages As Integer
        NCMouseMove = &HA0
        NCLButtonDown = &HA1
        NCLButtonUp = &HA2
        LButtonUp = &H202
        ExitSizeMove = &H232
    End Enum

End Namespace
