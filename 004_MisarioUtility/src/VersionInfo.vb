Imports System.Security


Public Class VersionInfo
  Public Shared ReadOnly Property Version As String
    Get
      ' Version of the assembly containing VersionInfo, formatted as four dot-separated numbers.
      Return GetType(VersionInfo).Assembly.GetName.Version.ToString
    End Get
  End Property
End Class
