' The data types and enums that the srvSpanky web methods pass, in the shape XmlSerializer writes
' and reads. The program's cache and call-queue files store them serialised with their
' assembly-qualified names, so their names and this assembly's name stay fixed.

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class Customer
    Public Property ID As String
    Public Property Code As String
    Public Property Name As String
    Public Property Address1 As String
    Public Property Address2 As String
    Public Property City As String
    Public Property State As String
    Public Property PostalCode As String
    Public Property Country As String
    Public Property Phone1 As String
    Public Property Phone2 As String
    Public Property BackLine As String
    Public Property Fax As String
    Public Property Email As String
    Public Property DateLastChecked As DateTime
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class CustomerUpdateSetting
    Public Property ID As String
    Public Property CustomerID As String
    Public Property ComputerName As String
    Public Property InstallType As enumAutoManualInstall
    Public Property AutoPeriod As enumAutoPeriod
    Public Property AutoInstallTime As DateTime
    Public Property AutoDailyWeeklyDays As enumDaysOfWeek
    Public Property AutoMonthlyType As enumMonthlyType
    Public Property AutoMonthlyDay As Byte
    Public Property AutoMonthlyDayInstance As enumMonthlyDayInstance
    Public Property AutoMonthlyDayOfWeek As enumDaysOfWeek
    Public Property ManualReminderPeriod As enumReminderPeriod
    Public Property ManualPasswordHash As String
    Public Property AdminPasswordHash As String
    Public Property DateUpdated As DateTime
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class CustomerUpdateFile3
    Public Property AppName As String
    Public Property ProductID As String
    Public Property ProductUpdateID As String
    Public Property MisarioApplication As enumMisarioApplication
    Public Property FileDate As DateTime
    Public Property FileName As String
    Public Property FileSize As Long
    Public Property FileURL As String
    Public Property UpdateDescription As String
    Public Property Version As String
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class CustomerUpdateFile4
    Inherits CustomerUpdateFile3
    Public Property Dependencies As CustomerUpdateFileDependency()
    Public Property DusBlurb As String
    Public Property HasDocumentation As Boolean
    Public Property SupportInstallOnly As Boolean
    Public Property ProductNotRequired As Boolean
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class CustomerUpdateFileDependency
    Public Property ProductUpdateID As String
    Public Property DependsOnProductUpdateID As String
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class CustomerComputer
    Public Property CustomerID As String
    Public Property ComputerName As String
    Public Property OperatingSystem As String
    Public Property ConsoleVersion As String
    Public Property DateUpdated As DateTime
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class CustomerProduct
    Public Property CustomerID As String
    Public Property ProductID As String
    Public Property ProductName As String
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class CustomerProductFile
    Public Property CustomerID As String
    Public Property ComputerName As String
    Public Property ProductID As String
    Public Property Path As String
    Public Property Version As String
    Public Property FileDate As DateTime
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class CustomerRemoteTask
    Public Property ID As String
    Public Property CustomerID As String
    Public Property ComputerName As String
    Public Property Name As String
    Public Property Description As String
    Public Property FileURL As String
    Public Property DateCreated As DateTime
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class CustomerRemoteTaskResult
    Public Property CustomerID As String
    Public Property RemoteTaskID As String
    Public Property ComputerName As String
    Public Property Succeeded As Boolean
    Public Property Result As String
    Public Property DateCompleted As DateTime
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class ProductFile
    Public Property ProductID As String
    Public Property Path As String
    Public Property CheckVersion As Boolean
    Public Property InstallIndicator As Boolean
    Public Property VersionMaster As Boolean
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class ProductUpdate
    Public Property ID As String
    Public Property ProductID As String
    Public Property Version As String
    Public Property Description As String
    Public Property FileName As String
    Public Property FileDate As DateTime
    Public Property Released As Boolean
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class ProductBuild
    Public Property ProductUpdateID As String
    Public Property BuildNumber As String
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class ProductIssue
    Public Property ID As String
    Public Property ProductID As String
    Public Property Description As String
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class ServerDownTime
    Public Property StartTime As DateTime
    Public Property EndTime As DateTime
    Public Property Description As String
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class DusMessage
    Public Property ID As String
    Public Property Subject As String
    Public Property Body As String
    Public Property IsRtf As Boolean
    Public Property Priority As enumDusMessagePriority
    Public Property DeliveryDate As DateTime
    Public Property ExpirationDate As DateTime
    Public Property Deleted As Boolean
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class AquariumMediaKey
    Public Property CustomerID As String
    Public Property Key As String
End Class

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Class AquariumMediaFileSource
    Public Property CustomerID As String
    Public Property Path As String
End Class

' The setting enums keep the numbers of the program's own enums of the same names, which are
' converted to and from these.
'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Enum enumAutoManualInstall
    Automatic = 0
    Manual = 1
End Enum

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Enum enumAutoPeriod
    DailyWeekly = 0
    Monthly = 1
    AtSystemStartup = 2
    AtLogon = 3
End Enum

'''<remarks/>
<Serializable(), Flags(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Enum enumDaysOfWeek
    Sunday = 1
    Monday = 2
    Tuesday = 4
    Wednesday = 8
    Thursday = 16
    Friday = 32
    Saturday = 64
End Enum

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Enum enumMonthlyType
    OnThisDay = 0
    OnThisInstance = 1
End Enum

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Enum enumMonthlyDayInstance
    First = 0
    Second = 1
    Third = 2
    Last = 3
End Enum

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Enum enumReminderPeriod
    Hour = 0
    Day = 1
    Week = 2
    Month = 3
    Minute = 4
    FifteenMinutes = 5
    ThirtyMinutes = 6
End Enum

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Enum enumMisarioApplication
    Unknown = 0
    Workstation = 1
    Server = 2
End Enum

'''<remarks/>
<Serializable(), XmlType([Namespace]:=srvSpanky.ServiceNamespace)>
Public Enum enumDusMessagePriority
    Low = 0
    Normal = 1
    High = 2
End Enum
