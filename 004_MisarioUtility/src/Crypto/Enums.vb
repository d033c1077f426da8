' Declares enumerations that select a hash algorithm or a symmetric cipher. Members take values in
' declaration order, so CRC32 and DES are both 0.
Imports System.Runtime.InteropServices

Namespace Crypto

    ''' <summary>
    ''' HashProvider Enumeration
    ''' </summary>
    <CLSCompliant(True)> _
    Public Enum enumHashProvider
        CRC32
        SHA1
        SHA256
        SHA384
        SHA512
        MD5
    End Enum

    ''' <summary>
    ''' SymmetricProvider Enumeration
    ''' </summary>
    <CLSCompliant(True)> _
    Public Enum enumSymmetricProvider
        DES
        RC2
        Rijndael
        TripleDES
    End Enum

End Namespace
