Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

Imports Misario.BITS


#Region "Interop Enums"

#End Region

#Region "Interop Interfaces"

''' <summary>
''' Methods must stay in the native vtable order; reordering them would call the wrong entry.
''' </summary>
<ComImport()>
<Guid("1AF4F612-3B71-466F-8F58-7B6F73AC57AD")>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IEnumBackgroundCopyJobs

    ''' <summary>
    ''' Without PreserveSig, a failing HRESULT throws. The end of the list returns normally with
    ''' pceltFetched below celt. rgelt holds one job, so pass 1 for celt.
    ''' </summary>
    Sub [Next](
        <MarshalAs(UnmanagedType.U4)> ByVal celt As UInt32,
        <MarshalAs(UnmanagedType.Interface)> ByRef rgelt As IBackgroundCopyJob,
        <[In](), Out(), MarshalAs(UnmanagedType.U4)> ByRef pceltFetched As UInt32)

    Sub Skip( _
        <MarshalAs(UnmanagedType.U4)> ByVal celt As UInt32)

    Sub Reset()

    Sub Clone(
        <MarshalAs(UnmanagedType.Interface)> ByRef ppenum As IEnumBackgroundCopyJobs)

    Sub GetCount(
        <[In](), Out(), MarshalAs(UnmanagedType.U4)> ByRef puCount As UInt32)

End Interface

#End Region

#Region "Interop Structs"

<StructLayout(LayoutKind.Sequential, pack:=8)>
Public Structure _BG_JOB_PROGRESS
    Public BytesTotal As UInt64
    Public BytesTransferred As UInt64
    <MarshalAs(UnmanagedType.U4)>
    Public FilesTotal As UInt32
    <MarshalAs(UnmanagedType.U4)>
    Public FilesTransferred As UInt32
End Structure

''' <summary>
''' Counts 100-nanosecond ticks since 1601 UTC, split into halves: (high &lt;&lt; 32) Or low, so
''' high 1 and low 0 gives 4294967296.
''' </summary>
<StructLayout(LayoutKind.Sequential, pack:=4)>
Public Structure _FILETIME
    <MarshalAs(UnmanagedType.U4)>
    Public dwLowDateTime As UInt32
    <MarshalAs(UnmanagedType.U4)>
    Public dwHighDateTime As UInt32
End Structure

<StructLayout(LayoutKind.Sequential, pack:=4)>
Public Structure _BG_JOB_TIMES
    Public CreationTime As _FILETIME
    Public ModificationTime As _FILETIME
    Public TransferCompletionTime As _FILETIME
End Structure

<StructLayout(LayoutKind.Sequential, pack:=4)>
Public Structure _BG_FILE_INFO
    <MarshalAs(UnmanagedType.LPWStr)>
    Public RemoteName As String
    <MarshalAs(UnmanagedType.LPWStr)>
    Public LocalName As String
End Structure

''' <summary>
''' Pack 8 pads the 20 bytes of fields to 24, the native size.
''' </summary>
<StructLayout(LayoutKind.Sequential, pack:=8)>
Public Structure _BG_FILE_PROGRESS
    Public BytesTotal As UInt64
    Public BytesTransferred As UInt64
    ''' <summary>
    ''' Win32 BOOL, so any nonzero value means the file is done.
    ''' </summary>
    Public Completed As Int32
End Structure

<StructLayout(LayoutKind.Sequential, pack:=8)>
Public Structure _BG_JOB_REPLY_PROGRESS
    Public BytesTotal As UInt64
    Public BytesTransferred As UInt64
End Structure

#End Region
