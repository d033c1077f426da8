Imports System.IO
Imports System.Reflection
Imports Misario.Utility.Exceptions

Namespace IO

    ''' <summary>
    ''' File, resource and Base64 helpers. Where a bReport flag is taken, a failure is handed to
    ''' ExceptionHandler when it is True and the result is False.
    ''' </summary>
    Public Class IOHelpers

        Private Shared Function Report(ByVal ex As Exception, ByVal bReport As Boolean, ByVal sPath As String) As Boolean
            If bReport Then ExceptionHandler.HandleException(ex, sPath)
            Return False
        End Function

        Public Shared Function EnsureDirectoryExists(ByVal sPath As String, ByVal bReport As Boolean) As Boolean
            Try
                Directory.CreateDirectory(sPath)
                Return True
            Catch ex As Exception
                Return Report(ex, bReport, sPath)
            End Try
        End Function

        ''' <summary>
        ''' True when the folder exists (it is created if missing) and a file can be written in it.
        ''' </summary>
        Public Shared Function EnsureDirectoryAccess(ByVal sPath As String, ByVal bReport As Boolean) As Boolean
            If Not EnsureDirectoryExists(sPath, bReport) Then Return False
            Try
                Dim sProbe As String = Path.Combine(sPath, Guid.NewGuid.ToString("N") & ".tmp")
                File.WriteAllText(sProbe, "")
                File.Delete(sProbe)
                Return True
            Catch ex As Exception
                Return Report(ex, bReport, sPath)
            End Try
        End Function

        ''' <summary>
        ''' True when the file can be opened for reading and writing, or, when it does not exist
        ''' yet, when its folder can be written to.
        ''' </summary>
        Public Shared Function EnsureFileAccess(ByVal sPath As String, ByVal bReport As Boolean) As Boolean
            Try
                If Not File.Exists(sPath) Then Return EnsureDirectoryAccess(Path.GetDirectoryName(Path.GetFullPath(sPath)), bReport)
                Using fs As New FileStream(sPath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                End Using
                Return True
            Catch ex As Exception
                Return Report(ex, bReport, sPath)
            End Try
        End Function

        Public Shared Function FileExists(ByVal sPath As String, ByVal bReport As Boolean) As Boolean
            Try
                Return File.Exists(sPath)
            Catch ex As Exception
                Return Report(ex, bReport, sPath)
            End Try
        End Function

        ''' <summary>
        ''' Removes the characters Windows does not allow in a file name.
        ''' </summary>
        Public Shared Function GetValidFileName(ByVal s As String) As String
            Dim sb As New System.Text.StringBuilder
            For Each c As Char In s
                If AscW(c) >= 32 AndAlso "\/:*?""<>|".IndexOf(c) < 0 Then sb.Append(c)
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' The manifest resource whose name ends with sName, from type's assembly or, when type is
        ''' Nothing, from this library. Nothing when there is none.
        ''' </summary>
        Public Shared Function GetResourceStream(ByVal sName As String, Optional ByVal type As Type = Nothing) As Stream
            Dim asm As [Assembly] = If(type Is Nothing, GetType(IOHelpers).Assembly, type.Assembly)
            For Each sResource As String In asm.GetManifestResourceNames
                If String.Equals(sResource, sName, StringComparison.OrdinalIgnoreCase) OrElse _
                   sResource.EndsWith("." & sName, StringComparison.OrdinalIgnoreCase) Then
                    Return asm.GetManifestResourceStream(sResource)
                End If
            Next
            Return Nothing
        End Function

        Public Shared Function GetResourceBytes(ByVal sName As String, Optional ByVal type As Type = Nothing) As Byte()
            Using s As Stream = GetResourceStream(sName, type)
                If s Is Nothing Then Return Nothing
                Using ms As New MemoryStream
                    s.CopyTo(ms)
                    Return ms.ToArray
                End Using
            End Using
        End Function

        Public Shared Function FileToString(ByVal sPath As String) As String
            Return File.ReadAllText(sPath)
        End Function

        Public Shared Sub StringToFile(ByVal sPath As String, ByVal s As String)
            File.WriteAllText(sPath, s)
        End Sub

        Public Shared Function ToBase64(ByVal bytes As Byte()) As String
            If bytes Is Nothing Then Return ""
            Return Convert.ToBase64String(bytes)
        End Function

        Public Shared Function FromBase64(ByVal s As String) As Byte()
            If String.IsNullOrEmpty(s) Then Return Nothing
            Return Convert.FromBase64String(s)
        End Function

    End Class

End Namespace
