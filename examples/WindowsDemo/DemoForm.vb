Imports Misario.Windows.Controls
Imports Misario.Windows.Controls.Animation
Imports Misario.Windows.Controls.Colors
Imports Misario.Windows.Controls.ControlSizers
Imports Misario.Windows.Forms

''' <summary>
''' One form with the library's jobs: the colour dialog button, a message box, the effects
''' (each started and stopped from the list), an animated picture, all on a layout that
''' ResizeManager scales with the form.
''' </summary>
Public Class DemoForm
    Inherits Form

    Private lblTitle As New ThemedLabel
    Private lineTop As New ctlEtchedLine
    Private pnlPlay As New Panel
    Private pbLogo As New AnimatedIcon
    Private lstEffect As New ListBox
    Private lblResult As New Label
    Private strip As New ctlButtonStrip
    Private WithEvents btnStart As New Button
    Private WithEvents btnStop As New Button
    Private WithEvents btnMessage As New Button
    Private WithEvents btnColor As New ColorPickerButton
    Private _Effect As IControlAnimator
    Private _Loops As Integer

    Public Sub New()
        Me.Text = "Misario.Windows demo"
        Me.ClientSize = New Size(480, 360)
        lblTitle.SetBounds(8, 8, 464, 28)
        lblTitle.Text = "Misario.Windows controls"
        lblTitle.TextAlign = ContentAlignment.MiddleCenter
        lineTop.SetBounds(8, 40, 464, 2)
        pnlPlay.SetBounds(8, 48, 464, 200)
        pnlPlay.BackColor = Color.LightSteelBlue
        pbLogo.SetBounds(12, 12, 160, 120)
        pbLogo.SetImage(MakeFrame(Color.SeaGreen, 0))
        pnlPlay.Controls.Add(pbLogo)
        For i As Integer = 0 To 3
            Dim lbl As New Label With {.Text = "Label " & (i + 1), .AutoSize = True, .BackColor = Color.White}
            lbl.Location = New Point(200 + 60 * i, 30 + 30 * i)
            pnlPlay.Controls.Add(lbl)
        Next
        lstEffect.Items.AddRange(New Object() {"Plasma", "Water", "Fire", "Form animator", "Projectile movers", _
            "Scrambler movers", "Ripple movers", "Drop movers", "Frame loop"})
        lstEffect.SelectedIndex = 0
        lstEffect.SetBounds(8, 256, 200, 56)
        lblResult.SetBounds(216, 256, 256, 40)
        lblResult.Text = "Ready."
        btnStart.Text = "Start"
        btnStop.Text = "Stop"
        btnMessage.Text = "Message..."
        btnColor.Text = "Colour..."
        ' ResizeManager undocks and unanchors the children it scales, so all take fixed bounds.
        strip.SetBounds(0, 316, 480, 40)
        Me.Controls.AddRange(New Control() {lblTitle, lineTop, pnlPlay, lstEffect, lblResult, strip})
        strip.Controls.AddRange(New Control() {btnColor, btnMessage, btnStart, btnStop})
        AddHandler pbLogo.AnimationLoopComplete, AddressOf pbLogo_AnimationLoopComplete
        AddHandler btnColor.BackColorChanged, AddressOf btnColor_BackColorChanged
    End Sub

    ''' <summary>
    ''' Attached once the form is shown, so that the sizes it scales from are the laid-out ones.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' The effects move the panel's children themselves; the panel is scaled, its children not.
        ResizeManager.SizingExceptions(pnlPlay) = enumSizerException.DontResizeChildren
        ResizeManager.Attach(Me)
    End Sub

    Private Shared Function MakeFrame(ByVal c As Color, ByVal index As Integer) As Bitmap
        Dim b As New Bitmap(160, 120)
        Using g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.White)
            Using br As New SolidBrush(c)
                g.FillEllipse(br, 10 + index * 20, 30, 60, 60)
            End Using
            g.DrawString("frame " & index, SystemFonts.DefaultFont, Brushes.Black, 4, 4)
        End Using
        Return b
    End Function

    Private Sub Report(ByVal text As String)
        lblResult.Text = text
        Console.WriteLine(text)
    End Sub

    Private Sub btnStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStart.Click
        StopEffect()
        Select Case CStr(lstEffect.SelectedItem)
            Case "Plasma" : _Effect = New PlasmaEffect(pbLogo)
            Case "Water" : _Effect = New WaterEffect(pbLogo)
            Case "Fire" : _Effect = New FireEffect(pnlPlay)
            Case "Form animator" : _Effect = New FormAnimator(Me)
            Case "Projectile movers" : _Effect = New ControlAnimator(Of ControlProjectileMover)(pnlPlay)
            Case "Scrambler movers" : _Effect = New ControlAnimator(Of ControlScramblerMover)(pnlPlay)
            Case "Ripple movers" : _Effect = New ControlAnimator(Of ControlRippleMover)(pnlPlay)
            Case "Drop movers" : _Effect = New ControlAnimator(Of ControlDropMover)(pnlPlay)
            Case Else
                Dim frames As New List(Of AnimationFrameImage)
                For i As Integer = 0 To 4
                    frames.Add(New AnimationFrameImage(MakeFrame(Color.OrangeRed, i), 150))
                Next
                _Loops = 0
                pbLogo.SetAnimation(frames)
                Report("Frame loop started")
                Return
        End Select
        _Effect.Start()
        If TypeOf _Effect Is WaterEffect Then DirectCast(_Effect, WaterEffect).PutDrop(80, 60, 200)
        Report(CStr(lstEffect.SelectedItem) & " started")
    End Sub

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStop.Click
        StopEffect()
        Report("Stopped")
    End Sub

    Private Sub StopEffect()
        If _Effect IsNot Nothing Then _Effect.Stop()
        _Effect = Nothing
    End Sub

    ''' <summary>
    ''' The frame loop stops itself after its third loop.
    ''' </summary>
    Private Sub pbLogo_AnimationLoopComplete(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        _Loops += 1
        e.Cancel = (_Loops >= 3)
        Report("Frame loop " & _Loops & If(e.Cancel, " complete, stopped", " complete"))
    End Sub

    Private Sub btnMessage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMessage.Click
        Dim result As MsgBoxResult = FormsHelpers.MsgBox("Save the changes to the demo?", _
            MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, "Misario.Windows demo", Me)
        Report("Message box returned " & result.ToString)
    End Sub

    Private Sub btnColor_BackColorChanged(ByVal sender As Object, ByVal e As EventArgs)
        Report("Colour picked: " & btnColor.BackColor.ToString)
    End Sub

End Class

Public Module DemoMain
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New DemoForm)
    End Sub
End Module
