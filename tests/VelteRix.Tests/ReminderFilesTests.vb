Imports System.IO
Imports Microsoft.Office.Interop

''' <summary>
''' Reminder aus einer Mail anlegen, eine Mail hinzufügen und aus einer Reminder-Mail zurückstellen,
''' mit Mails aus dem Outlook-Stand-in.
''' </summary>
Public Class ReminderFilesTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets an application over its own new
    ''' server folder.
    ''' </summary>
    Private ReadOnly m_app As New Outlook.Application(TestData.NewServerPath())

    ''' <summary>
    ''' The subject is also put into the HTML body, so that the saved .html file can be checked for
    ''' it.
    ''' </summary>
    Private Function NewMail(subject As String) As Outlook.MailItem
        Dim mail As Outlook.MailItem = m_app.CreateItem(Outlook.OlItemType.olMailItem)
        mail.Subject = subject
        mail.HTMLBody = $"<html><body>{subject}</body></html>"
        Return mail
    End Function

    <Fact>
    Public Sub CreateNewThenAdd_WritesMsgHtmlAndXml()
        ' A fresh server folder, so that Single finds exactly the one reminder created here.
        Dim handling = TestData.CreateHandling(TestData.NewServerPath())
        Dim settings As New EmailReminderSettings(EmailReminderType.Reminder, "ich@firma.de", "ich@firma.de", Date.Now.AddDays(1), "")
        handling.CreateNewEmailReminder(NewMail("Angebot 4711"), settings)

        Dim reminder = handling.ReadAllEmailReminders().Data.Single
        ' The reminder's folder and its XML file share one name.
        Dim files As String = Path.Combine(handling.GetReminderPath(), reminder.Settings.DirectoryName)
        Assert.Equal(Path.GetFileNameWithoutExtension(reminder.FilePath), reminder.Settings.DirectoryName)
        Assert.True(File.Exists(Path.Combine(files, "Email_001.msg")))
        Assert.Contains("Angebot 4711", File.ReadAllText(Path.Combine(files, "Email_001.html")))
        Assert.Equal("Angebot 4711", reminder.Settings.EmailSubject)

        ' Ein neu angelegter Reminder hat noch keine weiteren Dateien; das Hinzufügen füllt sie.
        handling.AddEmailToReminder(reminder, NewMail("Nachfrage"))
        reminder = handling.ReadAllEmailReminders().Data.Single
        Assert.Equal("Email_002.msg", reminder.Settings.AdditionalFiles.Single.FileDataEmail.FileNameMsg)
        Assert.Equal("Nachfrage", reminder.Settings.AdditionalFiles.Single.FileDataEmail.Subject)
        ' The main mail comes first, then the added one, both as full paths in the reminder
        ' folder.
        Assert.Equal({Path.Combine(files, "Email_001.msg"), Path.Combine(files, "Email_002.msg")}, handling.GetAllAttachments(reminder))
    End Sub

    <Fact>
    Public Sub CreateSetBack_MakesSingleReminderDueAfterSpan()
        ' Separate source and target folders, so that the target reads back only the reminder
        ' built from the mail's attachments.
        Dim source = TestData.CreateHandling(TestData.NewServerPath())
        Dim weekly As New EmailReminderRepeatSettingsWeekly With {.RepeatWeeks = 1, .Monday = 1}
        Dim settings As New EmailReminderSettings("ich@firma.de", "ich@firma.de", Date.Now.AddDays(-1), New EmailReminderRepeatSettings(Date.Today.AddYears(1), weekly), "")
        source.CreateNewEmailReminder(NewMail("Rechnung"), settings)
        Dim sent = source.ReadAllEmailReminders().Data.Single

        ' So wie der Hintergrund-Job die Reminder-Mail baut: die MSG-Dateien und die XML als Anhang.
        Dim reminderMail = NewMail("**DRARODOR E-Mail Reminder** Rechnung")
        For Each attachment In source.GetAllAttachments(sent)
            reminderMail.Attachments.Add(attachment)
        Next
        ' The settings XML travels last, after the message files.
        reminderMail.Attachments.Add(sent.FilePath)

        Dim target = TestData.CreateHandling(TestData.NewServerPath())
        Dim before As Date = Date.Now
        Assert.True(target.CreateSetBack(reminderMail.Attachments, TimeSpan.FromMinutes(45)))

        Dim setBack = target.ReadAllEmailReminders().Data.Single
        ' Due 45 minutes after the call, allowing one second below the start and any time taken
        ' until now above.
        Assert.InRange(setBack.Settings.NextReminderDate.ReminderDate, before.AddMinutes(45).AddSeconds(-1), Date.Now.AddMinutes(45))
        Assert.Equal(setBack.Settings.NextReminderDate.ReminderDate, setBack.Settings.FirstReminderDate.ReminderDate)
        Assert.Null(setBack.Settings.ReminderRepeatSettings)
        Assert.Equal("Email_001.msg", setBack.Settings.MainFileData.FileDataEmail.FileNameMsg)
        ' The source reminder held only its main mail, so exactly one attachment is left.
        Assert.Single(target.GetAllAttachments(setBack))
    End Sub

End Class
