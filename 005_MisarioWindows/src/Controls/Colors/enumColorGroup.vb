' Three groups of colors: palette colors, named colors and system colors.
Namespace Controls.Colors
    Public Enum enumColorGroup
        Palette
        Named
        System
    End Enum

End Namespace
