''' <summary>
''' Install type, with Unknown first and so the default value zero.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumInstallType
    Unknown
    Automatic
    Manual
    Manual_Support
End Enum
