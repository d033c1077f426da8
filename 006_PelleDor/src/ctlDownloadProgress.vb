Imports System.Diagnostics
Imports Misario.Updates

Public Class ctlDownloadProgress

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Used to track bytes, time, and jobid updates
    Private _StartBytesProgress As Int64 = 0
    Private _CurrentJobID As String = ""
    Private _StopWatch As New System.Diagnostics.Stopwatch()

    Private Sub SetJobInfo(ByVal iBytesProgress As Int64, ByVal currentJobID As String)
        'Check to see if we have a new job id, and if so, then setup a new time
        'and bytes for that Id...
        If currentJobID <> _CurrentJobID Then
            ' Speed is measured from the bytes already done at a job's first report, so bytes from
            ' before that report do not inflate the rate.
            _StartBytesProgress = iBytesProgress
            _CurrentJobID = currentJobID
            _StopWatch = Stopwatch.StartNew

        End If

    End Sub

    Public Sub SetProgress(ByVal iBytesTotal As Int64, ByVal iBytesProgress As Int64, ByVal currentJobID As String)
        Dim percent As Integer
        Dim s As String = ""

        SetJobInfo(iBytesProgress, currentJobID)

        If iBytesTotal > 0 Then
            percent = 0
            Dim _RunningTime As Int64 = _StopWatch.ElapsedMilliseconds()
            If iBytesTotal > 0 Then
                percent = CInt((CDbl(iBytesProgress) / CDbl(iBytesTotal)) * 100)
            End If


            ' Int64 byte counts are divided by 3 to fit the Integer range of the progress bar.
            ' Maximum is set before Value so the new Value lies within range.
            pbProgress.Maximum = CInt(iBytesTotal / 3)
            pbProgress.Minimum = 0
            pbProgress.Value = CInt(iBytesProgress / 3)

            'Estimate remaining time
            '
            If iBytesProgress > 0 AndAlso _StartBytesProgress < iBytesProgress AndAlso _RunningTime > 0 Then
                'We should be able to get the total time ( assuming constant download ) by dividing
                'our total time by our current percent.  If we already had percent, there is no need
                'to do this calculation, but since we need to convert it to an integer, we want to use 
                'the calculation using the bytes progress to determine the actual time remaining to reduce
                'distortion.

                'Bytes per second
                Dim dBytesPerSecond As Double = ((iBytesProgress - _StartBytesProgress) / (_RunningTime / 1000))

                If dBytesPerSecond > 0 Then

                    ' The rate is bytes per second, so this is seconds. For example, 500,000 bytes
                    ' in 5,000 ms gives 100,000 per second, and 2,000,000 bytes left gives 20.
                    Dim iRemainingTime As Integer = CInt(((iBytesTotal - iBytesProgress) / dBytesPerSecond))

                    If iRemainingTime > 0 Then
                        s = ctlScheduler.GetTimeString(iRemainingTime) & " estimated remaining"
                    End If
                End If

            End If
            lblProgress.Text = (iBytesProgress \ 1024).ToString & "KB" & " of " & _
    (iBytesTotal \ 1024).ToString & "KB" & " (" & percent.ToString & "%)"

        Else
            ' A total of zero or less clears the display, and the tooltips below are cleared too.
            pbProgress.Value = 0
            lblProgress.Text = ""
        End If

        ToolTip1.SetToolTip(Me.pbProgress, s)
        ToolTip1.SetToolTip(lblProgress, s)

    End Sub

End Class
