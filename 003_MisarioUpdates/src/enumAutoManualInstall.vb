''' <summary>
''' Two install choices: automatic or manual.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumAutoManualInstall
    Automatic
    Manual
End Enum
