Option Strict On

Namespace Wizards
    ''' <summary>
    ''' The action to take when the user attempts to close the wizard
    ''' </summary>
    Public Enum enumAllowClose
        ''' <summary>
        ''' Ask the user if they really want to close the wizard
        ''' </summary>
        Ask
        ''' <summary>
        ''' Always close the wizard
        ''' </summary>
        AlwaysAllow
    End Enum

End Namespace
