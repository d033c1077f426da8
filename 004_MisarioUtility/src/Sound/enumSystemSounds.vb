Imports System.Runtime.InteropServices

Namespace Sound

	''' <summary>
	''' SystemSounds Enumeration
	''' </summary>
	<CLSCompliant(True)> _
	Public Enum enumSystemSounds
		''' <summary>
		''' Values count up from 0 in declared order; reordering changes them.
		''' </summary>
		SystemAsterisk
		SystemExclamation
		SystemHand
		SystemQuestion
		SystemStart
		SystemExit
		SystemNotification
		NewMailNotification
		WindowsLogoff
		WindowsLogon
		DefaultBeep
	End Enum

End Namespace
