''' <summary>
''' Downloads through the Misario.BITS wrapper, served here by the BITS stand-in, from a server of
''' the test on 127.0.0.1.
''' </summary>
Public Class BitsDownloadTests
    Implements IDisposable

    Private Shared ReadOnly _StoreDir As String = Path.Combine(Path.GetTempPath(), "bits-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "bits-dl-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _Server As New TestServer()
    Private ReadOnly _Manager As Misario.BITS.BITSManager

    Shared Sub New()
        ' The stand-in reads its job list from here the first time a manager is made.
        Environment.SetEnvironmentVariable("BITS_STANDIN_DIR", _StoreDir)
    End Sub

    Public Sub New()
        Directory.CreateDirectory(_Dir)
        _Manager = New Misario.BITS.BITSManager()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Server.Dispose()
        Directory.Delete(_Dir, True)
    End Sub

    Private Function TempFiles() As String()
        Return Directory.GetFiles(_Dir, "*.tmp")
    End Function

    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline = Date.Now.AddSeconds(20)
        Do Until condition()
            If Date.Now > deadline Then Throw New TimeoutException()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Private Function StartJob(ByVal ParamArray names() As String) As Misario.BITS.IJob
        Dim job = _Manager.CreateJob("Misario test", "files " & String.Join(",", names))
        For Each n In names
            job.AddFile(_Server.Url & n, Path.Combine(_Dir, n))
        Next
        job.ResumeJob()
        Return job
    End Function

    Private Function IsListed(ByVal job As Misario.BITS.IJob) As Boolean
        For Each j In _Manager.GetListofJobs(Misario.BITS.JobType.Download)
            If j.ID = job.ID Then Return True
        Next
        Return False
    End Function

    <Fact>
    Public Sub TwoFilesArriveUnderTheirNamesOnlyOnComplete()
        Dim job = StartJob("a.bin", "b.bin")
        WaitFor(Function() job.State = Misario.BITS.JobState.BG_JOB_STATE_TRANSFERRED)

        Assert.True(IsListed(job))
        Assert.Equal(CULng(_Server.Content.Length * 2), job.Progress.BytesTransferred)
        Assert.All(job.Files(), Sub(f) Assert.Equal(CULng(_Server.Content.Length), f.Progress.BytesTransferred))
        Assert.False(File.Exists(Path.Combine(_Dir, "a.bin")))
        Assert.Equal(2, TempFiles().Length)
        Assert.True(job.TransferCompletionTime > job.CreationTime.AddSeconds(-1))

        job.Complete()

        Assert.Equal(_Server.Content, File.ReadAllBytes(Path.Combine(_Dir, "a.bin")))
        Assert.Equal(_Server.Content, File.ReadAllBytes(Path.Combine(_Dir, "b.bin")))
        Assert.Empty(TempFiles())
        Assert.False(IsListed(job))
        Assert.ThrowsAny(Of Exception)(Function() _Manager.GetJob(job.ID))
    End Sub

    <Fact>
    Public Sub CancelRemovesTheTemporaryFiles()
        Dim job = StartJob("slow.bin")
        WaitFor(Function() job.State = Misario.BITS.JobState.Transferring AndAlso job.Progress.BytesTransferred > 0)
        Assert.Single(TempFiles())

        job.Cancel()

        Assert.Empty(Directory.GetFiles(_Dir))
        Assert.False(IsListed(job))
    End Sub

    <Fact>
    Public Sub SuspendedJobResumesWhereItStopped()
        Dim job = StartJob("slow.bin")
        WaitFor(Function() job.Progress.BytesTransferred > 0)

        job.Suspend()
        Assert.Equal(Misario.BITS.JobState.BG_JOB_STATE_SUSPENDED, job.State)
        Dim kept = job.Progress.BytesTransferred
        Threading.Thread.Sleep(300)
        Assert.Equal(kept, job.Progress.BytesTransferred)

        job.ResumeJob()
        WaitFor(Function() job.State = Misario.BITS.JobState.BG_JOB_STATE_TRANSFERRED)
        job.Complete()

        Assert.Equal(_Server.Content, File.ReadAllBytes(Path.Combine(_Dir, "slow.bin")))
        Assert.Equal("bytes=" & kept & "-", _Server.LastRange)
    End Sub

    <Fact>
    Public Sub UnreachableServerEndsInErrorWithADescription()
        Dim job = _Manager.CreateJob("Misario test", "unreachable")
        job.AddFile("http://127.0.0.1:" & TestServer.FreePort() & "/a.bin", Path.Combine(_Dir, "a.bin"))
        job.ResumeJob()

        WaitFor(Function() job.State = Misario.BITS.JobState.BG_JOB_STATE_ERROR)

        Assert.Equal(1, job.ErrorCount)
        Assert.Contains("127.0.0.1", job.GetError().Description)
        job.Cancel()
    End Sub

End Class

''' <summary>
''' Serves the same content under any name; names starting with "slow" send the first half and
''' then hold the rest until the server is disposed, and a Range request gets the remainder.
''' </summary>
Friend Class TestServer
    Implements IDisposable

    Public ReadOnly Content(299999) As Byte
    Public ReadOnly Url As String
    Public LastRange As String
    Private ReadOnly _Listener As New Net.HttpListener()
    Private ReadOnly _Hold As New Threading.ManualResetEvent(False)

    Public Shared Function FreePort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    Public Sub New()
        For i = 0 To Content.Length - 1
            Content(i) = CByte(i Mod 251)
        Next
        Url = "http://127.0.0.1:" & FreePort() & "/"
        _Listener.Prefixes.Add(Url)
        _Listener.Start()
        _Listener.BeginGetContext(AddressOf Serve, Nothing)
    End Sub

    Private Sub Serve(ByVal ar As IAsyncResult)
        Dim c As Net.HttpListenerContext
        Try
            c = _Listener.EndGetContext(ar)
            _Listener.BeginGetContext(AddressOf Serve, Nothing)
        Catch
            Return
        End Try
        Try
            Dim range = c.Request.Headers("Range")
            Dim from = 0
            If range IsNot Nothing Then
                LastRange = range
                from = CInt(range.Substring(6).TrimEnd("-"c))
                c.Response.StatusCode = 206
            End If
            c.Response.ContentLength64 = Content.Length - from
            Dim out = c.Response.OutputStream
            If range Is Nothing AndAlso c.Request.Url.AbsolutePath.StartsWith("/slow") Then
                out.Write(Content, 0, 1000)
                out.Flush()
                _Hold.WaitOne()
                out.Write(Content, 1000, Content.Length - 1000)
            Else
                out.Write(Content, from, Content.Length - from)
            End If
            c.Response.Close()
        Catch
            ' The client went away, as on Suspend or Cancel.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Hold.Set()
        _Listener.Close()
    End Sub
End Class
