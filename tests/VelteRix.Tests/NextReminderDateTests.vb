''' <summary>
''' Regeln von EmailReminderSettingsHandling.GetNextReminderDate. Die Daten liegen relativ zu
''' heute, weil die Berechnung immer von Date.Now ausgeht.
''' </summary>
Public Class NextReminderDateTests

    ''' <summary>
    ''' A handling object over the temp folder; these tests use only its date calculation.
    ''' </summary>
    Private ReadOnly m_handling As EmailReminderSettingsHandling = TestData.CreateHandling(IO.Path.GetTempPath())

    ''' <summary>
    ''' The stored date is the starting point of the calculation; the addresses do not matter here.
    ''' </summary>
    Private Shared Function Reminder(storedDate As Date, repeat As EmailReminderRepeatSettings) As EmailReminderSettings
        Return New EmailReminderSettings("a@b.de", "c@d.de", storedDate, repeat, "")
    End Function

    ''' <summary>
    ''' Every month, on the nth occurrence of a weekday within that month.
    ''' </summary>
    Private Shared Function Monthly(weekOfTheMonth As Integer, dayOfTheWeek As Integer) As EmailReminderRepeatSettingsMonthly
        Return New EmailReminderRepeatSettingsMonthly With {.RepeatMonths = 1, .RepeatDayType = EmailReminderMonthDayType.DayOfWeek, .WeekOfTheMonth = weekOfTheMonth, .DayOfTheWeek = dayOfTheWeek}
    End Function

    <Fact>
    Public Sub Daily_AddsNDaysUntilAfterNow_WorkDaysSkipWeekend()
        ' Every 3 days from 5 days ago at 09:00: -5 → -2 → +1; the first step after now is
        ' tomorrow at 09:00.
        Dim nDays = Reminder(Date.Today.AddDays(-5).AddHours(9), New EmailReminderRepeatSettings(Date.Today.AddYears(1), New EmailReminderRepeatSettingsDaily(EmailReminderRepeatDayType.AllNDays, 3)))
        Assert.Equal(Date.Today.AddDays(1).AddHours(9), m_handling.GetNextReminderDate(nDays))

        Dim workDays = Reminder(Date.Today.AddDays(-10).AddHours(9), New EmailReminderRepeatSettings(Date.Today.AddYears(1), New EmailReminderRepeatSettingsDaily(EmailReminderRepeatDayType.AllWorkDays, 1)))
        Dim expected As Date = Date.Today.AddHours(9)
        ' Starts at today 09:00 and steps a day while that is not after now or falls on a weekend;
        ' for a run on Saturday at 08:00 this gives Monday 09:00.
        Do While expected <= Date.Now OrElse expected.DayOfWeek = DayOfWeek.Saturday OrElse expected.DayOfWeek = DayOfWeek.Sunday
            expected = expected.AddDays(1)
        Loop
        Assert.Equal(expected, m_handling.GetNextReminderDate(workDays))
    End Sub

    <Fact>
    Public Sub Weekly_TakesSelectedDaysAndSkipsWeeks()
        Dim everyWeek As New EmailReminderRepeatSettingsWeekly With {.RepeatWeeks = 1, .Wednesday = 1, .Sunday = 1}
        Dim result = m_handling.GetNextReminderDate(Reminder(Date.Today.AddDays(-3).AddHours(9), New EmailReminderRepeatSettings(Date.Today.AddYears(1), everyWeek)))
        ' The result must lie within a week after now, on one of the two chosen days.
        Assert.True(result > Date.Now AndAlso result <= Date.Now.AddDays(7))
        Assert.Contains(result.DayOfWeek, {DayOfWeek.Wednesday, DayOfWeek.Sunday})

        ' Alle 2 Wochen mittwochs: 3 Wochen (und bis 6 Tage) zurück ergibt genau 4 Wochen später.
        Dim stored As Date = Date.Today.AddDays(-21).AddHours(9)
        ' Moves back to a Wednesday 21 to 27 days ago; +14 days is still 7 to 13 days ago, while
        ' +28 is 1 to 7 days ahead.
        Do While stored.DayOfWeek <> DayOfWeek.Wednesday
            stored = stored.AddDays(-1)
        Loop
        Dim everySecondWeek As New EmailReminderRepeatSettingsWeekly With {.RepeatWeeks = 2, .Wednesday = 1}
        Assert.Equal(stored.AddDays(28), m_handling.GetNextReminderDate(Reminder(stored, New EmailReminderRepeatSettings(Date.Today.AddYears(1), everySecondWeek))))
    End Sub

    <Fact>
    Public Sub Monthly_DayOfMonthClampsToMonthEnd_WeekdayCountsFromMonday()
        Dim dayOfMonth As New EmailReminderRepeatSettingsMonthly With {.RepeatMonths = 1, .RepeatDayType = EmailReminderMonthDayType.DayOfMonth, .DayOfTheMonth = 31}
        Dim firstOfMonth As New Date(Date.Today.Year, Date.Today.Month, 1)
        ' Day 31 is clamped to the month's last day, e.g. the 30th in a 30-day month; when that
        ' day at 09:00 has passed, the end of next month is expected.
        Dim expected As Date = firstOfMonth.AddMonths(1).AddDays(-1).AddHours(9)
        If expected <= Date.Now Then expected = firstOfMonth.AddMonths(2).AddDays(-1).AddHours(9)
        Assert.Equal(expected, m_handling.GetNextReminderDate(Reminder(firstOfMonth.AddMonths(-2).AddHours(9), New EmailReminderRepeatSettings(Date.Today.AddYears(1), dayOfMonth))))

        ' DayOfTheWeek zählt 1 = Montag … 7 = Sonntag wie im Einstellungsformular.
        Dim secondSunday = m_handling.GetNextReminderDate(Reminder(firstOfMonth.AddMonths(-1).AddHours(9), New EmailReminderRepeatSettings(Date.Today.AddYears(1), Monthly(2, 7))))
        Assert.Equal(DayOfWeek.Sunday, secondSunday.DayOfWeek)
        ' The second Sunday always falls on day 8 to 14.
        Assert.InRange(secondSunday.Day, 8, 14)
        Dim lastMonday = m_handling.GetNextReminderDate(Reminder(firstOfMonth.AddMonths(-1).AddHours(9), New EmailReminderRepeatSettings(Date.Today.AddYears(1), Monthly(5, 1))))
        Assert.Equal(DayOfWeek.Monday, lastMonday.DayOfWeek)
        ' Week 5 stands for the last such weekday: a Monday 7 days later already lies in another
        ' month, even in a month with only four Mondays.
        Assert.True(lastMonday.AddDays(7).Month <> lastMonday.Month)
        Assert.True(secondSunday > Date.Now AndAlso lastMonday > Date.Now)
    End Sub

    <Fact>
    Public Sub Yearly_DayInMonthOfYear()
        Dim yearly As New EmailReminderRepeatSettingsYearly With {.RepeatYears = 1, .Month = 2, .RepeatDayType = EmailReminderMonthDayType.DayOfMonth, .DayOfTheMonth = 29}
        Dim year As Integer = Date.Today.Year
        ' Day 29 of February is clamped, so a year with 28 February days expects February 28 at
        ' 09:00.
        Dim expected As New Date(year, 2, Math.Min(29, Date.DaysInMonth(year, 2)), 9, 0, 0)
        If expected <= Date.Now Then expected = New Date(year + 1, 2, Math.Min(29, Date.DaysInMonth(year + 1, 2)), 9, 0, 0)
        ' Starts two years back, with an end date three years ahead, so the end date does not cut
        ' the series short.
        Assert.Equal(expected, m_handling.GetNextReminderDate(Reminder(New Date(year - 2, 1, 1, 9, 0, 0), New EmailReminderRepeatSettings(Date.Today.AddYears(3), yearly))))
    End Sub

    <Fact>
    Public Sub EndDatePassedOrNoRepeat_GivesDateInThePast()
        Dim ended = Reminder(Date.Today.AddDays(-3).AddHours(9), New EmailReminderRepeatSettings(Date.Today.AddDays(-1), New EmailReminderRepeatSettingsDaily(EmailReminderRepeatDayType.AllNDays, 1)))
        ' The end date was yesterday, so the result stays in the past; with True as the second
        ' argument, the call still returns a date after now.
        Assert.True(m_handling.GetNextReminderDate(ended) < Date.Now)
        Assert.True(m_handling.GetNextReminderDate(ended, True) > Date.Now)
        ' Without repeat settings, a stored date that has passed is returned as a past date.
        Assert.True(m_handling.GetNextReminderDate(Reminder(Date.Today.AddHours(-3), Nothing)) < Date.Now)
    End Sub

End Class
