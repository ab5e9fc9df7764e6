Imports System.IO

''' <summary>
''' Schreiben und Lesen der Reminder-XML über EmailReminderSettingsHandling.
''' </summary>
Public Class ReminderXmlTests

    <Fact>
    Public Sub SaveAndReadAll_KeepsSettingsAndGivesInitialsAndColors()
        ' A fresh server folder, so that ReadAllEmailReminders finds exactly the three files saved
        ' here.
        Dim handling = TestData.CreateHandling(TestData.NewServerPath())
        Dim folder As String = handling.GetReminderPath(True)
        Dim nextDate As New Date(2031, 3, 4, 9, 30, 0)
        ' Every two months in week 5 on day 7, so that the edge values of both fields are written
        ' and read back.
        Dim monthly As New EmailReminderRepeatSettingsMonthly With {.RepeatMonths = 2, .RepeatDayType = EmailReminderMonthDayType.DayOfWeek, .WeekOfTheMonth = 5, .DayOfTheWeek = 7}
        Dim settings As New EmailReminderSettings("max.muster@firma.de", "chef@firma.de", nextDate, New EmailReminderRepeatSettings(New Date(2032, 1, 1), monthly), "Bitte prüfen")
        settings.ReminderType = EmailReminderType.Task
        settings.AdditionalFiles.Add(New EmailReminderFileData(EmailReminderFileType.Email, New EmailReminderFileDataEmail("Nachtrag", "Email_002.msg", "Email_002.html", "")))
        ' Only the first save is checked for Success; the other two serve the reading and colour
        ' checks.
        Assert.True(handling.SaveEmailReminder(New EmailReminder(Path.Combine(folder, "DRARODOREmailReminder_20310304_093000000.xml"), settings, "", 0)).Success)
        Dim weekly As New EmailReminderRepeatSettingsWeekly With {.RepeatWeeks = 1, .Friday = 1}
        Dim other As New EmailReminderSettings("Anna@Firma.de", "x@y.de", nextDate, New EmailReminderRepeatSettings(New Date(2032, 1, 1), weekly), "")
        handling.SaveEmailReminder(New EmailReminder(Path.Combine(folder, "DRARODOREmailReminder_20310304_093000001.xml"), other, "", 0))
        ' The same sender as the first one in other letter case, with no repeat and no extra
        ' files.
        handling.SaveEmailReminder(New EmailReminder(Path.Combine(folder, "DRARODOREmailReminder_20310304_093000002.xml"), New EmailReminderSettings("MAX.MUSTER@firma.de", "x@y.de", nextDate, Nothing, ""), "", 0))

        Dim xml = XDocument.Load(Path.Combine(folder, "DRARODOREmailReminder_20310304_093000000.xml"))
        Assert.Equal("EmailReminderSettings", xml.Root.Name.LocalName)
        ' The weekday is stored as its number, not as a name.
        Assert.Equal("7", xml.Root.Element("ReminderRepeatSettings").Element("RepeatSettingsMonthly").Element("DayOfTheWeek").Value)

        Dim result = handling.ReadAllEmailReminders()
        Assert.True(result.Success)
        ' Sorting by path puts the file names ending in 000, 001, 002 at indexes 0, 1, 2.
        Dim reminders = result.Data.OrderBy(Function(r) r.FilePath).ToList
        Assert.Equal(3, reminders.Count)
        Dim read = reminders(0).Settings
        Assert.Equal(EmailReminderType.Task, read.ReminderType)
        Assert.Equal("chef@firma.de", read.RecipientEmailAddress)
        Assert.Equal(nextDate, read.NextReminderDate.ReminderDate)
        Assert.Equal(nextDate, read.FirstReminderDate.ReminderDate)
        Assert.Equal("Bitte prüfen", read.Remarks)
        Assert.Equal(EmailReminderRepeatType.Monthly, read.ReminderRepeatSettings.RepeatType)
        Assert.Equal(New Date(2032, 1, 1), read.ReminderRepeatSettings.RepeatEndDate)
        Assert.Equal(EmailReminderMonthDayType.DayOfWeek, read.ReminderRepeatSettings.RepeatSettingsMonthly.RepeatDayType)
        Assert.Equal(5, read.ReminderRepeatSettings.RepeatSettingsMonthly.WeekOfTheMonth)
        Assert.Equal("Email_002.msg", read.AdditionalFiles.Single.FileDataEmail.FileNameMsg)
        Assert.Equal(1, reminders(1).Settings.ReminderRepeatSettings.RepeatSettingsWeekly.Friday)
        Assert.Equal(0, reminders(1).Settings.ReminderRepeatSettings.RepeatSettingsWeekly.Monday)
        ' A reminder saved without extra files reads back with an empty list, not with Nothing.
        Assert.Empty(reminders(2).Settings.AdditionalFiles)

        ' Initialen aus den ersten Buchstaben der Adressteile, Farbe je Absender ohne Groß/Klein.
        Assert.Equal("MM", reminders(0).SenderInitials)
        ' Two letters, in upper case, from the first two parts when the address is split at dots
        ' and "@": "max.muster" gives MM, and "Anna@Firma" gives AF.
        Assert.Equal("AF", reminders(1).SenderInitials)
        ' Reminder 2's sender differs from reminder 0's only in case, so both get the same colour;
        ' another sender gets a different one.
        Assert.Equal(reminders(0).ColorId, reminders(2).ColorId)
        Assert.NotEqual(reminders(0).ColorId, reminders(1).ColorId)
    End Sub

End Class
