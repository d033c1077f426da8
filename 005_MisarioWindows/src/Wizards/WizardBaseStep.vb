Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace Wizards
    ''' <summary>
    ''' One page of a WizardBase. The wizard raises ResetStep for every step when it starts,
    ''' ShowStep when the step comes up, and ValidateStep before it moves on (Next or Finish);
    ''' a handler that sets Cancel keeps the wizard on the step. NextStep and PreviousStep name
    ''' the steps that Next and Back go to; with no NextStep the step is the last one.
    ''' </summary>
    <ComVisible(False)> _
    Public Class WizardBaseStep
        Inherits UserControl

        Public Enum enumPageLayout
            InteriorPage
            ExteriorPage
        End Enum

        Public Event ShowStep(ByVal sender As Object, ByVal e As ShowStepEventArgs)
        Public Event ResetStep(ByVal sender As Object, ByVal e As EventArgs)
        Public Event ValidateStep(ByVal sender As Object, ByVal e As CancelEventArgs)

        ''' <summary>
        ''' The description shown on the page itself; exterior pages show it, interior pages
        ''' leave it to the wizard's header.
        ''' </summary>
        Protected Friend WithEvents Description As New Label

        Private _PageLayout As enumPageLayout = enumPageLayout.InteriorPage
        Private _StepTitle As String = ""
        Private _StepDescription As String = ""
        Private _NextStep As String = ""
        Private _PreviousStep As String = ""
        Private _Wizard As WizardBase

        Public Sub New()
            Description.Location = New Point(12, 12)
            Description.Size = New Size(308, 72)
            Description.BackColor = Color.Transparent
            Description.Visible = False
            Me.Controls.Add(Description)
        End Sub

        Public Property PageLayout() As enumPageLayout
            Get
                Return _PageLayout
            End Get
            Set(ByVal value As enumPageLayout)
                _PageLayout = value
                Description.Visible = (value = enumPageLayout.ExteriorPage)
            End Set
        End Property

        <Category("Wizard")> _
        Public Property StepTitle() As String
            Get
                Return _StepTitle
            End Get
            Set(ByVal value As String)
                _StepTitle = value
                If _Wizard IsNot Nothing Then _Wizard.UpdateWizard()
            End Set
        End Property

        <Category("Wizard")> _
        Public Property StepDescription() As String
            Get
                Return _StepDescription
            End Get
            Set(ByVal value As String)
                _StepDescription = value
                If _Wizard IsNot Nothing Then _Wizard.UpdateWizard()
            End Set
        End Property

        <Category("Wizard")> _
        Public Property NextStep() As String
            Get
                Return _NextStep
            End Get
            Set(ByVal value As String)
                _NextStep = value
                If _Wizard IsNot Nothing Then _Wizard.UpdateWizard()
            End Set
        End Property

        <Category("Wizard")> _
        Public Property PreviousStep() As String
            Get
                Return _PreviousStep
            End Get
            Set(ByVal value As String)
                _PreviousStep = value
                If _Wizard IsNot Nothing Then _Wizard.UpdateWizard()
            End Set
        End Property

        ''' <summary>
        ''' The wizard the step was added to.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Wizard() As WizardBase
            Get
                Return _Wizard
            End Get
            Friend Set(ByVal value As WizardBase)
                _Wizard = value
            End Set
        End Property

        Protected Friend Overridable Sub OnShowStep(ByVal e As ShowStepEventArgs)
            RaiseEvent ShowStep(Me, e)
        End Sub

        Protected Friend Overridable Sub OnResetStep(ByVal e As EventArgs)
            RaiseEvent ResetStep(Me, e)
        End Sub

        Protected Friend Overridable Sub OnValidateStep(ByVal e As CancelEventArgs)
            RaiseEvent ValidateStep(Me, e)
        End Sub

    End Class
End Namespace
