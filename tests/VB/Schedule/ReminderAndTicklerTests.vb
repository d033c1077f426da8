Imports System.Reflection
Imports System.Runtime.Serialization
Imports Misario.Updates

Namespace Schedule

    ''' <summary>
    ''' The manual-install reminder times that frmMain.ScheduleInstallerReminderTask sets for each
    ''' period, and the signed tickler files that keep the install and reminder dates (in the SYS
    ''' folder of the Updates fixture's Misario.INI).
    ''' </summary>
    <Collection("Updates")>
    Public Class ReminderAndTicklerTests

        Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

        Public Sub New(fixture As Updates.UpdatesFixture)
        End Sub

        ''' <summary>Sets a field of the form (a WithEvents field's value is kept under "_" and its name).</summary>
        Private Shared Sub SetField(o As Object, name As String, value As Object)
            Dim f As FieldInfo = If(GetType(PelleDor.frmMain).GetField(name, Flags), GetType(PelleDor.frmMain).GetField("_" & name, Flags))
            f.SetValue(o, value)
        End Sub

        <Fact>
        Public Sub ReminderFallsAtTheStartOfTheNextPeriod()
            ' A form never constructed, holding only what the method reads: manual settings and one
            ' update in the ready list.
            Dim form As Object = FormatterServices.GetUninitializedObject(GetType(PelleDor.frmMain))
            Dim settings As Settings = CType(Activator.CreateInstance(GetType(Settings), Flags, Nothing, New Object() {Nothing}, Nothing), Settings)
            settings.InstallType = enumAutoManualInstall.Manual
            Dim lv As New System.Windows.Forms.ListView
            lv.Items.Add("update")
            SetField(form, "_DatabaseSettings", settings)
            SetField(form, "lvReadyToInstall", lv)
            SetField(form, "_PastDueInstallerReminderTaskHandled", True)

            For Each period As enumReminderPeriod In [Enum].GetValues(GetType(enumReminderPeriod))
                settings.ManualReminderPeriod = period
                Dim task As PelleDor.ScheduledInstallerReminderTask = Nothing
                Dim now As Date
                Do
                    now = Date.Now
                    GetType(PelleDor.frmMain).GetMethod("ScheduleInstallerReminderTask", Flags).Invoke(form, Nothing)
                    task = CType(GetType(PelleDor.frmMain).GetField("_CurrentInstallerReminderTask", Flags).GetValue(form), PelleDor.ScheduledInstallerReminderTask)
                    task.Cancel()
                    SetField(form, "_CurrentInstallerReminderTask", Nothing)
                Loop Until Date.Now.Minute = now.Minute
                Dim m As New Date(now.Year, now.Month, now.Day, now.Hour, now.Minute, 0)
                Dim expected As Date
                Select Case period
                    Case enumReminderPeriod.Minute : expected = m.AddMinutes(1)
                    Case enumReminderPeriod.FifteenMinutes : expected = m.AddMinutes(15 - m.Minute Mod 15)
                    Case enumReminderPeriod.ThirtyMinutes : expected = m.AddMinutes(30 - m.Minute Mod 30)
                    Case enumReminderPeriod.Hour : expected = m.AddMinutes(60 - m.Minute)
                    Case enumReminderPeriod.Day : expected = m.Date.AddDays(1)
                    Case enumReminderPeriod.Week : expected = m.Date.AddDays(If((8 - m.DayOfWeek) Mod 7 = 0, 7, (8 - m.DayOfWeek) Mod 7))
                    Case enumReminderPeriod.Month : expected = New Date(m.Year, m.Month, 1).AddMonths(1)
                End Select
                ' Fractions of a second of the moment it was scheduled stay in the date.
                Assert.Equal(expected, New Date(task.ScheduleDate.Ticks - task.ScheduleDate.Ticks Mod TimeSpan.TicksPerSecond))
                ' The tickler keeps the same date.
                Dim tickler As New PelleDor.ScheduledInstallerReminderTaskTickler
                Assert.True(tickler.Load())
                Assert.Equal(task.ScheduleDate, tickler.ScheduleDate)
            Next
        End Sub

        <Fact>
        Public Sub TicklerRoundTripsItsDateAndATamperedFileCountsAsAbsent()
            For Each tickler As Object In {New PelleDor.ScheduledInstallerTaskTickler(#12/31/2026 2:00:00 AM#), New PelleDor.ScheduledInstallerReminderTaskTickler(#12/31/2026 2:00:00 AM#)}
                Assert.True(tickler.Save())
                Dim loaded As Object = Activator.CreateInstance(tickler.GetType())
                Assert.True(loaded.Load())
                Assert.Equal(#12/31/2026 2:00:00 AM#, loaded.ScheduleDate)

                File.WriteAllText(tickler.FilePath, File.ReadAllText(tickler.FilePath).Replace("2026-12-31T02:00:00", "2026-12-01T02:00:00"))
                Assert.False(loaded.Load())
                Assert.False(loaded.IsLoaded)
                Assert.True(loaded.Delete())
            Next
        End Sub

    End Class

End Namespace
