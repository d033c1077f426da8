Imports Misario.Windows.Wizards
Imports Misario.Utility.Exceptions
Imports Misario.Windows.Forms
Imports Misario.Utility.Graphics
Imports System.ComponentModel
Imports System.Threading

Public Class frmRegister
    Inherits WizardBase

    ''' <summary>
    ''' Called after the wizard closes, whether enrollment finished or was cancelled.
    ''' </summary>
    Public Delegate Sub EnrollmentCallback()

    Private _Callback As EnrollmentCallback = Nothing
    Public Property Callback() As EnrollmentCallback
        Get
            Return _Callback
        End Get
        Set(value As EnrollmentCallback)
            _Callback = value
        End Set
    End Property
    Private Sub SetupForm()
        MyBase.Icon = IconFactory.GetIconFromResource("normal", GetType(frmRegister))
        Dim multiicon As MultiIcon = IconFactory.GetMultiIconFromResource("normal", GetType(frmRegister))

        MyBase.SideBarLogo = IconFactory.IconToAlphaBitmap(multiicon.GetIconBySize(MultiIcon.enumIconSizes.i32, ColorDepth.Depth32Bit))
        MyBase.LogoImage = IconFactory.IconToAlphaBitmap(multiicon.GetIconBySize(MultiIcon.enumIconSizes.i32, ColorDepth.Depth32Bit))

        ' Must match a key added in LoadSteps.
        FirstStepName = "RegisterIntro"

    End Sub

    Private Function SaveForm() As Boolean
        Return True
    End Function

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetupForm()
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. The callback must marshal any UI work to the UI thread.
    ''' </summary>
    Private Sub ExecuteCallback(state As Object)
        If Not _Callback Is Nothing Then
            _Callback()
        End If
    End Sub

    Private Sub frmRegister_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Queued so closing the form does not wait for the callback.
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf ExecuteCallback))
        Catch ex As Exception
            'fail gracefully
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub frmRegister_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        FormsHelpers.CenterForm(Me)
    End Sub


    ''' <summary>
    ''' Step keys must be unique and match the names the steps navigate by.
    ''' </summary>
    Private Sub frmRegister_LoadSteps(sender As System.Object, e As System.EventArgs) Handles Me.LoadSteps
        AddStep("RegisterIntro", New RegisterIntro)
        AddStep("RegisterStep1", New RegisterStep1)
        AddStep("RegisterStep2", New RegisterStep2)
    End Sub
End Class
