''' <summary>
''' Marks remote task history as local or server side.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumRemoteTaskHistoryType
    Local
    Server
End Enum
