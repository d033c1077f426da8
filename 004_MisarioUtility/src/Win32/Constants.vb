' Numeric Win32 message, flag and option values passed to native calls elsewhere in the library,
' some of them defined as offsets from a base value.
Option Explicit On 
Namespace Win32
Public Class Constants


  ''' <summary>
  ''' Uses ECM_FIRST, which is declared below; Visual Basic allows this for constants. The value is
  ''' &amp;H1500 + 3 = &amp;H1503.
  ''' </summary>
  Public Const EM_SHOWBALLOONTIP As Integer = (ECM_FIRST + 3)
  Public Const ECM_FIRST As Integer = &H1500
  Public Const LVM_FIRST As Int32 = &H1000

  ''' <summary>
  ''' Each list-view message is LVM_FIRST plus an offset, e.g. &amp;H1000 + 59 = &amp;H103B.
  ''' </summary>
  Public Const LVM_GETCOLUMNORDERARRAY As Integer = (LVM_FIRST + 59)
  Public Const LVM_GETITEMRECT As Integer = (LVM_FIRST + 14)
  Public Const LVM_GETCOLUMNWIDTH As Integer = (LVM_FIRST + 29)
  Public Const LVM_SUBITEMHITTEST As Integer = (LVM_FIRST + 57)
  Public Const LVM_GETSTRINGWIDTHW As Integer = (LVM_FIRST + 87)
  Public Const LVIR_LABEL As Int32 = 2


  Public Const WTS_CURRENT_SESSION As Integer = (-1)
  Public Const WTS_CURRENT_SERVER_HANDLE As Integer = 0

  ''' <summary>
  ''' IsElevated and ElevationType open the process token with this access.
  ''' </summary>
  Public Const TOKEN_QUERY As Integer = 8
  Public Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20

  Public Const SE_PRIVILEGE_ENABLED As Integer = 2

  Public Const ERROR_NO_TOKEN As Integer = 1008
  Public Const RPC_S_INVALID_BINDING As Integer = 1702
  ''' <summary>
  ''' SND_SYNC is zero, so Or-ing it in adds nothing. PlaySound in SoundHelpers combines SND_ASYNC
  ''' Or SND_MEMORY to give &amp;H5.
  ''' </summary>
  Public Const SND_SYNC As Int32 = &H0     '  play synchronously (default)
  Public Const SND_ASYNC As Int32 = &H1     ' play asynchronously
  Public Const SND_MEMORY As Int32 = &H4   'lpszSoundName points to a memory file
  Public Const SND_LOOP As Int32 = &H8    '  loop the sound until next sndPlaySound
  Public Const SND_PURGE As Int32 = &H40  '  purge non-static events for task
  Public Const BITSPIXEL As Int16 = 12 '  Number of bits per pixel
  Public Const SC_CLOSE As Int32 = &HF060&
  Public Const MF_BYPOSITION As Int32 = &H400&
  Public Const MF_DISABLED As Int32 = &H2&
  Public Const MF_BYCOMMAND As Int32 = &H0&
  Public Const MF_GRAYED As Int32 = &H1&

  Public Const LOGON32_LOGON_INTERACTIVE As Int32 = 2
  ''' <summary>
  ''' ValidateNTLogin passes this logon type together with LOGON32_PROVIDER_DEFAULT.
  ''' </summary>
  Public Const LOGON32_LOGON_NETWORK As Int32 = 3
  Public Const LOGON32_PROVIDER_DEFAULT As Int32 = 0
  Public Const LOGON32_PROVIDER_WINNT50 As Int32 = 3
  Public Const LOGON32_PROVIDER_WINNT40 As Int32 = 2
  Public Const LOGON32_PROVIDER_WINNT35 As Int32 = 1
End Class
End Namespace
