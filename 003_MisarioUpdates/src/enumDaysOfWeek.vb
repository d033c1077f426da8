''' <summary>
''' Each value is a power of two, so Monday Or Friday gives 34.
''' </summary>
<Flags()> _
Public Enum enumDaysOfWeek
    Sunday = 1
    Monday = 2
    Tuesday = 4
    Wednesday = 8
    Thursday = 16
    Friday = 32
    Saturday = 64
End Enum
