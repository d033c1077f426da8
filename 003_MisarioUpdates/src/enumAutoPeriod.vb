''' <summary>
''' Schedules for automatic runs: daily or weekly, monthly, at startup, or at logon.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumAutoPeriod
    DailyWeekly
    Monthly
    AtSystemStartup
    AtLogon
End Enum
