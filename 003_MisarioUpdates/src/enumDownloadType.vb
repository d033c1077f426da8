''' <summary>
''' Kind of download: update, remote task, or any of them.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumDownloadType
    Update
    Remote_Task
    Any
End Enum
