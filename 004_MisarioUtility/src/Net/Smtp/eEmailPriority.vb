Imports System.Runtime.InteropServices

Namespace Net.Smtp

	''' <summary>
	''' Priority for outgoing email messages.
	''' </summary>
	<CLSCompliant(True)> _
	Public Enum eEmailPriority
		''' <summary>
		''' Normal is 0, Low 1, High 2; the numbers do not rank urgency.
		''' </summary>
		Normal
		Low
		High
	End Enum

End Namespace
