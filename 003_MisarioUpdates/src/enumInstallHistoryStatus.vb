''' <summary>
''' Install history states: two pending-verification variants, then installed.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumInstallHistoryStatus
    Pending_Verification
    Pending_Verification_Product_No_Longer_Installed
    Installed
End Enum
