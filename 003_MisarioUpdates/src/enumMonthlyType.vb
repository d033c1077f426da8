''' <summary>
''' Monthly schedule mode: a fixed day or a weekday instance.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumMonthlyType
    OnThisDay
    OnThisInstance
End Enum
