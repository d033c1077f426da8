Imports System.Runtime.InteropServices

Namespace Win32

    ''' <summary>
    ''' Windows API declarations. The constants of Constants are reachable through this class too.
    ''' </summary>
    Public Class Unmanaged
        Inherits Constants

        Public Const [FALSE] As Integer = 0

        ' kernel32
        ' Input strings are plain LPStr (Nothing passes NULL); only lpReturnedString comes back filled.
        Public Declare Ansi Function GetPrivateProfileStringAPI Lib "kernel32" Alias "GetPrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
        Public Declare Ansi Function WritePrivateProfileStringAPI Lib "kernel32" Alias "WritePrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
        Public Declare Function ProcessIdToSessionId Lib "kernel32" (ByVal dwProcessId As UInteger, ByRef pSessionId As UInteger) As Boolean
        Public Declare Ansi Function lstrcpy Lib "kernel32" Alias "lstrcpyA" (ByVal lpString1 As String, ByVal lpString2 As IntPtr) As IntPtr

        ' wtsapi32
        Public Declare Ansi Function WTSQuerySessionInformation Lib "wtsapi32" Alias "WTSQuerySessionInformationA" (ByVal hServer As IntPtr, ByVal SessionId As Integer, ByVal WTSInfoClass As WTS_INFO_CLASS, ByRef ppBuffer As IntPtr, ByRef pBytesReturned As UInteger) As Boolean
        Public Declare Sub WTSFreeMemory Lib "wtsapi32" (ByVal pMemory As IntPtr)

        ' gdi32
        Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer
        Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Boolean
        Public Declare Function BitBlt Lib "gdi32" (ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean

        ' user32
        Public Declare Function GetIconInfo Lib "user32" (ByVal hIcon As IntPtr, ByRef piconinfo As ICONINFO) As Boolean
        Public Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByRef lParam As structEDITBALLOONTIP) As IntPtr
        Public Declare Function GetSystemMenu Lib "user32" (ByVal hWnd As IntPtr, ByVal bRevert As Integer) As IntPtr
        Public Declare Function EnableMenuItem Lib "user32" (ByVal hMenu As IntPtr, ByVal uIDEnableItem As Integer, ByVal uEnable As Integer) As Boolean

        ' winmm
        Public Declare Auto Function PlaySound Lib "winmm" (ByVal pszSound As String, ByVal hmod As IntPtr, ByVal fdwSound As Integer) As Boolean
        Public Declare Auto Function PlaySound Lib "winmm" (ByVal pszSound As Byte(), ByVal hmod As IntPtr, ByVal fdwSound As Integer) As Boolean

        ' advapi32
        Public Declare Auto Function LogonUser Lib "advapi32" (ByVal lpszUsername As String, ByVal lpszDomain As String, ByVal lpszPassword As String, ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Integer
        Public Declare Function OpenProcessToken Lib "advapi32" (ByVal ProcessHandle As IntPtr, ByVal DesiredAccess As Integer, ByRef TokenHandle As IntPtr) As Boolean
        Public Declare Function GetTokenInformation Lib "advapi32" (ByVal TokenHandle As IntPtr, ByVal TokenInformationClass As TOKEN_INFORMATION_CLASS, ByRef TokenInformation As TOKEN_ELEVATION, ByVal TokenInformationLength As Integer, ByRef ReturnLength As Integer) As Boolean
        Public Declare Function GetTokenInformation Lib "advapi32" (ByVal TokenHandle As IntPtr, ByVal TokenInformationClass As TOKEN_INFORMATION_CLASS, ByRef TokenInformation As TOKEN_ELEVATION_TYPE, ByVal TokenInformationLength As Integer, ByRef ReturnLength As Integer) As Boolean

    End Class

End Namespace
