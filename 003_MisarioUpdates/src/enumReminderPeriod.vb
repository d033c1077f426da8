''' <summary>
''' Reminder intervals; values follow declaration order, so Minute is 4.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumReminderPeriod
    Hour
    Day
    Week
    Month
    Minute
    FifteenMinutes
    ThirtyMinutes
End Enum
