Imports System.ComponentModel
Imports System.Linq
Imports System.Drawing
Imports System.Windows.Forms
Imports Misario.Windows.Controls
Imports Misario.Windows.Controls.Animation
Imports Misario.Windows.Controls.Colors
Imports Misario.Windows.Controls.ControlSizers
Imports Misario.Windows.Forms
Imports Misario.Windows.Wizards

''' <summary>
''' Windows Forms tests run alone: the message loops of forms on parallel test threads get in
''' each other's way under Mono.
''' </summary>
<CollectionDefinition("WinForms", DisableParallelization:=True)>
Public Class WinFormsCollection
End Class

''' <summary>
''' The rules 005's jobs rest on: list item values, combo selection by value, the button strip's
''' layout, wizard navigation, the animation loop, the fire effect and the HSB colour conversion.
''' </summary>
<Collection("WinForms")>
Public Class WindowsTests

    Private Shared Sub Pump(ByVal until As Func(Of Boolean), Optional ByVal ms As Integer = 3000)
        Dim t As DateTime = DateTime.Now.AddMilliseconds(ms)
        Do While Not until() AndAlso DateTime.Now < t
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    <Fact>
    Public Sub ListBoxItemReadsTypedValuesAndFallsBack()
        Assert.Equal(2, New ListBoxItem("a", "2.5").ValueInt32)
        Assert.Equal(4, New ListBoxItem("a", 3.5).ValueInt32)
        Assert.Equal(0, New ListBoxItem("a", "x").ValueInt32)
        Assert.Equal(12.5D, New ListBoxItem("a", "12.5").ValueDec)
        Assert.Equal(DateTime.FromOADate(0), New ListBoxItem("a", "not a date").ValueDate)
        Assert.True(New ListBoxItem("a", "True").ValueBool)
        Assert.False(New ListBoxItem("a", "maybe").ValueBool)
        Assert.Equal("7", New ListBoxItem("a", 7).ValueStr)
        Assert.Equal("a", New ListBoxItem("a", 7).ToString)
    End Sub

    <Fact>
    Public Sub SelectFromItemDataMatchesByValue()
        Dim cbo As New ComboBox
        cbo.Items.Add(New ListBoxItem("One", 1))
        cbo.Items.Add(New ListBoxItem("Two", 2))
        cbo.Items.Add(New ListBoxItem("Daily", "DAILY"))
        Assert.True(FormsHelpers.SelectFromItemData(cbo, 2))
        Assert.Equal(1, cbo.SelectedIndex)
        Assert.True(FormsHelpers.SelectFromItemData(cbo, "daily"))
        Assert.Equal(2, cbo.SelectedIndex)
        ' No match, Nothing, and a value of another type all leave the selection as it was.
        Assert.False(FormsHelpers.SelectFromItemData(cbo, 9))
        Assert.False(FormsHelpers.SelectFromItemData(cbo, Nothing))
        Assert.False(FormsHelpers.SelectFromItemData(cbo, 1L))
        Assert.Equal(2, cbo.SelectedIndex)
    End Sub

    <Fact>
    Public Sub ButtonStripLaysOutItsButtonsAndTakesNothingElse()
        Using frm As New Form
            Dim strip As New ctlButtonStrip
            strip.SetBounds(0, 0, 400, 40)
            frm.Controls.Add(strip)
            Dim buttons() As Button = {New Button, New Button, New Button}
            For Each b As Button In buttons
                b.Size = New Size(75, 23)
            Next
            strip.Controls.AddRange(buttons)
            frm.Show()
            strip.PerformLayout()
            Assert.Equal(New Integer() {165, 245, 325}, buttons.Select(Function(b) b.Left).ToArray)
            Assert.All(buttons, Sub(b) Assert.Equal(17, b.Top))
            strip.HorizontalAlignment = HorizontalAlignment.Center
            Assert.Equal(New Integer() {83, 163, 243}, buttons.Select(Function(b) b.Left).ToArray)
            ' A hidden button leaves no gap.
            buttons(1).Visible = False
            Assert.Equal(New Integer() {123, 203}, {buttons(0).Left, buttons(2).Left})
            buttons(1).Visible = True
            buttons(0).Visible = False
            Assert.Equal(New Integer() {123, 203}, {buttons(1).Left, buttons(2).Left})
            Assert.Throws(Of ArgumentException)(Sub() strip.Controls.Add(New Label))
            Assert.Equal(3, strip.Controls.Count)
        End Using
    End Sub

    Private Class TestWizard
        Inherits WizardBase
        Public Steps As New Dictionary(Of String, WizardBaseInternalStep)
        Public ShownSteps As New List(Of String)
        Public Resets As Integer
        Public Block As Boolean

        Public Sub New()
            AllowClose = enumAllowClose.AlwaysAllow
            FirstStepName = "A"
            For Each name As String In {"A", "B", "C"}
                Dim s As New WizardBaseInternalStep With {.StepTitle = "Title " & name}
                AddHandler s.ShowStep, Sub(sender, e) ShownSteps.Add(name & ":" & e.Direction.ToString)
                AddHandler s.ResetStep, Sub(sender, e) Resets += 1
                Steps(name) = s
            Next
            AddHandler Steps("B").ValidateStep, Sub(sender, e) e.Cancel = Block
        End Sub

        Private Sub TestWizard_LoadSteps(sender As Object, e As EventArgs) Handles Me.LoadSteps
            Steps("A").NextStep = "B"
            Steps("B").PreviousStep = "A"
            Steps("B").NextStep = "C"
            Steps("C").PreviousStep = "B"
            For Each pair In Steps
                AddStep(pair.Key, pair.Value)
            Next
        End Sub

        Public Sub ClickNext()
            btnNext.PerformClick()
        End Sub
        Public Sub ClickBack()
            btnBack.PerformClick()
        End Sub
        Public ReadOnly Property Header As String
            Get
                Return stepTitle.Text
            End Get
        End Property
        Public ReadOnly Property CanFinish As Boolean
            Get
                Return btnFinish.Enabled
            End Get
        End Property
    End Class

    <Fact>
    Public Sub WizardFollowsTheStepsAndAFailedValidationKeepsItThere()
        Using w As New TestWizard
            w.Show()
            Assert.Equal(3, w.Resets)
            Assert.Same(w.Steps("A"), w.CurrentStep)
            Assert.Equal("Title A", w.Header)
            w.ClickNext()
            Assert.Same(w.Steps("B"), w.CurrentStep)
            w.Block = True
            w.ClickNext()
            Assert.Same(w.Steps("B"), w.CurrentStep)
            w.Block = False
            w.ClickNext()
            Assert.Same(w.Steps("C"), w.CurrentStep)
            Assert.True(w.CanFinish)
            w.ClickBack()
            Assert.Equal({"A:InitialStep", "B:NextStep", "C:NextStep", "B:PreviousStep"}, w.ShownSteps.ToArray)
            Assert.Equal("Title B", w.Header)
            Assert.False(w.CanFinish)
        End Using
    End Sub

    <Fact>
    Public Sub AnimatedIconLoopsItsFramesUntilALoopIsCancelled()
        Using frm As New Form, pb As New AnimatedIcon
            frm.Controls.Add(pb)
            frm.Show()
            Dim frames As New List(Of AnimationFrameImage)
            For i As Integer = 0 To 2
                frames.Add(New AnimationFrameImage(New Bitmap(4, 4), 10))
            Next
            Dim last As Image = frames(2).Image
            Dim loops As Integer = 0
            AddHandler pb.AnimationLoopComplete, Sub(sender, e)
                                                     loops += 1
                                                     Assert.Same(last, pb.Image)
                                                     e.Cancel = (loops = 2)
                                                 End Sub
            pb.SetAnimation(frames)
            Assert.Same(frames(0).Image, pb.Image)
            Pump(Function() Not pb.IsAnimating)
            Assert.Equal(2, loops)
            Assert.Same(last, pb.Image)
            ' A new image ends the animation and frees its frames.
            pb.SetImage(New Bitmap(2, 2))
            Assert.Null(frames(0).Image)
        End Using
    End Sub

    <Fact>
    Public Sub FireEffectStartsOnATallPictureWithoutAnError()
        Dim handled As New List(Of Exception)
        Dim onHandled As Misario.Utility.Exceptions.ExceptionHandlingEventHandler = Sub(e) handled.Add(e.Info.Exception)
        AddHandler Misario.Utility.Exceptions.ExceptionHandler.ExceptionHandled, onHandled
        Try
            Using pb As New PictureBox With {.Image = New Bitmap(40, 200)}, fire As New FireEffect(pb)
                fire.Start()
                fire.Stop()
            End Using
        Finally
            RemoveHandler Misario.Utility.Exceptions.ExceptionHandler.ExceptionHandled, onHandled
        End Try
        Assert.Empty(handled)
    End Sub

    <Fact>
    Public Sub HsbColorConvertsBothWays()
        Dim red As HsbColor = HsbColor.FromRGB(Color.FromArgb(255, 0, 0))
        Assert.Equal({0.0, 1.0, 1.0}, {red.H, red.S, red.B})
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb, New HsbColor(1 / 3, 1, 1).ToRGB.ToArgb)
        Dim grey As HsbColor = HsbColor.FromRGB(Color.FromArgb(128, 128, 128))
        Assert.Equal(0.0, grey.S)
        For Each c As Color In {Color.FromArgb(12, 200, 99), Color.FromArgb(128, 128, 128), Color.FromArgb(250, 3, 180), Color.Black}
            Assert.Equal(c.ToArgb, HsbColor.FromRGB(c).ToRGB.ToArgb)
        Next
    End Sub

    <Fact>
    Public Sub ColorPickerSelectsTheColourInTheShownGroup()
        Using p As New ColorPicker
            Dim raised As Integer = 0
            AddHandler p.ColorSelected, Sub(sender, e) raised += 1
            p.SelectedColor = Color.FromArgb(255, 0, 0)
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb, p.SelectedColor.ToArgb)
            p.SelectedColorGroup = enumColorGroup.Named
            p.SelectedColor = Color.FromArgb(255, 0, 0)
            Assert.Equal("Red", p.SelectedColor.Name)
            p.SelectedColor = Color.FromArgb(1, 2, 3)
            Assert.True(p.SelectedColor.IsEmpty)
            Assert.Equal(0, raised)
        End Using
    End Sub

    <Fact>
    Public Sub ResizeManagerKeepsTheAspectRatioAndLetsGoOnDetach()
        Using pnl As New Panel With {.Size = New Size(400, 300)}
            ResizeManager.Attach(pnl, True)
            Try
                ' The width changed most, so the height follows it.
                pnl.Size = New Size(500, 310)
                Assert.Equal(New Size(500, 375), pnl.Size)
            Finally
                ResizeManager.Detach(pnl)
            End Try
        End Using
        Using frm As New Form With {.ClientSize = New Size(300, 200)}, pnl As New Panel With {.Bounds = New Rectangle(0, 0, 200, 100)}, child As New Panel With {.Bounds = New Rectangle(10, 10, 50, 20)}
            pnl.Controls.Add(child)
            frm.Controls.Add(pnl)
            frm.Show()
            ResizeManager.Attach(pnl)
            ResizeManager.Detach(pnl)
            ' The end of a drag on the form's border no longer rescales the detached panel.
            pnl.Size = New Size(400, 200)
            GetType(Form).GetMethod("OnResizeEnd", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {EventArgs.Empty})
            Assert.Equal(New Rectangle(10, 10, 50, 20), child.Bounds)
        End Using
    End Sub

End Class
