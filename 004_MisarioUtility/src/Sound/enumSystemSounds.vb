' Names system sound events. The last five members alias earlier ones, so Information and Asterisk
' both equal SystemAsterisk, which is 0.
Imports System.Runtime.InteropServices

Namespace Sound

	''' <summary>
	''' SystemSounds Enumeration
	''' </summary>
	<CLSCompliant(True)> _
	Public Enum enumSystemSounds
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
		Asterisk = SystemAsterisk
		Information = SystemAsterisk
		Exclamation = SystemExclamation
		Critical = SystemHand
		Question = SystemQuestion
	End Enum

End Namespace
