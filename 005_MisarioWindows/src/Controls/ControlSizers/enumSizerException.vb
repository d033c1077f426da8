' Flags that exempt a control from specific sizer changes to its size, font size, position or
' children.
Imports System

Namespace Controls.ControlSizers

    <Flags()> Public Enum enumSizerException
        None = 0
        ''' <summary>
        ''' Each value is a distinct power of two, so flags combine with Or: KeepOriginalSize Or
        ''' DontResizeChildren is 1 + 8 = 9.
        ''' </summary>
        KeepOriginalSize = (2 ^ 0)
        KeepOriginalFontSize = (2 ^ 1)
        KeepOriginalPosition = (2 ^ 2)
        DontResizeChildren = (2 ^ 3)
        DontModifySize = (2 ^ 4)
        DontModifyFontSize = (2 ^ 5)
        DontModifyPosition = (2 ^ 6)
        ResizeSyncfusionGridRows = (2 ^ 7)
        ResizeSyncfusionGridColsBasedOnPercentRatio = (2 ^ 8)
    End Enum

End Namespace
