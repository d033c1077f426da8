' Turns a local or mapped path into its UNC form. The object is built only through the shared
' GetUNCPath, GetUNCFile and GetUNCDir functions. The constructor calls GetUniversalName, which
' calls WNetGetUniversalName twice: once to learn the buffer size, then to fill a
' REMOTE_NAME_INFO. For a drive with no network connection, it builds an administrative-share name
' from the computer name instead. When resolution fails, Path and UNCName fall back to the
' original path and the exception is passed to ExceptionHandler rather than thrown. The
' constructor then fills File or Directory, and Dispose only drops those two references.
Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Misario.Utility.Exceptions

Namespace Net
    Public NotInheritable Class UNCPath
        Implements IDisposable

        Private Const UNIVERSAL_NAME_INFO_LEVEL As Integer = 1
        ''' <summary>
        ''' Level 2 asks the API for REMOTE_NAME_INFO, the layout that the _REMOTE_NAME_INFO
        ''' structure mirrors.
        ''' </summary>
        Private Const REMOTE_NAME_INFO_LEVEL As Integer = 2
        Private Const NO_ERROR As Integer = 0
        ''' <summary>
        ''' Win32 code for a buffer that is too small. The first API call is expected to return it,
        ''' along with the size it needs.
        ''' </summary>
        Private Const ERROR_MORE_DATA As Integer = 234
        ''' <summary>
        ''' Win32 code meaning the path is not on a network connection. GetUniversalName treats it
        ''' as a local path, not as a failure.
        ''' </summary>
        Private Const ERROR_NOT_CONNECTED As Integer = 2250

        ''' <summary>
        ''' Placeholders are the computer name, the drive letter and the path below the root. For
        ''' example, C:\Data\a.txt on computer PC1 becomes \\PC1\C$\Data\a.txt.
        ''' </summary>
        Private Const UNCFMT As String = "\\{0}\{1}$\{2}"

        ''' <summary>
        ''' _error keeps the last API result. It stays at 2250 for local paths, which is why both
        ''' LastError = 0 and IsLocal are checked later.
        ''' </summary>
        Private _origpath As String = "", _local As Boolean = False, _error As Integer = 0
        Private _fi As FileInfo = Nothing, _di As DirectoryInfo = Nothing
        Private _isfile As Boolean = False

        Private disposedValue As Boolean = False        ' To detect redundant calls

#Region " Enums "

        ''' <summary>
        ''' The field order must match the native structure: three string pointers. GetUniversalName
        ''' reads them before its Finally block frees the buffer they live in.
        ''' </summary>
        Private Structure _REMOTE_NAME_INFO
            Dim lpUniversalName As IntPtr
            Dim lpConnectionName As IntPtr
            Dim lpRemainingPath As IntPtr
        End Structure

#End Region

#Region " External Calls "

        ''' <summary>
        ''' CharSet.Unicode makes the wide-character form of the function run. The level, the size
        ''' and the return value are marshalled as unsigned 32-bit values.
        ''' </summary>
        <DllImport("mpr.dll", EntryPoint:="WNetGetUniversalName", CharSet:=CharSet.Unicode)> _
        Private Shared Function WNetGetUniversalName(ByVal lpLocalPath As String, <MarshalAs(UnmanagedType.U4)> ByVal dwInfoLevel As Integer, ByVal lpBuffer As IntPtr, <MarshalAs(UnmanagedType.U4)> ByRef lpBufferSize As Integer) As <MarshalAs(UnmanagedType.U4)> Integer
        End Function

#End Region

        Private Sub New(ByVal Path As String)
            Me._origpath = Path
            Try
                ' try to convert the input into a UNC Path
                Me.GetUniversalName()
            Catch ex As Exception
                ' return the original path as the UNC path
                Me._path = Me._origpath
                ' In this fallback, _connect stays Nothing and LastError keeps whatever code the
                ' failing call stored.
                Me._unc = Me._path
                ExceptionHandler.HandleException(ex)
            End Try
            ' File and Directory are set when LastError is 0 or the path is on a local drive. For
            ' any other code both stay Nothing, and GetUNCFile and
            ' GetUNCDir return Nothing.
            If Me.LastError = 0 OrElse Me.IsLocal Then
                ' The existence check uses the original path, while FileInfo and DirectoryInfo are
                ' built from the UNC name. A path that does not exist as a file is treated as a
                ' directory.
                Me._isfile = System.IO.File.Exists(Path)
                If Me._isfile Then
                    Me._fi = New FileInfo(Me._unc)
                    ' For a file, Directory is its containing folder, not Nothing.
                    Me._di = Me._fi.Directory
                Else
                    Me._di = New DirectoryInfo(Me._unc)
                End If
            End If
        End Sub

        Public Shared Function GetUNCFile(ByVal filepath As String) As FileInfo
            Return GetUNCPath(filepath).File
        End Function

        Public Shared Function GetUNCDir(ByVal filepath As String) As DirectoryInfo
            Return GetUNCPath(filepath).Directory
        End Function

        Public Shared Function GetUNCPath(ByVal FilePath As String, ByRef UNC As UNCPath) As Boolean
            UNC = GetUNCPath(FilePath)
            ' True only for a clean API result. A local path gets a built UNCName but has
            ' LastError 2250, so this overload returns False for it.
            Return UNC Is Nothing = False AndAlso UNC.LastError = 0
        End Function

        Public Shared Function GetUNCPath(ByVal FilePath As String) As UNCPath
            ' Each call builds a new instance and queries the network API again. Results are not
            ' cached.
            Return New UNCPath(FilePath)
        End Function

#Region " Properties "

        Public ReadOnly Property UNCName() As String
            Get
                Return Me._unc
            End Get
        End Property
        Private _unc As String
        Public ReadOnly Property Connection() As String
            Get
                Return Me._connect
            End Get
        End Property
        Private _connect As String
        Public ReadOnly Property Path() As String
            Get
                Return Me._path
            End Get
        End Property
        Private _path As String
        Public ReadOnly Property OriginalPath() As String
            Get
                Return Me._origpath
            End Get
        End Property

        Public ReadOnly Property IsLocal() As Boolean
            Get
                Return Me._local
            End Get
        End Property

        Public ReadOnly Property LastError() As Integer
            Get
                Return Me._error
            End Get
        End Property

        Public ReadOnly Property IsFile() As Boolean
            Get
                Return Me._isfile
            End Get
        End Property

        Public ReadOnly Property File() As FileInfo
            Get
                Return Me._fi
            End Get
        End Property

        Public ReadOnly Property Directory() As DirectoryInfo
            Get
                Return Me._di
            End Get
        End Property

#End Region

#Region " Private Functions "

        Private Sub GetUniversalName()
            Dim buff As IntPtr = IntPtr.Zero
            Try
                Dim size As Integer = 0
                ' The first call passes a size of 0 so that the API only reports, in size, how
                ' many bytes it needs. A remote path then comes back with ERROR_MORE_DATA.
                Me._error = UNCPath.WNetGetUniversalName(Me._origpath, REMOTE_NAME_INFO_LEVEL, CType(IntPtr.Size, IntPtr), size)
                Me._local = (Me._error = ERROR_NOT_CONNECTED)
                If Me._local Then ' form the unc name from the local computer name
                    Me._connect = System.IO.Path.GetPathRoot(Me._origpath)
                    Me._path = Me._origpath.Substring(Me._connect.Length)
                    ' With the C:\Data\a.txt example: _connect is "C:\", _path is "Data\a.txt",
                    ' and Chars(0) supplies the "C" for the share name.
                    Me._unc = String.Format(UNCPath.UNCFMT, My.Computer.Name, Me._connect.Chars(0), Me._path)
                Else
                    If Me._error = ERROR_MORE_DATA Then ' call it with the actual pointer
                        buff = Marshal.AllocCoTaskMem(size)
                        ' The second call uses a buffer of the reported size, so a result other
                        ' than NO_ERROR here is a real failure.
                        Me._error = UNCPath.WNetGetUniversalName(Me._origpath, REMOTE_NAME_INFO_LEVEL, buff, size)
                        If Me._error = NO_ERROR Then
                            Dim ni As _REMOTE_NAME_INFO = DirectCast(Marshal.PtrToStructure(buff, GetType(_REMOTE_NAME_INFO)), _REMOTE_NAME_INFO)
                            Me._connect = Marshal.PtrToStringAuto(ni.lpConnectionName)
                            Me._path = Marshal.PtrToStringAuto(ni.lpRemainingPath)
                            Me._unc = Marshal.PtrToStringAuto(ni.lpUniversalName)
                        Else
                            Throw New Win32Exception(Me._error)
                        End If
                    Else
                        ' Any code other than 234 or 2250 from the first call is raised here, and
                        ' the constructor's Catch handles it.
                        Throw New Win32Exception(Me._error)
                    End If
                End If
            Finally
                ' Runs on every path. It is also called when buff is still IntPtr.Zero, which
                ' FreeCoTaskMem ignores.
                Marshal.FreeCoTaskMem(buff)
            End Try
        End Sub

#End Region

#Region " IDisposable Support "

        ' IDisposable
        Private Sub Dispose(ByVal disposing As Boolean)
            ' Only the FileInfo and DirectoryInfo references are cleared. The native buffer was
            ' already freed in GetUniversalName.
            If Not Me.disposedValue Then
                Me._fi = Nothing
                Me._di = Nothing
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable
        ' pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing
            ' As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class
End Namespace
