' Stand-in for a job of the Windows BITS service (see BackgroundCopyManager.vb): each file is
' fetched over HTTP into a temporary file beside its local name, resumed with a Range request
' after a stop, and given its local name only by Complete.

Friend Class StandInJob
    Implements IBackgroundCopyJob

    Friend ReadOnly Data As JobData
    Private _Worker As Threading.Thread
    Private _Request As WebRequest
    Private _Stop As Boolean

    Public Sub New(ByVal d As JobData)
        Data = d
    End Sub

    ''' <summary>
    ''' After a restart the bytes on disk count, and a job that was under way goes on.
    ''' </summary>
    Friend Sub Reload()
        For Each f In Data.Files
            If Not f.Completed Then f.BytesTransferred = If(File.Exists(f.TempName), CULng(New FileInfo(f.TempName).Length), 0UL)
        Next
        Select Case Data.State
            Case BG_JOB_STATE.BG_JOB_STATE_QUEUED, BG_JOB_STATE.BG_JOB_STATE_CONNECTING, BG_JOB_STATE.BG_JOB_STATE_TRANSFERRING
                Data.State = BG_JOB_STATE.BG_JOB_STATE_QUEUED
                StartWorker()
        End Select
    End Sub

    Private Sub Touch(ByVal state As BG_JOB_STATE)
        Data.State = state
        Data.Modified = Date.Now.ToFileTimeUtc()
    End Sub

    Private Sub RequireState(ByVal ParamArray refused() As BG_JOB_STATE)
        If refused.Contains(Data.State) Then Throw New COMException("The requested action is not allowed in the current job state.", BackgroundCopyManagerStandIn.BG_E_INVALID_STATE)
    End Sub

    Private Sub StartWorker()
        If _Worker IsNot Nothing AndAlso _Worker.IsAlive Then Return
        _Stop = False
        _Worker = New Threading.Thread(AddressOf Transfer) With {.IsBackground = True}
        _Worker.Start()
    End Sub

    ''' <summary>
    ''' Called under the gate; the caller waits for the worker with WaitForWorker after leaving it.
    ''' </summary>
    Private Sub StopWorker()
        _Stop = True
        If _Request IsNot Nothing Then _Request.Abort()
    End Sub

    Private Sub WaitForWorker()
        Dim w = _Worker
        If w IsNot Nothing AndAlso w IsNot Threading.Thread.CurrentThread Then w.Join()
    End Sub

    ''' <summary>
    ''' Moves the job on unless it was stopped meanwhile; False tells the worker to leave.
    ''' </summary>
    Private Function Advance(ByVal state As BG_JOB_STATE) As Boolean
        SyncLock JobStore.Gate
            If _Stop Then Return False
            Touch(state)
            If state = BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED Then Data.Completed = Data.Modified
            JobStore.Save()
            Return True
        End SyncLock
    End Function

    Private Sub Transfer()
        Dim current As FileData = Nothing
        Try
            For Each f In Data.Files.ToArray()
                current = f
                If f.Completed Then Continue For
                If Not Advance(BG_JOB_STATE.BG_JOB_STATE_CONNECTING) Then Return
                If Not Download(f) Then Return
            Next
            Advance(BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED)
        Catch ex As Exception
            SyncLock JobStore.Gate
                If _Stop Then Return
                Touch(BG_JOB_STATE.BG_JOB_STATE_ERROR)
                Data.ErrorCount += 1
                Dim we = TryCast(ex, WebException)
                Dim resp = If(we Is Nothing, Nothing, TryCast(we.Response, HttpWebResponse))
                If resp IsNot Nothing Then
                    Data.ErrorDescription = String.Format("The server returned HTTP status {0} ({1}) for {2}.", CInt(resp.StatusCode), resp.StatusDescription, current.RemoteName)
                Else
                    Data.ErrorDescription = String.Format("{0} ({1})", ex.Message, current.RemoteName)
                End If
                JobStore.Save()
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' Fetches what the temporary file still lacks; False when the job was stopped meanwhile.
    ''' </summary>
    Private Function Download(ByVal f As FileData) As Boolean
        Dim have As Long = If(File.Exists(f.TempName), New FileInfo(f.TempName).Length, 0L)
        Dim req = WebRequest.Create(f.RemoteName)
        Dim http = TryCast(req, HttpWebRequest)
        If http IsNot Nothing AndAlso have > 0 Then http.AddRange(have)
        SyncLock JobStore.Gate
            If _Stop Then Return False
            _Request = req
        End SyncLock
        Using resp = req.GetResponse()
            Dim resumed = TryCast(resp, HttpWebResponse)?.StatusCode = HttpStatusCode.PartialContent
            If Not resumed Then have = 0
            f.BytesTransferred = CULng(have)
            f.BytesTotal = If(resp.ContentLength < 0, ULong.MaxValue, CULng(have + resp.ContentLength))
            If Not Advance(BG_JOB_STATE.BG_JOB_STATE_TRANSFERRING) Then Return False
            Using src = resp.GetResponseStream(), dst As New FileStream(f.TempName, If(resumed, FileMode.Append, FileMode.Create), FileAccess.Write)
                Dim buf(65535) As Byte
                Do
                    Dim n = src.Read(buf, 0, buf.Length)
                    If n <= 0 Then Exit Do
                    dst.Write(buf, 0, n)
                    f.BytesTransferred += CULng(n)
                    If _Stop Then Return False
                Loop
            End Using
        End Using
        SyncLock JobStore.Gate
            If f.BytesTotal = ULong.MaxValue Then f.BytesTotal = f.BytesTransferred
            f.Completed = True
            JobStore.Save()
        End SyncLock
        Return True
    End Function

    ' The slots below keep the native order of the interface; the program never calls them.
    Private Sub Unused(ByVal cFileCount As UInteger, ByVal pFileSet() As _BG_FILE_INFO) Implements IBackgroundCopyJob.AddFileSet
        Throw New NotImplementedException()
    End Sub

    Private Sub Unused(ByRef pVal As String) Implements IBackgroundCopyJob.GetOwner
        Throw New NotImplementedException()
    End Sub

    Private Sub Unused(ByVal Val As BG_JOB_PRIORITY) Implements IBackgroundCopyJob.SetPriority
        Throw New NotImplementedException()
    End Sub

    Private Sub UnusedGet(ByRef pVal As BG_JOB_PRIORITY) Implements IBackgroundCopyJob.GetPriority
        Throw New NotImplementedException()
    End Sub

    Private Sub Unused(ByVal Val As UInteger) Implements IBackgroundCopyJob.SetNotifyFlags, IBackgroundCopyJob.SetMinimumRetryDelay, IBackgroundCopyJob.SetNoProgressTimeout
        Throw New NotImplementedException()
    End Sub

    Private Sub UnusedGet(ByRef pVal As UInteger) Implements IBackgroundCopyJob.GetNotifyFlags, IBackgroundCopyJob.GetMinimumRetryDelay, IBackgroundCopyJob.GetNoProgressTimeout
        Throw New NotImplementedException()
    End Sub

    Private Sub Unused(ByVal Val As Object) Implements IBackgroundCopyJob.SetNotifyInterface
        Throw New NotImplementedException()
    End Sub

    Private Sub UnusedGet(ByRef pVal As Object) Implements IBackgroundCopyJob.GetNotifyInterface
        Throw New NotImplementedException()
    End Sub

    Public Sub AddFile(ByVal RemoteUrl As String, ByVal LocalName As String) Implements IBackgroundCopyJob.AddFile
        SyncLock JobStore.Gate
            RequireState(BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED, BG_JOB_STATE.BG_JOB_STATE_ACKNOWLEDGED, BG_JOB_STATE.BG_JOB_STATE_CANCELLED)
            Dim local = Path.GetFullPath(LocalName)
            Dim temp = Path.Combine(Path.GetDirectoryName(local), String.Format("BIT{0}_{1}.tmp", Data.Id.ToString("N").Substring(0, 8).ToUpper(), Data.Files.Count))
            Data.Files.Add(New FileData With {.RemoteName = RemoteUrl, .LocalName = local, .TempName = temp})
            JobStore.Save()
        End SyncLock
    End Sub

    Public Sub EnumFiles(ByRef pEnum As IEnumBackgroundCopyFiles) Implements IBackgroundCopyJob.EnumFiles
        SyncLock JobStore.Gate
            pEnum = New StandInEnum(Data.Files.Select(Function(f) CObj(New StandInFile(f))).ToList())
        End SyncLock
    End Sub

    Public Sub Suspend() Implements IBackgroundCopyJob.Suspend
        SyncLock JobStore.Gate
            RequireState(BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED, BG_JOB_STATE.BG_JOB_STATE_ACKNOWLEDGED, BG_JOB_STATE.BG_JOB_STATE_CANCELLED)
            StopWorker()
            Touch(BG_JOB_STATE.BG_JOB_STATE_SUSPENDED)
            JobStore.Save()
        End SyncLock
    End Sub

    Public Sub [Resume]() Implements IBackgroundCopyJob.Resume
        SyncLock JobStore.Gate
            RequireState(BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED, BG_JOB_STATE.BG_JOB_STATE_ACKNOWLEDGED, BG_JOB_STATE.BG_JOB_STATE_CANCELLED)
            If Data.Files.Count = 0 Then Throw New COMException("The job must hold at least one file before it can be resumed.", BackgroundCopyManagerStandIn.BG_E_EMPTY)
            If Data.State = BG_JOB_STATE.BG_JOB_STATE_SUSPENDED OrElse Data.State = BG_JOB_STATE.BG_JOB_STATE_ERROR Then
                Data.ErrorDescription = Nothing
                Touch(BG_JOB_STATE.BG_JOB_STATE_QUEUED)
                JobStore.Save()
            Else
                Return
            End If
        End SyncLock
        ' A suspended worker may still be leaving; it is waited for outside the gate.
        WaitForWorker()
        SyncLock JobStore.Gate
            If Data.State = BG_JOB_STATE.BG_JOB_STATE_QUEUED Then StartWorker()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Stops the transfer and takes the job off the list; keep() tells which temporary files
    ''' become their local files, the others are deleted.
    ''' </summary>
    Private Sub Finish(ByVal state As BG_JOB_STATE, ByVal keep As Func(Of FileData, Boolean))
        SyncLock JobStore.Gate
            RequireState(BG_JOB_STATE.BG_JOB_STATE_ACKNOWLEDGED, BG_JOB_STATE.BG_JOB_STATE_CANCELLED)
            StopWorker()
            Touch(state)
        End SyncLock
        WaitForWorker()
        For Each f In Data.Files
            If keep(f) Then
                If File.Exists(f.LocalName) Then File.Delete(f.LocalName)
                File.Move(f.TempName, f.LocalName)
            ElseIf File.Exists(f.TempName) Then
                File.Delete(f.TempName)
            End If
        Next
        JobStore.Remove(Me)
    End Sub

    Public Sub Cancel() Implements IBackgroundCopyJob.Cancel
        Finish(BG_JOB_STATE.BG_JOB_STATE_CANCELLED, Function(f) False)
    End Sub

    Public Sub Complete() Implements IBackgroundCopyJob.Complete
        Finish(BG_JOB_STATE.BG_JOB_STATE_ACKNOWLEDGED, Function(f) f.Completed)
    End Sub

    Public Sub GetId(ByRef pVal As Guid) Implements IBackgroundCopyJob.GetId
        pVal = Data.Id
    End Sub

    Public Sub GetJobType(ByRef pVal As BG_JOB_TYPE) Implements IBackgroundCopyJob.GetType
        pVal = Data.Type
    End Sub

    Public Sub GetProgress(ByRef pVal As _BG_JOB_PROGRESS) Implements IBackgroundCopyJob.GetProgress
        SyncLock JobStore.Gate
            pVal.BytesTotal = If(Data.Files.Any(Function(f) f.BytesTotal = ULong.MaxValue), ULong.MaxValue, Data.Files.Aggregate(0UL, Function(s, f) s + f.BytesTotal))
            pVal.BytesTransferred = Data.Files.Aggregate(0UL, Function(s, f) s + f.BytesTransferred)
            pVal.FilesTotal = CUInt(Data.Files.Count)
            pVal.FilesTransferred = CUInt(Data.Files.Where(Function(f) f.Completed).Count())
        End SyncLock
    End Sub

    Private Shared Function ToFileTime(ByVal t As Long) As _FILETIME
        Return New _FILETIME With {.dwLowDateTime = CUInt(t And &HFFFFFFFFL), .dwHighDateTime = CUInt(t >> 32)}
    End Function

    Public Sub GetTimes(ByRef pVal As _BG_JOB_TIMES) Implements IBackgroundCopyJob.GetTimes
        pVal.CreationTime = ToFileTime(Data.Created)
        pVal.ModificationTime = ToFileTime(Data.Modified)
        pVal.TransferCompletionTime = ToFileTime(Data.Completed)
    End Sub

    Public Sub GetState(ByRef pVal As BG_JOB_STATE) Implements IBackgroundCopyJob.GetState
        pVal = Data.State
    End Sub

    Public Sub GetError(ByRef ppError As IBackgroundCopyError) Implements IBackgroundCopyJob.GetError
        Dim text = Data.ErrorDescription
        If Data.State <> BG_JOB_STATE.BG_JOB_STATE_ERROR OrElse text Is Nothing Then Throw New COMException("Error information is only available while the job is in the error state.", BackgroundCopyManagerStandIn.BG_E_ERROR_INFORMATION_UNAVAILABLE)
        ppError = New StandInError(text)
    End Sub

    Public Sub SetDisplayName(ByVal Val As String) Implements IBackgroundCopyJob.SetDisplayName
        Data.DisplayName = Val
        JobStore.Save()
    End Sub

    Public Sub GetDisplayName(ByRef pVal As String) Implements IBackgroundCopyJob.GetDisplayName
        pVal = Data.DisplayName
    End Sub

    Public Sub SetDescription(ByVal Val As String) Implements IBackgroundCopyJob.SetDescription
        Data.Description = Val
        JobStore.Save()
    End Sub

    Public Sub GetDescription(ByRef pVal As String) Implements IBackgroundCopyJob.GetDescription
        pVal = Data.Description
    End Sub

    Public Sub GetErrorCount(ByRef Errors As UInteger) Implements IBackgroundCopyJob.GetErrorCount
        Errors = CUInt(Data.ErrorCount)
    End Sub

End Class

Friend Class StandInFile
    Implements IBackgroundCopyFile

    Private ReadOnly _File As FileData

    Public Sub New(ByVal f As FileData)
        _File = f
    End Sub

    Public Sub GetRemoteName(ByRef pVal As String) Implements IBackgroundCopyFile.GetRemoteName
        pVal = _File.RemoteName
    End Sub

    Public Sub GetLocalName(ByRef pVal As String) Implements IBackgroundCopyFile.GetLocalName
        pVal = _File.LocalName
    End Sub

    Public Sub GetProgress(ByRef pVal As _BG_FILE_PROGRESS) Implements IBackgroundCopyFile.GetProgress
        pVal.BytesTotal = _File.BytesTotal
        pVal.BytesTransferred = _File.BytesTransferred
        pVal.Completed = If(_File.Completed, 1, 0)
    End Sub

End Class

Friend Class StandInError
    Implements IBackgroundCopyError

    Private ReadOnly _Description As String

    Public Sub New(ByVal description As String)
        _Description = description
    End Sub

    ' GetError and GetFile keep the native order; the program never calls them.
    Private Sub Unused(ByRef pContext As BG_ERROR_CONTEXT, ByRef pCode As Integer) Implements IBackgroundCopyError.GetError
        Throw New NotImplementedException()
    End Sub

    Private Sub Unused(ByRef pVal As IBackgroundCopyFile) Implements IBackgroundCopyError.GetFile
        Throw New NotImplementedException()
    End Sub

    Public Sub GetErrorDescription(ByVal LanguageId As UInteger, ByRef pErrorDescription As String) Implements IBackgroundCopyError.GetErrorDescription
        pErrorDescription = _Description
    End Sub

End Class
