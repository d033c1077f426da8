' Wizard step whose constructor sets the interior page layout; unlike the exterior step, it does
' not call InitializeComponent.
Imports System.Runtime.InteropServices

Namespace Wizards
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class WizardBaseInternalStep
    Inherits WizardBaseStep
    Public Sub New()
        PageLayout = WizardBaseStep.enumPageLayout.InteriorPage
    End Sub
End Class
End Namespace
