''' <summary>
''' Update statuses, with None as zero: installed, ready to install, unreleased, bad signature,
''' missing product or prerequisites, incomplete, or ready for support.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumUpdateStatus
    None
    Installed
    Ready_To_Install
    Installed_and_Unreleased
    Not_Installed_and_Unreleased
    Installed_but_Not_By_DUS
    Not_Installed_Bad_Signature
    Not_Installed_and_Product_Missing
    Not_Installed_and_Prerequisites_Missing
    Installed_and_Incomplete
    Installed_and_Incomplete_and_Product_Missing
    Ready_To_Install_By_Support
End Enum
