' Declares the managed mirrors of native structures and constant sets that the program's Windows
' API and TWAIN interop calls pass by value or by reference. Structures marked Sequential keep
' their fields in declaration order so the marshaller lays them out as the native side expects,
' and Pack values set the alignment between fields. Enums give names to the native constants, and
' Short-based ones match 16-bit native fields.
Imports System.Runtime.InteropServices

Namespace Win32
	''' <summary>
	''' The caller sets Length to the marshalled size of this structure before passing it, and the
	''' Boolean marshals as a 4-byte native BOOL.
	''' </summary>
	Public Structure SECURITY_ATTRIBUTES
		Public Length As Int32
		Public lpSecurityDescriptor As IntPtr
		Public bInheritHandle As Boolean
	End Structure
	<System.CLSCompliant(True)> _
	Public Enum SetIconSize
		ICON_SMALL = 0&
		ICON_BIG = 1&
	End Enum
	<System.CLSCompliant(True)> _
	Public Enum SystemCommands
		SC_ARRANGE = &HF110& 'System command to arrange child windows.
		SC_CLOSE = &HF060& 'System command to close the corresponding child window.
		SC_HOTKEY = &HF150& 'Activates the window associated with the specified hot key value.
		SC_HSCROLL = &HF080& 'Scrolls horizontally.
		SC_KEYMENU = &HF100& 'Retrieves the window menu as a result of a keystroke.
		SC_MAXIMIZE = &HF030& 'Maximizes the specified window.
		SC_MINIMIZE = &HF020& 'Minimizes the specified window.
		SC_MOVE = &HF010& 'Moves the specified window.
		SC_MOVE2 = &HF012&
		SC_NEXTWINDOW = &HF040& 'Moves the window to the next or previous operation.
		SC_PREVWINDOW = &HF050&
		SC_RESTORE = &HF120& 'Restores the window to its normal position and size.
		SC_SIZE = &HF000& 'Sizes the corresponding child window.
		SC_VSCROLL = &HF070& 'Scrolls vertically.
		SC_TASKLIST = &HF130& 'Activates the Start menu.
	End Enum
	''' <summary>
	''' A nonzero TokenIsElevated means the token is elevated.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure TOKEN_ELEVATION
		Public TokenIsElevated As System.Int32
	End Structure
	<System.CLSCompliant(True)> _
	Public Enum TOKEN_ELEVATION_TYPE
		TokenElevationTypeDefault = 1
		TokenElevationTypeFull = 2
		TokenElevationTypeLimited = 3
	End Enum
	''' <summary>
	''' This layout holds exactly one privilege entry inline after the count, so the count has to be
	''' 1 for the native side to read it correctly.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure TOKEN_PRIVILEGES
		Public m_nPrivilegeCount As Int32
		Public m_oLUID As LUID
		Public m_nAttributes As Int32
	End Structure
	<System.CLSCompliant(True)> _
	Public Enum TrackMouseEventFlags
		TME_HOVER = &H1
		TME_LEAVE = &H2
		TME_NONCLIENT = &H10
		TME_QUERY = &H40000000
		TME_CANCEL = &H80000000
	End Enum
	<CLSCompliant(True)> _
	Public Enum TwCap As Short
		CAP_XFERCOUNT = &H1
		CAP_COMPRESSION = &H100
		CAP_PIXELTYPE = &H101
		CAP_UNITS = &H102
		CAP_XFERMECH = &H103
		CAP_DUPLEX = &H1012
		CAP_DUPLEXENABLED = &H1013
	End Enum
	''' <summary>
	''' With Flags, groups can be combined with Or, for example Control Or Image gives &amp;H3.
	''' </summary>
	<Flags()> _
	<CLSCompliant(True)> _
	Public Enum TwDG As Short
		Control = &H1
		Image = &H2
		Audio = &H4
	End Enum
	<CLSCompliant(True)> _
	Public Enum TwDX As Short
		[TWDX_NONE] = &H0
		[TWDX_1PASSDUPLEX] = &H1
		[TWDX_2PASSDUPLEX] = &H2
	End Enum

	''' <summary>
	''' Pack:=2 puts each field on a 2-byte boundary, the packing that TWAIN structures use.
	''' </summary>
	<StructLayout(LayoutKind.Sequential, Pack:=2)> _
	Public Structure TwEvent
		'HOSTPTR
		Public EventPtr As IntPtr
		Public Message As Short

	End Structure
	<StructLayout(LayoutKind.Sequential, Pack:=2)> _
	Public Structure TwIdentity
		'TwUint32
		Public Id As IntPtr
		Public Version As TwVersion
		Public ProtocolMajor As Short
		Public ProtocolMinor As Short
		Public SupportedGroups As Integer

		''' <summary>
		''' Each name marshals as a fixed 34-character inline buffer rather than a pointer, so
		''' longer text is cut short.
		''' </summary>
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=34)> _
		Public Manufacturer As String
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=34)> _
		Public ProductFamily As String
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=34)> _
		Public ProductName As String

	End Structure
	<StructLayout(LayoutKind.Sequential, Pack:=2)> _
	Public Structure TwImageInfo
		'TwFix32
		Public XResolution As Integer
		'TwFix32
		Public YResolution As Integer
		Public ImageWidth As Integer
		Public ImageLength As Integer
		Public SamplesPerPixel As Short
		'TwUint16
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
		Public BitsPerSample() As Short
		Public BitsPerPixel As Short
		Public Planar As Short
		Public PixelType As Short
		Public Compression As Short
	End Structure

	<System.CLSCompliant(True)> _
	Public Enum TwOn As Short
		Array = &H3
		[Enum] = &H4
		One = &H5
		Range = &H6
		''' <summary>
		''' -1 is used as the "don't care" value.
		''' </summary>
		DontCare = -1
	End Enum

	<StructLayout(LayoutKind.Sequential, Pack:=2)> _
	Public Structure TwPendingXfers
		Public Count As Short
		Public EOJ As Integer
	End Structure

	<StructLayout(LayoutKind.Sequential, Pack:=2)> _
	Public Structure TwStatus
		Public ConditionCode As Short
		Public Reserved As Short
	End Structure
	<StructLayout(LayoutKind.Sequential, Pack:=2)> _
	Public Structure TwUserInterface
		Public ShowUI As Short
		Public ModalUI As Short
		Public ParentHand As IntPtr
	End Structure
	<CLSCompliant(True)> _
	Public Enum TwainCommand
		[Not] = -1
		Null = 0
		TransferReady = 1
		CloseRequest = 2
		CloseOk = 3
		DeviceEvent = 4
	End Enum
	<CLSCompliant(True)> _
	Public Enum UxThemeMinButtonStates
		NORMAL = 1
		HOT = 2
		PUSHED = 3
		[DISABLED] = 4
	End Enum
	''' <summary>
	''' x and y stand in for the native POINT field, and with Pack:=4 the layout matches the native
	''' message record.
	''' </summary>
	<StructLayout(LayoutKind.Sequential, Pack:=4)> _
	Public Structure WINMSG
		Public hwnd As IntPtr
		Public message As Int32
		Public wParam As IntPtr
		Public lParam As IntPtr
		Public time As Int32
		Public x As Int32
		Public y As Int32
	End Structure
	<CLSCompliant(True)> _
	Public Enum WindowActivate
		WA_INACTIVE = 0
		WA_ACTIVE = 1
		WA_CLICKACTIVE = 2
	End Enum
	''' <summary>
	''' cbStruct must be set to the marshalled size, and each LPWStr string is passed as a pointer
	''' to a null-terminated Unicode copy.
	''' </summary>
	Public Structure structEDITBALLOONTIP
		Public cbStruct As Integer
		<MarshalAs(UnmanagedType.LPWStr)> _
		Public pszTitle As String
		<MarshalAs(UnmanagedType.LPWStr)> _
		Public pszText As String
		Public ttiIcon As Integer
	End Structure
End Namespace
