Imports System.Runtime.InteropServices
Imports Misario.BITS.Interop

Namespace Global.Misario.BITS

    ''' <summary>
    ''' Only download jobs are made and listed by the program.
    ''' </summary>
    Public Enum JobType
        Download = BG_JOB_TYPE.BG_JOB_TYPE_DOWNLOAD
    End Enum

    ''' <summary>
    ''' The BITS job states under their interop names and under short names; both name the same
    ''' values, so JobState.Transferring = JobState.BG_JOB_STATE_TRANSFERRING.
    ''' </summary>
    Public Enum JobState
        BG_JOB_STATE_QUEUED = BG_JOB_STATE.BG_JOB_STATE_QUEUED
        BG_JOB_STATE_CONNECTING = BG_JOB_STATE.BG_JOB_STATE_CONNECTING
        BG_JOB_STATE_TRANSFERRING = BG_JOB_STATE.BG_JOB_STATE_TRANSFERRING
        BG_JOB_STATE_SUSPENDED = BG_JOB_STATE.BG_JOB_STATE_SUSPENDED
        BG_JOB_STATE_ERROR = BG_JOB_STATE.BG_JOB_STATE_ERROR
        BG_JOB_STATE_TRANSIENT_ERROR = BG_JOB_STATE.BG_JOB_STATE_TRANSIENT_ERROR
        BG_JOB_STATE_TRANSFERRED = BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED
        BG_JOB_STATE_ACKNOWLEDGED = BG_JOB_STATE.BG_JOB_STATE_ACKNOWLEDGED
        BG_JOB_STATE_CANCELLED = BG_JOB_STATE.BG_JOB_STATE_CANCELLED
        Queued = BG_JOB_STATE_QUEUED
        Connecting = BG_JOB_STATE_CONNECTING
        Transferring = BG_JOB_STATE_TRANSFERRING
        Suspended = BG_JOB_STATE_SUSPENDED
        [Error] = BG_JOB_STATE_ERROR
        TransientError = BG_JOB_STATE_TRANSIENT_ERROR
        Transferred = BG_JOB_STATE_TRANSFERRED
        Acknowledged = BG_JOB_STATE_ACKNOWLEDGED
        Cancelled = BG_JOB_STATE_CANCELLED
    End Enum

    Public Interface IJobCollection
        Inherits IEnumerable(Of IJob)
    End Interface

    Public Interface IJob
        ReadOnly Property ID As Guid
        ReadOnly Property State As JobState
        ReadOnly Property StateString As String
        ReadOnly Property DisplayName As String
        ReadOnly Property Description As String
        ReadOnly Property CreationTime As Date
        ''' <summary>
        ''' Before the transfer completes this is DateTime.FromFileTime(0), a date in 1601.
        ''' </summary>
        ReadOnly Property TransferCompletionTime As Date
        ReadOnly Property Progress As JobProgress
        ReadOnly Property ErrorCount As Integer
        Function GetError() As IBITSError
        Function Files() As IBITSFile()
        ''' <summary>
        ''' The file is written to LocalName only when the job is completed.
        ''' </summary>
        Sub AddFile(ByVal remoteUrl As String, ByVal localName As String)
        Sub Cancel()
        Sub Suspend()
        Sub ResumeJob()
        Sub Complete()
    End Interface

    Public Interface IBITSFile
        ReadOnly Property RemoteName As String
        ReadOnly Property LocalName As String
        ReadOnly Property Progress As FileProgress
    End Interface

    Public Interface IBITSError
        ReadOnly Property Description As String
    End Interface

    ''' <summary>
    ''' A size BITS does not know yet reads as ULong.MaxValue.
    ''' </summary>
    Public Class JobProgress
        Public ReadOnly BytesTotal As ULong
        Public ReadOnly BytesTransferred As ULong

        Friend Sub New(ByVal p As _BG_JOB_PROGRESS)
            BytesTotal = p.BytesTotal
            BytesTransferred = p.BytesTransferred
        End Sub
    End Class

    Public Class FileProgress
        Public ReadOnly BytesTotal As ULong
        Public ReadOnly BytesTransferred As ULong

        Friend Sub New(ByVal p As _BG_FILE_PROGRESS)
            BytesTotal = p.BytesTotal
            BytesTransferred = p.BytesTransferred
        End Sub
    End Class

    ''' <summary>
    ''' The program's door to the BITS service: lists, finds and creates the current user's jobs.
    ''' </summary>
    Public Class BITSManager

        Private _Manager As IBackgroundCopyManager

        Public Sub New()
            Try
                _Manager = DirectCast(New BackgroundCopyManager(), IBackgroundCopyManager)
            Catch ex As DllNotFoundException
                ' Without ole32 there is no COM to create the coclass; CreateObject then finds the
                ' class that carries the coclass's name as its ProgId.
                _Manager = DirectCast(CreateObject(GetType(BackgroundCopyManager).FullName), IBackgroundCopyManager)
            End Try
        End Sub

        Public Function GetListofJobs(ByVal type As JobType) As IJobCollection
            Dim jobs As New JobCollection
            Dim en As IEnumBackgroundCopyJobs = Nothing
            _Manager.EnumJobs(0, en)
            Dim fetched As UInt32 = 1
            Do
                Dim j As IBackgroundCopyJob = Nothing
                en.Next(1, j, fetched)
                If fetched = 0 OrElse j Is Nothing Then Exit Do
                Dim jt As BG_JOB_TYPE
                j.GetType(jt)
                If jt = type Then jobs.Add(New Job(j))
            Loop
            Return jobs
        End Function

        ''' <summary>
        ''' Throws a COMException when no job has that ID, for instance once it was completed.
        ''' </summary>
        Public Function GetJob(ByVal jobID As Guid) As IJob
            Dim j As IBackgroundCopyJob = Nothing
            _Manager.GetJob(jobID, j)
            Return New Job(j)
        End Function

        ''' <summary>
        ''' A new job is suspended: add its files, then ResumeJob starts the transfer.
        ''' </summary>
        Public Function CreateJob(ByVal displayName As String, ByVal description As String, Optional ByVal type As JobType = JobType.Download) As IJob
            Dim id As Guid
            Dim j As IBackgroundCopyJob = Nothing
            _Manager.CreateJob(displayName, CType(type, BG_JOB_TYPE), id, j)
            j.SetDescription(description)
            Return New Job(j)
        End Function

    End Class

    Friend Class JobCollection
        Inherits List(Of IJob)
        Implements IJobCollection
    End Class

    Friend Class Job
        Implements IJob

        Private ReadOnly _Job As IBackgroundCopyJob

        Public Sub New(ByVal j As IBackgroundCopyJob)
            _Job = j
        End Sub

        Public ReadOnly Property ID As Guid Implements IJob.ID
            Get
                Dim g As Guid
                _Job.GetId(g)
                Return g
            End Get
        End Property

        Public ReadOnly Property State As JobState Implements IJob.State
            Get
                Dim s As BG_JOB_STATE
                _Job.GetState(s)
                Return CType(s, JobState)
            End Get
        End Property

        Public ReadOnly Property StateString As String Implements IJob.StateString
            Get
                Select Case State
                    Case JobState.Queued : Return "Queued"
                    Case JobState.Connecting : Return "Connecting"
                    Case JobState.Transferring : Return "Transferring"
                    Case JobState.Suspended : Return "Suspended"
                    Case JobState.Error : Return "Error"
                    Case JobState.TransientError : Return "Transient Error"
                    Case JobState.Transferred : Return "Transferred"
                    Case JobState.Acknowledged : Return "Acknowledged"
                    Case JobState.Cancelled : Return "Cancelled"
                End Select
                Return "Unknown"
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IJob.DisplayName
            Get
                Dim s As String = Nothing
                _Job.GetDisplayName(s)
                Return s
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IJob.Description
            Get
                Dim s As String = Nothing
                _Job.GetDescription(s)
                Return s
            End Get
        End Property

        Private Function GetTimes() As _BG_JOB_TIMES
            Dim t As _BG_JOB_TIMES
            _Job.GetTimes(t)
            Return t
        End Function

        Private Shared Function ToDate(ByVal ft As _FILETIME) As Date
            Return Date.FromFileTime(CLng(ft.dwHighDateTime) << 32 Or ft.dwLowDateTime)
        End Function

        Public ReadOnly Property CreationTime As Date Implements IJob.CreationTime
            Get
                Return ToDate(GetTimes().CreationTime)
            End Get
        End Property

        Public ReadOnly Property TransferCompletionTime As Date Implements IJob.TransferCompletionTime
            Get
                Return ToDate(GetTimes().TransferCompletionTime)
            End Get
        End Property

        Public ReadOnly Property Progress As JobProgress Implements IJob.Progress
            Get
                Dim p As _BG_JOB_PROGRESS
                _Job.GetProgress(p)
                Return New JobProgress(p)
            End Get
        End Property

        Public ReadOnly Property ErrorCount As Integer Implements IJob.ErrorCount
            Get
                Dim n As UInt32
                _Job.GetErrorCount(n)
                Return CInt(n)
            End Get
        End Property

        Public Function GetError() As IBITSError Implements IJob.GetError
            Dim e As IBackgroundCopyError = Nothing
            _Job.GetError(e)
            Dim s As String = Nothing
            e.GetErrorDescription(CUInt(Globalization.CultureInfo.CurrentUICulture.LCID And &HFFFF), s)
            Return New BITSError(s)
        End Function

        Public Function Files() As IBITSFile() Implements IJob.Files
            Dim list As New List(Of IBITSFile)
            Dim en As IEnumBackgroundCopyFiles = Nothing
            _Job.EnumFiles(en)
            Dim fetched As UInt32 = 1
            Do
                Dim f As IBackgroundCopyFile = Nothing
                en.Next(1, f, fetched)
                If fetched = 0 OrElse f Is Nothing Then Exit Do
                list.Add(New BITSFile(f))
            Loop
            Return list.ToArray()
        End Function

        Public Sub AddFile(ByVal remoteUrl As String, ByVal localName As String) Implements IJob.AddFile
            _Job.AddFile(remoteUrl, localName)
        End Sub

        Public Sub Cancel() Implements IJob.Cancel
            _Job.Cancel()
        End Sub

        Public Sub Suspend() Implements IJob.Suspend
            _Job.Suspend()
        End Sub

        Public Sub ResumeJob() Implements IJob.ResumeJob
            _Job.Resume()
        End Sub

        Public Sub Complete() Implements IJob.Complete
            _Job.Complete()
        End Sub

    End Class

    Friend Class BITSFile
        Implements IBITSFile

        Private ReadOnly _File As IBackgroundCopyFile

        Public Sub New(ByVal f As IBackgroundCopyFile)
            _File = f
        End Sub

        Public ReadOnly Property RemoteName As String Implements IBITSFile.RemoteName
            Get
                Dim s As String = Nothing
                _File.GetRemoteName(s)
                Return s
            End Get
        End Property

        Public ReadOnly Property LocalName As String Implements IBITSFile.LocalName
            Get
                Dim s As String = Nothing
                _File.GetLocalName(s)
                Return s
            End Get
        End Property

        Public ReadOnly Property Progress As FileProgress Implements IBITSFile.Progress
            Get
                Dim p As _BG_FILE_PROGRESS
                _File.GetProgress(p)
                Return New FileProgress(p)
            End Get
        End Property

    End Class

    Friend Class BITSError
        Implements IBITSError

        Private ReadOnly _Description As String

        Public Sub New(ByVal description As String)
            _Description = description
        End Sub

        Public ReadOnly Property Description As String Implements IBITSError.Description
            Get
                Return _Description
            End Get
        End Property

    End Class

End Namespace
