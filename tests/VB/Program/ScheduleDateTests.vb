Imports System.Reflection
Imports System.Runtime.Serialization
Imports Misario.Updates

Namespace Program

    ''' <summary>
    ''' The next-occurrence date rules of frmMain.Scheduling that place the automatic install task. They read
    ''' the clock, so each expectation is worked out from the same minute the rule saw.
    ''' </summary>
    Public Class ScheduleDateTests

        ' The rules use no form state, so a form that was never constructed is enough to call them.
        Private ReadOnly _Form As Object = FormatterServices.GetUninitializedObject(GetType(PelleDor.frmMain))

        Private Function [Call](ByVal name As String, ByVal ParamArray args() As Object) As Object
            Return GetType(PelleDor.frmMain).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_Form, args)
        End Function

        ''' <summary>Calls the rule and returns its result with the minute it ran in.</summary>
        Private Function AtSameMinute(ByVal rule As Func(Of Date), ByRef nowMinute As Date) As Date
            Do
                Dim before As Date = Date.Now
                Dim result As Date = rule()
                Dim after As Date = Date.Now
                nowMinute = New Date(before.Year, before.Month, before.Day, before.Hour, before.Minute, 0)
                If after.Minute = before.Minute Then Return result
            Loop
        End Function

        <Fact>
        Public Sub NextOccurrenceOfDay_IsTheComingWeekdayAtTheTime_NextWeekWhenTodaysTimeHasPassed()
            Dim now As Date
            For Each day As DayOfWeek In [Enum].GetValues(GetType(DayOfWeek))
                For Each time As Date In {New Date(2000, 1, 1, 0, 0, 0), New Date(2000, 1, 1, 23, 59, 0)}
                    Dim d As DayOfWeek = day, t As Date = time
                    Dim result As Date = AtSameMinute(Function() CDate([Call]("GetNextOccurrenceOfDay", d, t)), now)
                    Dim expected As Date = now.Date.AddDays((CInt(day) - CInt(now.DayOfWeek) + 7) Mod 7).Add(time.TimeOfDay)
                    If expected < now Then expected = expected.AddDays(7)
                    Assert.Equal(expected, result)
                Next
            Next
        End Sub

        <Fact>
        Public Sub MonthDayInstance_LastIsTheFifthWhenTheMonthHasFive()
            ' December 2026 has five Tuesdays (1, 8, 15, 22, 29) and four Mondays (7 to 28).
            Assert.Equal(New Date(2026, 12, 29), CDate([Call]("GetMonthDayInstance", DayOfWeek.Tuesday, 12, 2026, enumMonthlyDayInstance.Last)))
            Assert.Equal(New Date(2026, 12, 28), CDate([Call]("GetMonthDayInstance", DayOfWeek.Monday, 12, 2026, enumMonthlyDayInstance.Last)))
            Assert.Equal(New Date(2026, 12, 1), CDate([Call]("GetMonthDayInstance", DayOfWeek.Tuesday, 12, 2026, enumMonthlyDayInstance.First)))
            Assert.Equal(New Date(2026, 12, 14), CDate([Call]("GetMonthDayInstance", DayOfWeek.Monday, 12, 2026, enumMonthlyDayInstance.Second)))
        End Sub

        <Fact>
        Public Sub NextOccurrenceOfMonthInstance_MovesToNextMonthOncePassed()
            Dim now As Date
            Dim time As New Date(2000, 1, 1, 0, 0, 0)
            Dim result As Date = AtSameMinute(Function() CDate([Call]("GetNextOccurrenceOfMonthInstance", DayOfWeek.Monday, enumMonthlyDayInstance.First, time)), now)
            Dim expected As Date = FirstMonday(now.Year, now.Month)
            If expected < now Then expected = FirstMonday(now.AddMonths(1).Year, now.AddMonths(1).Month)
            Assert.Equal(expected, result)
        End Sub

        Private Shared Function FirstMonday(ByVal year As Integer, ByVal month As Integer) As Date
            Dim d As New Date(year, month, 1)
            While d.DayOfWeek <> DayOfWeek.Monday
                d = d.AddDays(1)
            End While
            Return d
        End Function

        <Fact>
        Public Sub NextOccurrenceOfMonthDay_ClampsToTheMonthsLastDay()
            Dim now As Date
            Dim time As New Date(2000, 1, 1, 23, 59, 0)
            For Each day As Integer In {1, 31}
                Dim d As Integer = day
                Dim result As Date = AtSameMinute(Function() CDate([Call]("GetNextOccurrenceOfMonthDay", d, time)), now)
                Dim month As New Date(now.Year, now.Month, 1)
                Dim expected As Date = month.AddDays(Math.Min(day, Date.DaysInMonth(month.Year, month.Month)) - 1).Add(time.TimeOfDay)
                If expected < now Then
                    month = month.AddMonths(1)
                    expected = month.AddDays(Math.Min(day, Date.DaysInMonth(month.Year, month.Month)) - 1).Add(time.TimeOfDay)
                End If
                Assert.Equal(expected, result)
            Next
        End Sub

    End Class

End Namespace
