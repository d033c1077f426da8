Namespace Wizards
Partial Class WizardBaseExternalStep
    Inherits Global.Misario.Windows.Wizards.WizardBaseStep

#Region "Component Designer generated code"

    ''' <summary>
    ''' Initialize the component
    ''' </summary>
    Private Sub InitializeComponent()
        SuspendLayout()
        ' 
        ' Description
        ' 
        Description.Name = "Description"
        Description.Size = New System.Drawing.Size(308, 72)
        ' 
        ' WizardBaseExternalStep
        ' 
        BackColor = System.Drawing.Color.White
        Name = "WizardBaseExternalStep"
        PageLayout = enumPageLayout.ExteriorPage
        Size = New System.Drawing.Size(324, 313)
        ResumeLayout(False)
    End Sub

#End Region
End Class
End Namespace
