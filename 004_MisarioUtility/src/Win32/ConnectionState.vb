Namespace Win32

	''' <summary>
	''' ConnectionState Enumeration
	''' </summary>
	<Flags(), CLSCompliant(True)> _
    Public Enum ConnectionState
        ''' <summary>
        ''' Bit flags as returned by InternetGetConnectedState; test each with And, e.g. &amp;H6
        ''' means LAN and proxy together.
        ''' </summary>
        INTERNET_CONNECTION_MODEM = &H1 'The local system uses a modem to connect to the Internet. 
        INTERNET_CONNECTION_LAN = &H2 'The local system uses a local area network to connect to the Internet. 
        INTERNET_CONNECTION_PROXY = &H4 'The local system uses a proxy server to connect to the Internet. 
        INTERNET_RAS_INSTALLED = &H10 'The local system has RAS installed. 
        INTERNET_CONNECTION_OFFLINE = &H20 'The local system is in offline mode. 
        INTERNET_CONNECTION_CONFIGURED = &H40 'The local system has a valid connection to the Internet, but it might or might not be currently connected. 
    End Enum

End Namespace
