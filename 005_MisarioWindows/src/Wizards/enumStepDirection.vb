Option Strict On
Namespace Wizards
    ''' <summary>
    ''' The way the step was entered
    ''' </summary>
    Public Enum enumStepDirection
        ''' <summary>
        ''' The initial step
        ''' </summary>
        InitialStep
        ''' <summary>
        ''' If the user hit the back button
        ''' </summary>
        PreviousStep
        ''' <summary>
        ''' If the user hit next
        ''' </summary>
        NextStep
        ''' <summary>
        ''' If the user clicked on the step list, or if code was
        ''' used to move to that step.
        ''' </summary>
        Jump
    End Enum

End Namespace
