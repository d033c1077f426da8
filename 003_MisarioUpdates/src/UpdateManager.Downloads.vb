Imports System.IO
Imports Misario.BITS
Imports Misario.Utility.Exceptions
Imports Misario.Web.Services

''' <summary>
''' UpdateManager's downloads (through BITS) and installs.
''' </summary>
Partial Public Class UpdateManager

    ''' <summary>
    ''' The program's BITS jobs are known by their display name: this prefix and, for an update,
    ''' its ProductUpdateID; the description is the update's product and version.
    ''' </summary>
    Private Const DUS_JOB_PREFIX As String = "DUS "
    Private Const DUS_UPDATE_JOB_PREFIX As String = "DUS Update "

    Private _DownloadManager As BITSManager

    ''' <summary>
    ''' Nothing when BITS is not to be had.
    ''' </summary>
    Public ReadOnly Property DownloadManager As BITSManager
        Get
            If _DownloadManager Is Nothing Then
                Try
                    _DownloadManager = New BITSManager
                Catch ex As Exception
                    DebugEvent("UpdateManager::DownloadManager: " & ex.Message)
                End Try
            End If
            Return _DownloadManager
        End Get
    End Property

    Public Function IsDusBitsJob(ByVal job As IJob) As Boolean
        Return job IsNot Nothing AndAlso job.DisplayName IsNot Nothing AndAlso job.DisplayName.StartsWith(DUS_JOB_PREFIX)
    End Function

    Public Function IsDusUpdateJob(ByVal job As IJob) As Boolean
        Return job IsNot Nothing AndAlso job.DisplayName IsNot Nothing AndAlso job.DisplayName.StartsWith(DUS_UPDATE_JOB_PREFIX)
    End Function

    Public Function GetDusUpdateJobProductName(ByVal job As IJob) As String
        If Not IsDusUpdateJob(job) Then Return ""
        Return job.Description
    End Function

    ''' <summary>
    ''' Starts downloading what the service lists (bForce: asks the service now, past the cache's
    ''' refresh interval); True when it lists updates not downloaded here yet.
    ''' </summary>
    Public Function DownloadUpdates(ByVal bForce As Boolean) As Boolean
        StartDownloads(bForce)
        Return GetUpdatesNotDownloaded().Count > 0
    End Function

    ''' <summary>
    ''' The service's updates that have a file missing from the updates folder, keyed by
    ''' ProductUpdateID.
    ''' </summary>
    Private Function GetUpdatesNotDownloaded() As Dictionary(Of String, List(Of UpdateFile))
        Dim result As New Dictionary(Of String, List(Of UpdateFile))
        Dim files As New UpdateFiles(GetCacheData(Of SpankyWebSvc.CustomerUpdateFile4())(enumCacheTable.UpdateFiles4))
        For Each f As UpdateFile In files
            If Not result.ContainsKey(f.ProductUpdateID) Then result.Add(f.ProductUpdateID, New List(Of UpdateFile))
            result(f.ProductUpdateID).Add(f)
        Next
        For Each sID As String In New List(Of String)(result.Keys)
            If result(sID).TrueForAll(Function(f) File.Exists(Path.Combine(Globals.IniSettings.UpdatesPath, f.FileName))) Then result.Remove(sID)
        Next
        Return result
    End Function

    ''' <summary>
    ''' One BITS job per update not downloaded yet and not already being downloaded, when the
    ''' service says it may be downloaded now; one computer of the site at a time. A forced start
    ''' reads the update list from the service first and downloads without asking.
    ''' </summary>
    Public Sub StartDownloads(Optional ByVal bForce As Boolean = False)
        If Globals.IniSettings.DisableUpdateDownloads OrElse Not IsEnrolled OrElse DownloadManager Is Nothing Then Exit Sub
        Dim svc As SpankyWebSvc.srvSpanky = Nothing
        Try
            If Not Locks.SetLock("StartDownloads", Globals.IniSettings.DownloadLockLifetimeMinutes) Then Exit Sub
            If bForce Then RefreshCacheItem(enumCacheTable.UpdateFiles4)
            Dim running As New List(Of String)
            For Each job As IJob In DownloadManager.GetListofJobs(JobType.Download)
                If IsDusUpdateJob(job) Then running.Add(job.DisplayName)
            Next
            For Each kv As KeyValuePair(Of String, List(Of UpdateFile)) In GetUpdatesNotDownloaded()
                Dim sName As String = DUS_UPDATE_JOB_PREFIX & kv.Key
                If running.Contains(sName) Then Continue For
                If svc Is Nothing Then
                    svc = GetWebSvcInstance(False)
                    If svc Is Nothing Then Exit For
                    SetWebSvcCredentials(svc)
                End If
                Dim dtWait As Date
                If Not bForce AndAlso Not svc.IsOkToDownloadUpdate(Globals.DPDat.CustomerID, kv.Key, dtWait) Then Continue For
                Dim first As UpdateFile = kv.Value(0)
                Dim newJob As IJob = DownloadManager.CreateJob(sName, first.ProductName & " " & first.Version)
                For Each f As UpdateFile In kv.Value
                    newJob.AddFile(f.FileURL, Path.Combine(Globals.IniSettings.UpdatesPath, f.FileName))
                Next
                newJob.ResumeJob()
            Next
            ScheduleNextCompleteBitsJobsTask()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        Finally
            WebSvcHelpers.CloseSpankyWebSvc(svc)
            Locks.ReleaseLock("StartDownloads")
        End Try
    End Sub

    Public Sub ScheduleNextStartDownloadsTask()
        ScheduleTask(New StartDownloadsTask("Start Downloads Task", DateNow().AddMinutes(Globals.IniSettings.StartDownloadsIntervalMinutes), Me))
    End Sub

    Public Sub ScheduleNextCompleteBitsJobsTask()
        ScheduleTask(New CompleteBITSJobsTask("Complete BITS Jobs Task", DateNow().AddMinutes(1), Me))
    End Sub

    ''' <summary>
    ''' Completes the program's transferred jobs; True when none of its jobs is left running.
    ''' </summary>
    Public Function CompleteJobs() As Boolean
        Dim bDone As Boolean = True
        Try
            If DownloadManager Is Nothing Then Return True
            For Each job As IJob In DownloadManager.GetListofJobs(JobType.Download)
                If Not IsDusBitsJob(job) Then Continue For
                Select Case job.State
                    Case JobState.Transferred
                        CompleteUpdateJob(job)
                    Case JobState.Acknowledged, JobState.Cancelled
                    Case Else
                        bDone = False
                End Select
            Next
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
        Return bDone
    End Function

    ''' <summary>
    ''' Puts the job's files in place, checks each one's signature (a failing file is not
    ''' recorded, and is deleted where the INI says so), records the download and tells the
    ''' service, then raises UpdateDownloaded.
    ''' </summary>
    Public Sub CompleteUpdateJob(ByVal job As IJob)
        Try
            job.Complete()
            If Not IsDusUpdateJob(job) Then Exit Sub
            Dim sUpdateID As String = job.DisplayName.Substring(DUS_UPDATE_JOB_PREFIX.Length)
            Dim bValid As Boolean = True
            For Each f As IBITSFile In job.Files()
                If Not IsValidUpdateFile(f.LocalName) Then
                    bValid = False
                    Continue For
                End If
                Dim dhi As New DownloadHistoryItem
                dhi.ProductUpdateID = sUpdateID
                dhi.UpdateName = Path.GetFileName(f.LocalName)
                dhi.FileSize = New FileInfo(f.LocalName).Length
                dhi.Type = enumDownloadType.Update
                While File.Exists(dhi.FileName)
                    dhi.Date = dhi.Date.AddSeconds(1)
                End While
                dhi.Save()
            Next
            If Not bValid Then Exit Sub
            WebSvcQueue.AddCall("AddProductUpdateDownload", New Object() {Globals.DPDat.CustomerID, sUpdateID})
            RaiseEvent UpdateDownloaded(Me, New UpdateManagerEventArgs)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The file's Authenticode signature is valid and its signer the vendor's; a file that fails
    ''' is deleted where the INI says so, so it is downloaded again.
    ''' </summary>
    Private Function IsValidUpdateFile(ByVal sFile As String) As Boolean
        If New DigitalSignatureValidator(sFile).Validate() Then Return True
        If Globals.IniSettings.DeleteUpdateFilesWithInvalidSignature AndAlso File.Exists(sFile) Then File.Delete(sFile)
        Return False
    End Function

    ''' <summary>
    ''' Installs every update that is ready, oldest release first; an update whose prerequisite
    ''' is installed on the way becomes ready and follows.
    ''' </summary>
    Public Sub InstallUpdates(ByVal eType As enumInstallType)
        Dim tried As New List(Of String)
        Do
            Dim item As UpdateHistoryItem = GetUpdatesReadyToInstall().Find(Function(h) Not tried.Contains(h.ProductUpdateID))
            If item Is Nothing Then Exit Do
            tried.Add(item.ProductUpdateID)
            InstallUpdate(item, eType)
        Loop
    End Sub

    ''' <summary>
    ''' An update is the program's own when one of its product's files is the running program.
    ''' </summary>
    Private Function IsOwnUpdate(ByVal item As UpdateHistoryItem) As Boolean
        Dim sExe As String = Path.GetFileName(Application.ExecutablePath)
        Return GetProductFiles(item.ProductID).Exists(Function(p) String.Equals(Path.GetFileName(p.InstalledPath.Replace("\"c, Path.DirectorySeparatorChar)), sExe, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Runs the update's installer and waits up to InstallTimeoutMinutes; the install is recorded
    ''' (installed when the installer ended with exit code 0, else pending verification) and
    ''' reported to the service.
    ''' </summary>
    Public Sub InstallUpdate(ByVal item As UpdateHistoryItem, ByVal eType As enumInstallType)
        Try
            If Globals.IniSettings.DisableInstalls OrElse item Is Nothing OrElse Not File.Exists(item.FileName) Then Exit Sub
            If Not IsValidUpdateFile(item.FileName) Then Exit Sub
            RaiseEvent UpdateInstalling(Me, New UpdateManagerInstallEventArgs(item.Description))
            Dim bOwn As Boolean = IsOwnUpdate(item)
            If bOwn Then RaiseEvent DusUpdateStarting(Me, New UpdateManagerEventArgs)
            Dim hist As New InstallHistoryItem
            hist.ProductUpdateID = item.ProductUpdateID
            hist.ProductID = item.ProductID
            hist.Product = item.Product
            hist.Version = item.Version
            hist.DateReleased = item.DateReleased
            hist.DateReceived = item.DateReceived
            hist.UpdateName = item.FileName
            hist.InstallType = eType
            hist.ProductNotRequired = item.ProductNotRequired
            Using p As Process = Process.Start(item.FileName)
                If p.WaitForExit(Globals.IniSettings.InstallTimeoutMinutes * 60000) AndAlso p.ExitCode = 0 Then
                    hist.InstallStatus = enumInstallHistoryStatus.Installed
                    hist.DateVerified = DateNow()
                End If
            End Using
            hist.Date = DateNow()
            While File.Exists(hist.FileName)
                hist.Date = hist.Date.AddSeconds(1)
            End While
            hist.Save()
            If bOwn AndAlso hist.InstallStatus <> enumInstallHistoryStatus.Installed Then RaiseEvent DusUpdateCancelled(Me, New UpdateManagerEventArgs)
            WebSvcQueue.AddCall("AddProductUpdateInstallation", New Object() {Globals.DPDat.CustomerID, item.ProductUpdateID, My.Computer.Name.ToUpper, hist.Date})
            RaiseEvent UpdateInstalled(Me, New UpdateManagerInstallEventArgs(item.Description))
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

End Class
