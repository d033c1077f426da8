' Wizard step that, once constructed, uses the exterior page layout; the layout is set after
' InitializeComponent runs.
Namespace Wizards
<System.Runtime.InteropServices.ComVisible(False)> _
Partial Public Class WizardBaseExternalStep
    Inherits WizardBaseStep
    Public Sub New()
        InitializeComponent()
        PageLayout = WizardBaseStep.enumPageLayout.ExteriorPage
    End Sub
End Class
End Namespace
