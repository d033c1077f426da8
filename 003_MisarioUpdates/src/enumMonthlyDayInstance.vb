''' <summary>
''' Which occurrence of a weekday in a month: first, second, third or last.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumMonthlyDayInstance
    First
    Second
    Third
    Last
End Enum
