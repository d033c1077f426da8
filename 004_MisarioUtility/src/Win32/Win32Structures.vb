Imports System.Runtime.InteropServices

Namespace Win32

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure LUID
        Public LowPart As UInt32
        Public HighPart As Int32
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure ICONINFO
        Public fIcon As Boolean
        Public xHotspot As Int32
        Public yHotspot As Int32
        Public hbmMask As IntPtr
        Public hbmColor As IntPtr
    End Structure

    Public Enum WTS_INFO_CLASS
        WTSClientName = 10
    End Enum

    Public Enum TOKEN_INFORMATION_CLASS
        TokenElevationType = 18
        TokenElevation = 20
    End Enum

    <StructLayout(LayoutKind.Sequential, Pack:=2, CharSet:=CharSet.Ansi)> _
    Public Structure TwVersion
        Public MajorNum As Short
        Public MinorNum As Short
        Public Language As Short
        Public Country As Short
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=34)> _
        Public Info As String
    End Structure

End Namespace
