Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports Misario.Windows.Controls
Imports Misario.Windows.Forms

Namespace Wizards
    ''' <summary>
    ''' The wizard form. A derived form adds its steps by name in LoadSteps and names the first
    ''' one in FirstStepName. Next and Back follow the current step's NextStep and PreviousStep;
    ''' Next and Finish first let the step validate, and a cancelled validation keeps the wizard
    ''' on the step. Interior steps show their title and description in the header with the
    ''' logo; exterior steps (welcome, finish) fill the page beside the side bar.
    ''' </summary>
    <ComVisible(False)> _
    Public Class WizardBase
        Inherits Form

        Public Event LoadSteps(ByVal sender As Object, ByVal e As EventArgs)

        Protected Friend WithEvents wizardTop As New Panel
        Protected Friend WithEvents stepTitle As New Label
        Protected Friend WithEvents stepDescription As New Label
        Protected Friend WithEvents logo As New PictureBox
        Protected Friend WithEvents topLine As New ctlEtchedLine
        Protected Friend WithEvents panelStep As New Panel
        Protected Friend WithEvents sidePanel As New Panel
        Protected Friend WithEvents sideLogo As New PictureBox
        Protected Friend WithEvents wizardBottom As New Panel
        Protected Friend WithEvents bottomLine As New ctlEtchedLine
        Protected Friend WithEvents btnCancel As New Button
        Protected Friend WithEvents btnBack As New Button
        Protected Friend WithEvents btnNext As New Button
        Protected Friend WithEvents btnFinish As New Button

        Private _Steps As New WizardStepDictionary
        Private _CurrentStepName As String = ""
        Private _FirstStepName As String = ""
        Private _AllowClose As enumAllowClose = enumAllowClose.Ask
        Private _SideBarStyle As enumSideBarStyle = enumSideBarStyle.Gradient
        Private _Finished As Boolean = False

        Public Sub New()
            Me.SuspendLayout()
            Me.ClientSize = New Size(549, 375)
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.StartPosition = FormStartPosition.CenterScreen

            wizardTop.SetBounds(0, 0, 549, 64)
            wizardTop.Dock = DockStyle.Top
            wizardTop.BackColor = SystemColors.Window
            stepTitle.SetBounds(8, 6, 470, 18)
            stepTitle.Font = New Font(Me.Font, FontStyle.Bold)
            stepDescription.SetBounds(24, 26, 482, 32)
            logo.SetBounds(490, 0, 59, 64)
            logo.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            logo.SizeMode = PictureBoxSizeMode.CenterImage
            wizardTop.Controls.AddRange(New Control() {stepTitle, stepDescription, logo})
            topLine.Dock = DockStyle.Top

            ' The side bar leaves exterior pages their designed width (472 of 549).
            sidePanel.SetBounds(0, 0, 77, 269)
            sidePanel.Dock = DockStyle.Left
            sideLogo.SetBounds(0, 8, 77, 64)
            sideLogo.SizeMode = PictureBoxSizeMode.CenterImage
            sideLogo.BackColor = Color.Transparent
            sidePanel.Controls.Add(sideLogo)
            panelStep.SetBounds(0, 66, 549, 269)
            panelStep.Dock = DockStyle.Fill
            panelStep.Controls.Add(sidePanel)

            wizardBottom.SetBounds(0, 335, 549, 40)
            wizardBottom.Dock = DockStyle.Bottom
            bottomLine.Dock = DockStyle.Top
            btnCancel.SetBounds(6, 9, 75, 23)
            btnCancel.Text = "Cancel"
            btnFinish.SetBounds(466, 9, 75, 23)
            btnFinish.Text = "&Finish"
            btnNext.SetBounds(385, 9, 75, 23)
            btnNext.Text = "&Next >"
            btnBack.SetBounds(304, 9, 75, 23)
            btnBack.Text = "< &Back"
            For Each b As Button In New Button() {btnFinish, btnNext, btnBack}
                b.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Next
            wizardBottom.Controls.AddRange(New Control() {bottomLine, btnCancel, btnBack, btnNext, btnFinish})

            ' Docking runs from the back of the z-order, so the filling step panel comes first.
            Me.Controls.AddRange(New Control() {panelStep, topLine, wizardTop, wizardBottom})
            Me.CancelButton = btnCancel
            Me.ResumeLayout(False)
        End Sub

#Region "Properties"

        Public Property FirstStepName() As String
            Get
                Return _FirstStepName
            End Get
            Set(ByVal value As String)
                _FirstStepName = value
            End Set
        End Property

        Public Property LogoImage() As Image
            Get
                Return logo.Image
            End Get
            Set(ByVal value As Image)
                logo.Image = value
            End Set
        End Property

        Public Property SideBarLogo() As Image
            Get
                Return sideLogo.Image
            End Get
            Set(ByVal value As Image)
                sideLogo.Image = value
            End Set
        End Property

        Public Property SideBarStyle() As enumSideBarStyle
            Get
                Return _SideBarStyle
            End Get
            Set(ByVal value As enumSideBarStyle)
                _SideBarStyle = value
                sidePanel.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Ask: closing before Finish asks the user first.
        ''' </summary>
        Public Property AllowClose() As enumAllowClose
            Get
                Return _AllowClose
            End Get
            Set(ByVal value As enumAllowClose)
                _AllowClose = value
            End Set
        End Property

        Public ReadOnly Property CurrentStep() As WizardBaseStep
            Get
                If _CurrentStepName.Length = 0 Then Return Nothing
                Return _Steps(_CurrentStepName)
            End Get
        End Property

#End Region

#Region "Steps"

        Public Sub AddStep(ByVal name As String, ByVal wizardStep As WizardBaseStep)
            _Steps.Add(name, wizardStep)
            wizardStep.Wizard = Me
            wizardStep.Visible = False
            wizardStep.Dock = DockStyle.Fill
            panelStep.Controls.Add(wizardStep)
            ' In front of the side bar, so that the side bar docks first.
            wizardStep.BringToFront()
        End Sub

        Public Function GetStep(ByVal name As String) As WizardBaseStep
            Return _Steps(name)
        End Function

        ''' <summary>
        ''' Shows the named step; an unknown or empty name leaves the wizard where it is.
        ''' </summary>
        Protected Function MoveToStep(ByVal name As String, ByVal direction As enumStepDirection) As Boolean
            If String.IsNullOrEmpty(name) OrElse _Steps(name) Is Nothing Then Return False
            Dim target As WizardBaseStep = _Steps(name)
            Dim current As WizardBaseStep = Me.CurrentStep
            _CurrentStepName = name
            target.Visible = True
            If current IsNot Nothing AndAlso current IsNot target Then current.Visible = False
            UpdateWizard()
            target.OnShowStep(New ShowStepEventArgs(direction))
            Return True
        End Function

        ''' <summary>
        ''' Lets the current step validate; True when it may be left.
        ''' </summary>
        Private Function ValidateCurrentStep() As Boolean
            Dim e As New CancelEventArgs(False)
            If Me.CurrentStep IsNot Nothing Then Me.CurrentStep.OnValidateStep(e)
            Return Not e.Cancel
        End Function

        ''' <summary>
        ''' Shows the current step's header, page layout and buttons.
        ''' </summary>
        Friend Sub UpdateWizard()
            Dim cur As WizardBaseStep = Me.CurrentStep
            If cur Is Nothing Then Return
            Dim exterior As Boolean = (cur.PageLayout = WizardBaseStep.enumPageLayout.ExteriorPage)
            wizardTop.Visible = Not exterior
            topLine.Visible = Not exterior
            sidePanel.Visible = exterior
            stepTitle.Text = cur.StepTitle
            stepDescription.Text = cur.StepDescription
            btnBack.Enabled = Len(cur.PreviousStep) > 0
            btnNext.Enabled = Len(cur.NextStep) > 0
            btnFinish.Enabled = Len(cur.NextStep) = 0
        End Sub

#End Region

#Region "Event handlers"

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            RaiseEvent LoadSteps(Me, EventArgs.Empty)
            For Each name As String In _Steps.Keys
                _Steps(name).OnResetStep(EventArgs.Empty)
            Next
            MoveToStep(_FirstStepName, enumStepDirection.InitialStep)
        End Sub

        Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
            If Me.CurrentStep Is Nothing OrElse Not ValidateCurrentStep() Then Return
            MoveToStep(Me.CurrentStep.NextStep, enumStepDirection.NextStep)
        End Sub

        Private Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click
            If Me.CurrentStep Is Nothing Then Return
            MoveToStep(Me.CurrentStep.PreviousStep, enumStepDirection.PreviousStep)
        End Sub

        Private Sub btnFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFinish.Click
            If Not ValidateCurrentStep() Then Return
            _Finished = True
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End Sub

        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
            Me.Close()
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            If Not _Finished AndAlso _AllowClose = enumAllowClose.Ask AndAlso e.CloseReason = CloseReason.UserClosing Then
                If FormsHelpers.MsgBox("Are you sure you want to cancel this wizard?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Me.Text, Me) <> MsgBoxResult.Yes Then
                    e.Cancel = True
                End If
            End If
            If Not e.Cancel AndAlso Not _Finished Then Me.DialogResult = DialogResult.Cancel
            MyBase.OnFormClosing(e)
        End Sub

        Private Sub sidePanel_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles sidePanel.Paint
            If _SideBarStyle <> enumSideBarStyle.Gradient OrElse sidePanel.Width < 1 OrElse sidePanel.Height < 1 Then Return
            Using b As New LinearGradientBrush(sidePanel.ClientRectangle, SystemColors.ActiveCaption, SystemColors.Window, LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(b, sidePanel.ClientRectangle)
            End Using
        End Sub

#End Region

    End Class
End Namespace
