Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

Imports Misario.BITS


#Region "Interop Enums"

''' <summary>
''' Declares the COM types for Windows BITS, the Background Intelligent Transfer Service, so .NET
''' code can drive background downloads. A new BackgroundCopyManager is cast to
''' IBackgroundCopyManager, and CreateJob or GetJob returns an IBackgroundCopyJob. Files are added
''' to that job, and the job's state, progress and errors are read back through the enums and
''' structures here. Job and file lists are walked through the enumerator interfaces one element per
''' Next call. None of the methods sets PreserveSig, so any failing HRESULT surfaces as an exception
''' rather than a return value.
''' </summary>
Public Enum BG_JOB_STATE
    BG_JOB_STATE_QUEUED = 0
    BG_JOB_STATE_CONNECTING = 1
    BG_JOB_STATE_TRANSFERRING = 2
    BG_JOB_STATE_SUSPENDED = 3
    BG_JOB_STATE_ERROR = 4
    BG_JOB_STATE_TRANSIENT_ERROR = 5
    BG_JOB_STATE_TRANSFERRED = 6
    BG_JOB_STATE_ACKNOWLEDGED = 7
    BG_JOB_STATE_CANCELLED = 8
End Enum

''' <summary>
''' Download is the only job type listed here, so CreateJob can only create download jobs through
''' these types.
''' </summary>
Public Enum BG_JOB_TYPE
    BG_JOB_TYPE_DOWNLOAD = 0
End Enum

''' <summary>
''' A lower number means a higher priority, so Foreground (0) ranks above Low (3).
''' </summary>
Public Enum BG_JOB_PRIORITY
    BG_JOB_PRIORITY_FOREGROUND = 0
    BG_JOB_PRIORITY_HIGH = 1
    BG_JOB_PRIORITY_NORMAL = 2
    BG_JOB_PRIORITY_LOW = 3
End Enum

''' <summary>
''' Returned by IBackgroundCopyError.GetError to say which component the failure came from; Local
''' file versus Remote file separates disk problems from server problems.
''' </summary>
Public Enum BG_ERROR_CONTEXT
    BG_ERROR_CONTEXT_NONE = 0
    BG_ERROR_CONTEXT_UNKNOWN = 1
    BG_ERROR_CONTEXT_GENERAL_QUEUE_MANAGER = 2
    BG_ERROR_CONTEXT_QUEUE_MANAGER_NOTIFICATION = 3
    BG_ERROR_CONTEXT_LOCAL_FILE = 4
    BG_ERROR_CONTEXT_REMOTE_FILE = 5
    BG_ERROR_CONTEXT_GENERAL_TRANSPORT = 6
    BG_ERROR_CONTEXT_REMOTE_APPLICATION = 7
End Enum

#End Region

#Region "Interop Interfaces"

''' <summary>
''' The BITS service's coclass; on Windows, creating it starts a session with the service.
''' </summary>
<ComImport()>
<Guid("4991D34B-80A1-4291-83B6-3328366B9097")>
Public Class BackgroundCopyManager
End Class

''' <summary>
''' Each method here and in the other interfaces is reached by its position in the native vtable, so
''' the declaration order must stay exactly as it is.
''' </summary>
<ComImport()>
<Guid("5CE34C0D-0DC9-4C1F-897C-DAA1B78CEE7C")>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IBackgroundCopyManager

    ''' <summary>
    ''' Both the new job's Guid and its interface come back through the ByRef parameters; keep the
    ''' Guid if the job must be found again later with GetJob.
    ''' </summary>
    Sub CreateJob(
        <MarshalAs(UnmanagedType.LPWStr)> ByVal DisplayName As String,
        ByVal Type As BG_JOB_TYPE,
        ByRef pJobId As Guid,
        <MarshalAs(UnmanagedType.Interface)> ByRef ppJob As IBackgroundCopyJob)

    Sub GetJob(
        ByRef jobID As Guid,
        <MarshalAs(UnmanagedType.Interface)> ByRef ppJob As IBackgroundCopyJob)

    ''' <summary>
    ''' dwFlags is passed to the service unchanged, and the enumerator returned in ppEnum yields the
    ''' jobs one at a time through Next.
    ''' </summary>
    Sub EnumJobs(
        <MarshalAs(UnmanagedType.U4)> ByVal dwFlags As UInt32,
        <MarshalAs(UnmanagedType.Interface)> ByRef ppEnum As IEnumBackgroundCopyJobs)

End Interface

<ComImport()>
<Guid("37668D37-507E-4160-9316-26306D150B12")>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IBackgroundCopyJob

    ''' <summary>
    ''' SizeParamIndex 0 ties the array to cFileCount, so the count passed must equal the length of
    ''' pFileSet.
    ''' </summary>
    Sub AddFileSet(
        <MarshalAs(UnmanagedType.U4)> ByVal cFileCount As UInt32,
        <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> ByVal pFileSet() As _BG_FILE_INFO)

    Sub AddFile(
        <MarshalAs(UnmanagedType.LPWStr)> ByVal RemoteUrl As String,
        <MarshalAs(UnmanagedType.LPWStr)> ByVal LocalName As String)

    Sub EnumFiles(
        <MarshalAs(UnmanagedType.Interface)> ByRef pEnum As IEnumBackgroundCopyFiles)

    Sub Suspend()

    ''' <summary>
    ''' BITS creates a job suspended, so nothing transfers until Resume is called after the files
    ''' are added.
    ''' </summary>
    Sub [Resume]()

    Sub Cancel()

    ''' <summary>
    ''' Call this once GetState reports Transferred; it makes the downloaded files available under
    ''' their local names.
    ''' </summary>
    Sub Complete()

    Sub GetId(ByRef pVal As Guid)

    Sub [GetType](ByRef pVal As BG_JOB_TYPE)

    Sub GetProgress(ByRef pVal As _BG_JOB_PROGRESS)

    Sub GetTimes(ByRef pVal As _BG_JOB_TIMES)

    ''' <summary>
    ''' Transferred means Complete is due, while Error means GetError can explain the failure.
    ''' </summary>
    Sub GetState(ByRef pVal As BG_JOB_STATE)

    Sub GetError(
        <MarshalAs(UnmanagedType.Interface)> ByRef ppError As IBackgroundCopyError)

    Sub GetOwner(
        <MarshalAs(UnmanagedType.LPWStr)> ByRef pVal As String)

    Sub SetDisplayName(
        <MarshalAs(UnmanagedType.LPWStr)> ByVal Val As String)

    Sub GetDisplayName(
        <MarshalAs(UnmanagedType.LPWStr)> ByRef pVal As String)

    Sub SetDescription(
        <MarshalAs(UnmanagedType.LPWStr)> ByVal Val As String)

    Sub GetDescription(
        <MarshalAs(UnmanagedType.LPWStr)> ByRef pVal As String)

    Sub SetPriority(ByVal Val As BG_JOB_PRIORITY)

    Sub GetPriority(ByRef pVal As BG_JOB_PRIORITY)

    Sub SetNotifyFlags(
        <MarshalAs(UnmanagedType.U4)> ByVal Val As UInt32)

    Sub GetNotifyFlags(
        <MarshalAs(UnmanagedType.U4)> ByRef pVal As UInt32)

    ''' <summary>
    ''' The object is marshaled as a bare IUnknown, and the service queries it for the callback
    ''' interface it needs.
    ''' </summary>
    Sub SetNotifyInterface(
        <MarshalAs(UnmanagedType.IUnknown)> ByVal Val As Object)

    Sub GetNotifyInterface(
        <MarshalAs(UnmanagedType.IUnknown)> ByRef pVal As Object)

    ''' <summary>
    ''' Both the retry delay and the no-progress timeout are counted in seconds.
    ''' </summary>
    Sub SetMinimumRetryDelay(
        <MarshalAs(UnmanagedType.U4)> ByVal Seconds As UInt32)

    Sub GetMinimumRetryDelay(
        <MarshalAs(UnmanagedType.U4)> ByRef Seconds As UInt32)

    Sub SetNoProgressTimeout(
        <MarshalAs(UnmanagedType.U4)> ByVal Seconds As UInt32)

    Sub GetNoProgressTimeout(
        <MarshalAs(UnmanagedType.U4)> ByRef Seconds As UInt32)

    Sub GetErrorCount(
        <MarshalAs(UnmanagedType.U4)> ByRef Errors As UInt32)

End Interface

<ComImport()>
<Guid("CA51E165-C365-424C-8D41-24AAA4FF3C40")>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IEnumBackgroundCopyFiles

    ''' <summary>
    ''' As IEnumBackgroundCopyJobs.Next: pass 1 for celt; the end of the list sets pceltFetched to 0.
    ''' </summary>
    Sub [Next](
        <MarshalAs(UnmanagedType.U4)> ByVal celt As UInt32,
        <MarshalAs(UnmanagedType.Interface)> ByRef rgelt As IBackgroundCopyFile,
        <[In](), Out(), MarshalAs(UnmanagedType.U4)> ByRef pceltFetched As UInt32)

End Interface

<ComImport()>
<Guid("01B7BD23-FB88-4A77-8490-5891D3E4653A")>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IBackgroundCopyFile

    Sub GetRemoteName(
        <MarshalAs(UnmanagedType.LPWStr)> ByRef pVal As String)

    Sub GetLocalName(
        <MarshalAs(UnmanagedType.LPWStr)> ByRef pVal As String)

    Sub GetProgress(ByRef pVal As _BG_FILE_PROGRESS)

End Interface

<ComImport()>
<Guid("19C613A0-FCB8-4F28-81AE-897C3D078F81")>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IBackgroundCopyError

    ''' <summary>
    ''' The Error marshaling returns the raw HRESULT as an Int32 instead of throwing it, so a code
    ''' such as a negative value can be inspected directly.
    ''' </summary>
    Sub GetError(
        ByRef pContext As BG_ERROR_CONTEXT,
        <MarshalAs(UnmanagedType.Error)> ByRef pCode As Int32)

    Sub GetFile(
        <MarshalAs(UnmanagedType.Interface)> ByRef pVal As IBackgroundCopyFile)

    ''' <summary>
    ''' LanguageId is a LANGID; the text comes back in that language where the service has it.
    ''' </summary>
    Sub GetErrorDescription(
        <MarshalAs(UnmanagedType.U4)> ByVal LanguageId As UInt32,
        <MarshalAs(UnmanagedType.LPWStr)> ByRef pErrorDescription As String)

End Interface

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

''' <summary>
''' The two UInt64 fields take 16 bytes and the two UInt32 fields take 8, giving 24 bytes with no
''' padding.
''' </summary>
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

''' <summary>
''' Holds three consecutive _FILETIME values of 8 bytes each, 24 bytes in all, filled by
''' IBackgroundCopyJob.GetTimes.
''' </summary>
<StructLayout(LayoutKind.Sequential, pack:=4)>
Public Structure _BG_JOB_TIMES
    Public CreationTime As _FILETIME
    Public ModificationTime As _FILETIME
    Public TransferCompletionTime As _FILETIME
End Structure

''' <summary>
''' Each string is marshaled as a pointer to a UTF-16 string; AddFileSet sends an array of these
''' pairs in a single call.
''' </summary>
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

''' <summary>
''' With pack 8, the two UInt64 counters give a 16-byte structure.
''' </summary>
<StructLayout(LayoutKind.Sequential, pack:=8)>
Public Structure _BG_JOB_REPLY_PROGRESS
    Public BytesTotal As UInt64
    Public BytesTransferred As UInt64
End Structure

#End Region
