' A support and diagnostics window that hosts several tool controls sharing one UpdateManager.
' After construction, LoadForm hands the manager to most of the controls and then starts their
' loading: some finish before it returns, others load asynchronously. Closing the form detaches
' the manager from those controls and disposes them. When Flag is set, a sound resource plays on a
' thread-pool thread at load and at close.
Imports Misario.Updates
Imports Misario.Windows
Imports Misario.Utility
Imports Misario.Utility.Graphics
Imports Misario.Utility.Sound

Public Class frmSupportTest

    Private Sub SetupForm()
        Try


            ' The icon resource is resolved through the ctlCustomerInfo type. The handle is forced
            ' into existence at construction so that handle-dependent work can run before the form
            ' is shown.
            Me.Icon = IconFactory.GetIconFromResource("alert1", MultiIcon.enumIconSizes.Large, GetType(ctlCustomerInfo))
            If Not Me.IsHandleCreated Then
                Me.CreateHandle()
            End If

        Catch ex As Exception
            Exceptions.ExceptionHandler.HandleException(ex)

        End Try

    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SetupForm()

        ' Add any initialization after the InitializeComponent() call. 
    End Sub

    ''' <summary>
    ''' Starts False, so no sounds play unless a caller sets the write-only Flag before the form
    ''' loads.
    ''' </summary>
    Dim _Flag As Boolean = False

    Private Sub frmSupportTest_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try


            If _Flag Then
                PlaySoundAsync("sg.dat")
            End If

            ' CtlSelfTest1 and CtlLocks1 are not disposed here.
            Me.CtlINISettings1.Dispose()

            ' Each control has its Manager cleared before Dispose, so it drops its reference to
            ' the shared manager first.
            Me.CtlCacheViewer1.Manager = Nothing
            Me.CtlCacheViewer1.Dispose()


            Me.CtlBITSManager1.Manager = Nothing
            Me.CtlBITSManager1.Dispose()

            Me.CtlScheduler1.Manager = Nothing
            Me.CtlScheduler1.Dispose()

            Me.CtlUpdateHistoryDiag1.Manager = Nothing
            Me.CtlUpdateHistoryDiag1.Dispose()

            Me.CtlDownloadHistory1.Manager = Nothing
            Me.CtlDownloadHistory1.Dispose()

            ctlLicensing1.Manager = Nothing
            ctlLicensing1.Dispose()

        Catch ex As Exception
            Exceptions.ExceptionHandler.HandleException(ex)

        End Try

    End Sub

    Private Sub frmSupportTest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If _Flag Then
            PlaySoundAsync("sh.dat")
        End If

    End Sub
    Private Sub PlaySoundAsync(ByVal sndResource As String)
        ' The resource name travels as the pool callback's state object, so playback does not
        ' block the UI thread.
        ThreadManager.AddToThreadPool(AddressOf PlaySound, sndResource)

    End Sub
    Private Sub PlaySound(ByVal state As Object)
        Try
            ' The sound is looked up through the UpdateManager type. Any failure is swallowed, so
            ' a missing or broken sound never reaches the exception handler.
            SoundHelpers.PlaySoundResource(CStr(state), True, GetType(UpdateManager))
        Catch ex As Exception

        End Try

    End Sub
    Public WriteOnly Property Flag() As Boolean
        Set(ByVal value As Boolean)
            _Flag = value
        End Set
    End Property

    ''' <summary>
    ''' Setting Manager only stores it; the controls receive the manager only through LoadForm.
    ''' </summary>
    Private _Manager As UpdateManager
    Public Property Manager() As UpdateManager
        Get
            Return _Manager
        End Get
        Set(ByVal value As UpdateManager)
            _Manager = value
        End Set
    End Property
    Public Sub LoadForm(ByVal mgr As UpdateManager)
        Try
            _Manager = mgr

            ' Every manager is assigned before any load starts. An exception stops the remaining
            ' assignments and loads and goes to the shared handler.
            Me.CtlSelfTest1.Manager = mgr
            Me.CtlBITSManager1.Manager = mgr
            Me.CtlCacheViewer1.Manager = mgr
            Me.CtlUpdateHistoryDiag1.Manager = mgr
            Me.CtlDownloadHistory1.Manager = mgr
            Me.CtlScheduler1.Manager = mgr
            ctlLicensing1.Manager = mgr

            Me.CtlINISettings1.LoadControl()
            Me.CtlBITSManager1.LoadControl()
            Me.CtlCacheViewer1.LoadControl()
            Me.CtlScheduler1.LoadControl()
            Me.CtlDownloadHistory1.LoadControlAsync()
            Me.CtlUpdateHistoryDiag1.LoadControlAsync()
            Me.CtlLocks1.LoadControlAsync()
            ctlLicensing1.LoadControlAsync()

        Catch ex As Exception
            Exceptions.ExceptionHandler.HandleException(ex)

        End Try


    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try

            ' The self-test is stopped before Close, which then raises FormClosing and its
            ' cleanup.
            Me.CtlSelfTest1.StopTest()
            Me.Close()
        Catch ex As Exception
            Exceptions.ExceptionHandler.HandleException(ex)

        End Try
    End Sub
End Class
