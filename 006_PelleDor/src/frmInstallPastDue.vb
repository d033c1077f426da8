' Asks the user, after a missed scheduled install of updates, whether to install now or later. The
' caller sets ScheduleDate to fill the prompt, shows the form modally, then reads Response. OK and
' Cancel only set DialogResult.
Imports Misario.Utility
Imports Misario.Utility.Graphics
Imports Misario.Utility.Exceptions
Imports Misario.Updates
Public Class frmInstallPastDue

    Const MSG As String = "The Misario Update Service was scheduled to install important updates to your Misario software on <%ScheduleDate%>, but was not running at the time. "


    Public WriteOnly Property ScheduleDate() As DateTime
        Set(ByVal value As DateTime)
            ' The placeholder becomes the long date, then " at ", then the long time.
            lblPrompt.Text = MSG.Replace("<%ScheduleDate%>", value.ToLongDateString & " at " & value.ToLongTimeString)
        End Set
    End Property


    Public Enum enumResponse
        InstallNow
        DoNotInstallNow
    End Enum

    Public Property Response() As enumResponse
        Get
            ' If neither button is checked, the getter ends without a Return and yields the enum
            ' default, InstallNow.
            If rdoInstallNow.Checked Then Return enumResponse.InstallNow
            If rdoInstallLater.Checked Then Return enumResponse.DoNotInstallNow

        End Get
        Set(ByVal value As enumResponse)
            ' Each button takes a comparison result, so one call checks one button and clears the
            ' other.
            rdoInstallNow.Checked = value = enumResponse.InstallNow
            rdoInstallLater.Checked = value = enumResponse.DoNotInstallNow
        End Set
    End Property

    Private Sub SetupForm()
        Try
            ' Icon load errors go to the handler, so the form still opens.
            Me.Icon = IconFactory.GetIconFromResource("normal", Graphics.MultiIcon.enumIconSizes.SmallIcon, GetType(ctlCustomerInfo))

            pbStatusIcon.SetIcon(IconFactory.GetIconFromResource("Green01", Graphics.MultiIcon.enumIconSizes.LargeIcon, GetType(ctlCustomerInfo)))

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub
    Private Sub frmInstallPastDue_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Must follow InitializeComponent, because SetupForm uses the designer-created
        ' pbStatusIcon.
        SetupForm()

    End Sub
End Class
