''' <summary>
''' When the wizard shows this step, the ShowStep handler sets its next step to "RegisterStep1".
''' </summary>
Public Class RegisterIntro

    Private Sub RegisterIntro_ShowStep(sender As Object, e As Windows.Wizards.ShowStepEventArgs) Handles Me.ShowStep
        Me.NextStep = "RegisterStep1"
    End Sub
End Class
