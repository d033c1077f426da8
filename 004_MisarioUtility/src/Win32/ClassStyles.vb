' Lists window class style bits that are meant to be combined with Or.
Namespace Win32

	''' <summary>
	''' ClassStyles Enumeration
	''' </summary>
	<CLSCompliant(True)> _
    Public Enum ClassStyles
        CS_BYTEALIGNCLIENT = &H1000
        CS_BYTEALIGNWINDOW = &H2000
        CS_DROPSHADOW = &H20000
        CS_CLASSDC = &H40
        CS_DBLCLKS = &H8
        CS_HREDRAW = &H2
        ''' <summary>
        ''' CS_INSERTCHAR shares &amp;H2000 with CS_BYTEALIGNWINDOW, and CS_PUBLICCLASS shares
        ''' &amp;H4000 with CS_NOMOVECARET, so these pairs cannot be told apart by value.
        ''' </summary>
        CS_INSERTCHAR = &H2000
        CS_KEYCVTWINDOW = &H4
        CS_NOCLOSE = &H200
        CS_NOKEYCVT = &H100
        CS_NOMOVECARET = &H4000
        CS_OWNDC = &H20
        CS_PARENTDC = &H80
        CS_PUBLICCLASS = &H4000
        CS_SAVEBITS = &H800
        CS_VREDRAW = &H1
    End Enum

End Namespace
