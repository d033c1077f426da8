' Stand-in for the Windows BITS service (Background Intelligent Transfer Service), the COM server
' behind the BackgroundCopyManager coclass of Misario.BITS.Interop. There is no COM here: the
' Misario.BITS wrapper falls back to CreateObject("Misario.BITS.Interop.BackgroundCopyManager"),
' and Mono's CreateObject makes the class below, which carries that name as its ProgId, from this
' DLL lying beside the program. It downloads over HTTP in the program's own process, keeps its job
' list in jobs.xml (folder: the BITS_STANDIN_DIR environment variable, else
' LocalApplicationData/BitsStandIn), and goes on with unfinished jobs when the program starts again.

<ProgId("Misario.BITS.Interop.BackgroundCopyManager")>
Public Class BackgroundCopyManagerStandIn
    Implements IBackgroundCopyManager

    Friend Const BG_E_NOT_FOUND As Integer = &H80200001
    Friend Const BG_E_INVALID_STATE As Integer = &H80200002
    Friend Const BG_E_EMPTY As Integer = &H80200003
    Friend Const BG_E_ERROR_INFORMATION_UNAVAILABLE As Integer = &H8020000F

    Public Sub CreateJob(ByVal DisplayName As String, ByVal Type As BG_JOB_TYPE, ByRef pJobId As Guid, ByRef ppJob As IBackgroundCopyJob) Implements IBackgroundCopyManager.CreateJob
        Dim j As New StandInJob(New JobData With {.Id = Guid.NewGuid(), .Type = Type, .DisplayName = DisplayName,
            .State = BG_JOB_STATE.BG_JOB_STATE_SUSPENDED, .Created = Date.Now.ToFileTimeUtc()})
        JobStore.Add(j)
        pJobId = j.Data.Id
        ppJob = j
    End Sub

    Public Sub GetJob(ByRef jobID As Guid, ByRef ppJob As IBackgroundCopyJob) Implements IBackgroundCopyManager.GetJob
        ppJob = JobStore.Find(jobID)
        If ppJob Is Nothing Then Throw New COMException("The requested job was not found.", BG_E_NOT_FOUND)
    End Sub

    Public Sub EnumJobs(ByVal dwFlags As UInteger, ByRef ppEnum As IEnumBackgroundCopyJobs) Implements IBackgroundCopyManager.EnumJobs
        ppEnum = New StandInEnum(JobStore.Snapshot())
    End Sub

End Class

''' <summary>
''' What is kept on disk for a job; times are FILETIMEs in UTC, 0 while not reached.
''' </summary>
Public Class JobData
    Public Id As Guid
    Public Type As BG_JOB_TYPE
    Public DisplayName As String
    Public Description As String
    Public State As BG_JOB_STATE
    Public Created As Long
    Public Modified As Long
    Public Completed As Long
    Public ErrorCount As Integer
    Public ErrorDescription As String
    Public Files As New List(Of FileData)
End Class

Public Class FileData
    Public RemoteName As String
    Public LocalName As String
    Public TempName As String
    Public BytesTotal As ULong = ULong.MaxValue
    Public BytesTransferred As ULong
    Public Completed As Boolean
End Class

''' <summary>
''' The jobs of this machine, shared by every manager object; Gate guards the jobs and the file.
''' </summary>
Friend Module JobStore
    Friend ReadOnly Gate As New Object
    Private _Jobs As List(Of StandInJob)
    Private ReadOnly _Serializer As New Xml.Serialization.XmlSerializer(GetType(List(Of JobData)))

    Private Function StorePath() As String
        Dim dir = Environment.GetEnvironmentVariable("BITS_STANDIN_DIR")
        If String.IsNullOrEmpty(dir) Then dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "BitsStandIn")
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, "jobs.xml")
    End Function

    ''' <summary>
    ''' Loads the list on first use and restarts the jobs that were under way.
    ''' </summary>
    Private Function Jobs() As List(Of StandInJob)
        If _Jobs Is Nothing Then
            _Jobs = New List(Of StandInJob)
            If File.Exists(StorePath()) Then
                Using s = File.OpenRead(StorePath())
                    For Each d As JobData In CType(_Serializer.Deserialize(s), List(Of JobData))
                        _Jobs.Add(New StandInJob(d))
                    Next
                End Using
            End If
            For Each j In _Jobs
                j.Reload()
            Next
        End If
        Return _Jobs
    End Function

    Friend Function Snapshot() As List(Of Object)
        SyncLock Gate
            Return Jobs().Cast(Of Object).ToList()
        End SyncLock
    End Function

    Friend Function Find(ByVal id As Guid) As StandInJob
        SyncLock Gate
            Return Jobs().FirstOrDefault(Function(j) j.Data.Id = id)
        End SyncLock
    End Function

    Friend Sub Add(ByVal j As StandInJob)
        SyncLock Gate
            Jobs().Add(j)
            Save()
        End SyncLock
    End Sub

    Friend Sub Remove(ByVal j As StandInJob)
        SyncLock Gate
            Jobs().Remove(j)
            Save()
        End SyncLock
    End Sub

    Friend Sub Save()
        SyncLock Gate
            Dim tmp = StorePath() & ".tmp"
            Using s = File.Create(tmp)
                _Serializer.Serialize(s, Jobs().Select(Function(j) j.Data).ToList())
            End Using
            If File.Exists(StorePath()) Then File.Delete(StorePath())
            File.Move(tmp, StorePath())
        End SyncLock
    End Sub
End Module

''' <summary>
''' Serves both enumerators over a fixed list taken when it was asked for.
''' </summary>
Friend Class StandInEnum
    Implements IEnumBackgroundCopyJobs, IEnumBackgroundCopyFiles

    Private ReadOnly _Items As List(Of Object)
    Private _Pos As Integer

    Public Sub New(ByVal items As List(Of Object))
        _Items = items
    End Sub

    Private Function NextItem(ByRef fetched As UInteger) As Object
        fetched = If(_Pos < _Items.Count, 1UI, 0UI)
        If fetched = 0 Then Return Nothing
        _Pos += 1
        Return _Items(_Pos - 1)
    End Function

    Public Sub NextJob(ByVal celt As UInteger, ByRef rgelt As IBackgroundCopyJob, ByRef pceltFetched As UInteger) Implements IEnumBackgroundCopyJobs.Next
        rgelt = NextItem(pceltFetched)
    End Sub

    Public Sub NextFile(ByVal celt As UInteger, ByRef rgelt As IBackgroundCopyFile, ByRef pceltFetched As UInteger) Implements IEnumBackgroundCopyFiles.Next
        rgelt = NextItem(pceltFetched)
    End Sub

    Public Sub Skip(ByVal celt As UInteger) Implements IEnumBackgroundCopyJobs.Skip
        _Pos = CInt(Math.Min(_Items.Count, _Pos + celt))
    End Sub

    Public Sub Reset() Implements IEnumBackgroundCopyJobs.Reset
        _Pos = 0
    End Sub

    Public Sub Clone(ByRef ppenum As IEnumBackgroundCopyJobs) Implements IEnumBackgroundCopyJobs.Clone
        ppenum = New StandInEnum(_Items) With {._Pos = _Pos}
    End Sub

    Public Sub GetCount(ByRef puCount As UInteger) Implements IEnumBackgroundCopyJobs.GetCount
        puCount = CUInt(_Items.Count)
    End Sub

End Class
