''' <summary>
''' Update manager states: None is zero, Enrolled is 1, and the rest cover enrollment, customer
''' data, token and configuration failures.
''' </summary>
<CLSCompliant(True)> _
Public Enum enumUpdateManagerStatus
    None
    Enrolled
    NotEnrolled
    NotEnrolledNoInternet
    CustomerDataUnavailable
    CustomerDataUnavailableNoInternet
    InvalidEnrollment
    InvalidSecurityToken
    ConfigurationFileInaccessible
End Enum
