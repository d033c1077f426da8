' Runs a fixed series of diagnostic checks on a background worker and shows each one as a row in a
' list view. For each check, the worker calls StartTest to add a "Running" row, runs the check,
' calls CompleteTest to mark the newest row Pass or Fail, and then calls CheckAbort to stop if
' cancellation was requested. Each UI helper re-posts itself to the control's thread when called
' from the worker, so list and button changes happen on the UI thread. Manager must be set before
' a run, because the first check calls into it; if it is unset, that call throws and the run ends
' with a failed row.
Imports System.ComponentModel
Imports Misario.Utility.Exceptions
Imports Misario.Utility.IO
Imports System.Threading

Public Class ctlSelfTest
    ''' <summary>
    ''' BackgroundWorker that runs the checks; BeginTest enables cancellation on it before each
    ''' start.
    ''' </summary>
    Private WithEvents _TestWorker As BackgroundWorker = New BackgroundWorker
    ''' <summary>
    ''' These values are assigned directly as ImageIndex, so their order must match the images in
    ''' the list view's image list.
    ''' </summary>
    Private Enum enumImageList
        Pass = 0
        Fail = 1
        Running = 2
    End Enum
#Region "Property Declarations"
    Dim _Manager As UpdateManager
    Public Property Manager() As UpdateManager
        Get
            Return _Manager
        End Get
        Set(ByVal value As UpdateManager)
            _Manager = value
        End Set
    End Property

#End Region
#Region "Setup and Init Functions"
    Private Sub SetupControl()

    End Sub
#End Region
#Region "Worker Function"
    ''' <summary>
    ''' Only requests cancellation. The worker notices it at its next CheckAbort, after the current
    ''' check has finished.
    ''' </summary>
    Public Sub StopTest()
        Try
            If _TestWorker.IsBusy Then
                _TestWorker.CancelAsync()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Public Sub BeginTest()
        Try
            ' RunWorkerAsync throws if a run is already busy, and that exception goes to the
            ' handler. The start button is disabled during a run, but this method is public.
            _TestWorker.WorkerSupportsCancellation = True
            _TestWorker.RunWorkerAsync()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when cancellation is pending. Otherwise, or after a caught exception, it
    ''' falls off the end and returns the Boolean default False.
    ''' </summary>
    Private Function CheckAbort() As Boolean
        Try
            ' A test stopped by closing the window has no list left to show the abort row in.
            If _TestWorker.CancellationPending AndAlso (Me.IsDisposed OrElse Not Me.IsHandleCreated) Then Return True
            If Me.InvokeRequired Then
                Dim d As New CheckAbortDelegate(AddressOf CheckAbort)
                ' Invoke is synchronous, so the value computed by the UI-thread call is returned
                ' to the worker.
                Return Me.Invoke(d)
            End If
            If _TestWorker.CancellationPending Then
                ' Abort row has a blank status column and the Fail icon.
                Dim item As New ListViewItem("Test Aborted")
                item.SubItems.Add("")
                item.ImageIndex = enumImageList.Fail
                lvTest.Items.Add(item)
                item.EnsureVisible()
                Return True
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function
    Private Sub StartTest(ByVal test As String)
        Try
            ' Without a handle, InvokeRequired reports False, and the row would be added from the
            ' worker thread.
            If Not Me.IsHandleCreated Then
                Me.CreateHandle()
            End If
            If Me.InvokeRequired Then
                Dim d As New StartTestDelegate(AddressOf StartTest)
                ' BeginInvoke posts calls in order, so this row is added before the CompleteTest
                ' update that the worker posts next.
                Me.BeginInvoke(d, New Object() {test})
            Else
                Dim item As New ListViewItem(test)
                item.SubItems.Add("Running")
                item.SubItems.Add("")
                item.ImageIndex = enumImageList.Running
                lvTest.Items.Add(item)
                item.EnsureVisible()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub CompleteTest(ByVal pass As Boolean, Optional ByVal msg As String = "")
        Try
            ' Drops the result when the control is closed or was never created; unlike StartTest,
            ' this method does not create a handle.
            If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return
            If Me.InvokeRequired Then
                Dim d As New CompleteTestDelegate(AddressOf CompleteTest)
                Me.BeginInvoke(d, New Object() {pass, msg})
            Else
                If lvTest.Items.Count > 0 Then
                    ' Always updates the newest row, which is the one added by the matching
                    ' StartTest. For example, the msg "[X]" turns "Checking Status..." into
                    ' "Checking Status... [X]".
                    Dim item As ListViewItem = lvTest.Items(lvTest.Items.Count - 1)
                    If Len(msg) > 0 Then
                        item.Text &= " " & msg
                    End If
                    item.SubItems(1).Text = "Complete"
                    If pass Then
                        item.SubItems(2).Text = "Pass"
                        item.ImageIndex = enumImageList.Pass
                    Else
                        item.SubItems(2).Text = "Fail"
                        item.ImageIndex = enumImageList.Fail
                    End If
                    item.EnsureVisible()
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub SetTestRunning(ByVal running As Boolean)
        Try
            If Me.InvokeRequired Then
                Dim d As New SetTestRunningDelegate(AddressOf SetTestRunning)
                Me.BeginInvoke(d, New Object() {running})
            Else
                If running Then
                    ' Clearing on start removes the previous run's rows, so a new run starts with
                    ' an empty list.
                    lvTest.Items.Clear()
                    btnStart.Text = "Running..."
                Else
                    btnStart.Text = "Start Test"
                End If
                btnStart.Enabled = Not running
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Private Sub _TestWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _TestWorker.DoWork
        Try
            ' Pause before each of the ten checks, which makes a full run take at least 2.5
            ' seconds.
            Dim interval As Integer = 250 'milliseconds
            Dim pass As Boolean = False
            ' fail latches to True after any failed check, while pass is reused for each check.
            Dim fail As Boolean = False
            SetTestRunning(True)
            StartTest("Checking for internet access...")
            Thread.Sleep(interval)
            pass = _Manager.IsInternetAvailable(True)
            If Not pass Then fail = True
            CompleteTest(pass)
            ' The synchronous Invoke runs after the CompleteTest already posted, so the abort row
            ' lands below the finished row. Exit Sub still runs Finally.
            If CheckAbort() Then Exit Sub
            StartTest("Local file access...")
            Thread.Sleep(interval)
            pass = IOHelpers.EnsureDirectoryAccess(Globals.IniSettings.LocalDataPath, SupportMode)
            If Not pass Then fail = True
            CompleteTest(pass)
            If CheckAbort() Then Exit Sub
            StartTest("Server file access...")
            Thread.Sleep(interval)
            pass = IOHelpers.EnsureDirectoryAccess(Globals.IniSettings.ServerDataPath, SupportMode)
            If Not pass Then fail = True
            CompleteTest(pass)
            If CheckAbort() Then Exit Sub

            StartTest("Valid web service token present...")
            Thread.Sleep(interval)
            pass = _Manager.IsTokenValid
            If Not pass Then fail = True
            CompleteTest(pass)
            If CheckAbort() Then Exit Sub
            StartTest("Valid enrollment present...")
            Thread.Sleep(interval)
            pass = _Manager.IsEnrollmentValid
            If Not pass Then fail = True
            CompleteTest(pass)
            If CheckAbort() Then Exit Sub
            StartTest("Not currently web service maintenance time...")
            Thread.Sleep(interval)
            ' Passes only when the server is not in its down time.
            pass = Not IsServerDownTime()
            If Not pass Then fail = True
            CompleteTest(pass)
            If CheckAbort() Then Exit Sub
            StartTest("Checking Status...")
            Thread.Sleep(interval)
            Dim status As enumUpdateManagerStatus = _Manager.GetStatus(False)
            ' Only None counts as a failure. Any other status passes, and its name is shown on
            ' the row.
            pass = status <> enumUpdateManagerStatus.None
            If Not pass Then fail = True
            CompleteTest(pass, "[" & status.ToString & "]")
            If CheckAbort() Then Exit Sub

            StartTest("Web service connectivity [anonymous]...")
            Thread.Sleep(interval)
            pass = _Manager.TestAnonymousWebSvcConnectivity()
            If Not pass Then fail = True
            CompleteTest(pass)
            If CheckAbort() Then Exit Sub
            StartTest("Web service connectivity [authenticated]...")
            Thread.Sleep(interval)
            pass = _Manager.TestAuthenticatedWebSvcConnectivity(True)
            If Not pass Then fail = True
            CompleteTest(pass)
            If CheckAbort() Then Exit Sub
            StartTest("Retrieving from data cache...")
            Thread.Sleep(interval)
            pass = _Manager.GetCustomerInfo() IsNot Nothing
            If Not pass Then fail = True
            CompleteTest(pass)
            If CheckAbort() Then Exit Sub
            ' Summary row passes only if none of the ten checks failed; no abort check follows it.
            StartTest("TEST COMPLETE")
            CompleteTest(Not fail, "")
        Catch ex As Exception
            ' Marks the newest row, normally the check that threw, as failed.
            CompleteTest(False)
            ExceptionHandler.HandleException(ex)
        Finally
            ' Runs on normal completion, on abort exit and after an exception, so the start button
            ' is always re-enabled.
            SetTestRunning(False)
        End Try


    End Sub
#End Region
#Region "User Triggers Functions"
    Private Sub btnStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStart.Click
        BeginTest()
    End Sub
#End Region
    'delagates
    Private Delegate Function CheckAbortDelegate() As Boolean
    ''' <summary>
    ''' Delegate signatures match the helpers, and Invoke or BeginInvoke passes arguments in this
    ''' order.
    ''' </summary>
    Private Delegate Sub StartTestDelegate(test As String)
    Private Delegate Sub CompleteTestDelegate(pass As Boolean, msg As String)
    Private Delegate Sub SetTestRunningDelegate(running As Boolean)
    'end delegates
    
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetupControl()

    End Sub

End Class
