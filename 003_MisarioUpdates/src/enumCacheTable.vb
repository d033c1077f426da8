''' <summary>
''' Names the cached tables, one value each, numbered from zero.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumCacheTable
    CustomerInfo
    UpdateSettings
    UpdateFiles4
    CustomerComputers
    ProductFiles
    CustomerProductFiles
    ServerDownTime
End Enum
