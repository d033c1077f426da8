Imports System.Runtime.InteropServices

Namespace Net.Smtp

	''' <summary>
	''' Email authentication methods for smtp
	''' </summary>
	<CLSCompliant(True)> _
	Public Enum eAuthMethod
		''' <summary>
		''' Windows User/Password in cleirtext
		''' </summary>
		Basic
		''' <summary>
		''' NTLM sends Windows credentials without a cleartext password.
		''' </summary>
		NTLM
		Digest
		''' <summary>
		''' Windows user/password (kerberos)
		''' </summary>
		Kerberos
		''' <summary>
		''' Negotiate lets client and server choose Kerberos or NTLM.
		''' </summary>
		Negotiate
	End Enum

End Namespace
