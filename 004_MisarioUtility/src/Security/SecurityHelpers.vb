Imports System.Security.Principal
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports System.Security.Permissions

Imports Microsoft.Win32.SafeHandles

Imports Misario.Utility.Win32
Imports Misario.Utility.Win32.Unmanaged
Imports Misario.Utility.IO

Namespace Security
Public Class SecurityHelpers
  <DllImport("kernel32.dll", SetLastError:=True)> _
  Private Shared Function CloseHandle(ByVal hObject As IntPtr) As Boolean
  End Function

  ''' <summary>
  ''' Checks a user name and password with LogonUser using a network logon. Returns True only when
  ''' the call succeeds.
  ''' </summary>
  Public Shared Function ValidateNTLogin(ByVal Username As String, ByVal Password As String, ByVal Domain As String) As Boolean
    Dim hToken As IntPtr = IntPtr.Zero
    Dim bOk As Boolean = LogonUser(Username, Domain, _
    Password, Win32.Constants.LOGON32_LOGON_NETWORK, _
    Win32.Constants.LOGON32_PROVIDER_DEFAULT, _
    hToken) <> 0
    If hToken <> IntPtr.Zero Then CloseHandle(hToken)
    Return bOk


  End Function
  Public Shared ReadOnly Property IsAdministrator() As Boolean
    Get
      ' Any failure reading the current identity is reported as not an administrator.
      Try
        Dim Identity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim Principal As New WindowsPrincipal(Identity)
        Return Principal.IsInRole(WindowsBuiltInRole.Administrator)
      Catch ex As Exception
        Return False
      End Try
    End Get
  End Property

  Public Shared ReadOnly Property NeedsElevation() As Boolean
    Get
      ' Default answer: elevation is needed whenever the current token is not in the
      ' Administrators role.
      Dim bRetVal As Boolean = Not (IsAdministrator)

      ' The elevation type is consulted only on Vista or later with an elevated token. Otherwise
      ' the role check alone decides.
      If ProcessHelpers.IsWindowsVista AndAlso IsElevated Then
        Select Case ElevationType

          Case TOKEN_ELEVATION_TYPE.TokenElevationTypeDefault

            ' no linked token; not using UAC, or using UAC and running as a non-administrator => don't need to elevate 
            bRetVal = Not (IsAdministrator)

          Case TOKEN_ELEVATION_TYPE.TokenElevationTypeFull

            ' Have full admin token, no need to elevate autheticate to get this far => don't need to elevate 
            bRetVal = False

          Case TOKEN_ELEVATION_TYPE.TokenElevationTypeLimited

            ' Have a UAC linked token that does NOT have full admin rights => so need to elevate 
            bRetVal = True

        End Select

      End If

      Return bRetVal
    End Get
  End Property

  Public Shared ReadOnly Property IsElevated() As Boolean
    Get
      Dim blnRetVal As Boolean = False
      Dim pHA As IntPtr = IntPtr.Zero
      ' Before Vista, or when the token cannot be opened, the result stays False.
      If ProcessHelpers.IsWindowsVista AndAlso OpenProcessToken(Process.GetCurrentProcess.Handle, Win32.Constants.TOKEN_QUERY, pHA) Then
        Dim tmpTE As New TOKEN_ELEVATION
        Dim intRet As Integer = 0
        'Check whether the token is elevated
        If GetTokenInformation(pHA, TOKEN_INFORMATION_CLASS.TokenElevation, tmpTE, Marshal.SizeOf(tmpTE), intRet) AndAlso (intRet = Marshal.SizeOf(tmpTE)) Then
          blnRetVal = (tmpTE.TokenIsElevated <> 0)
        End If
        CloseHandle(pHA)
      End If

      Return blnRetVal
    End Get
  End Property

  Public Shared ReadOnly Property ElevationType() As TOKEN_ELEVATION_TYPE
    Get
      Dim tmpPrivInfo As TOKEN_ELEVATION_TYPE
      Dim pHA As IntPtr = IntPtr.Zero
      Dim tmpElev As TOKEN_ELEVATION_TYPE = TOKEN_ELEVATION_TYPE.TokenElevationTypeDefault
      ' The result stays at TOKEN_ELEVATION_TYPE's zero value unless the token opens and the query
      ' returns the expected size.
      If ProcessHelpers.IsWindowsVista AndAlso OpenProcessToken(Process.GetCurrentProcess.Handle, Win32.Constants.TOKEN_QUERY, pHA) Then
        Dim tmpTE As New TOKEN_ELEVATION

        Dim intRet As Integer = 0
        ' Check whether the token is elevated 
        If GetTokenInformation(pHA, TOKEN_INFORMATION_CLASS.TokenElevationType, tmpElev, Marshal.SizeOf(tmpTE), intRet) AndAlso intRet = Marshal.SizeOf(tmpTE) Then
          tmpPrivInfo = tmpElev
        End If
        CloseHandle(pHA)
      End If
      Return tmpPrivInfo
    End Get
  End Property
End Class
End Namespace
