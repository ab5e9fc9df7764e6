Imports System.IO
Imports OfficeHost
Imports DRARODOR.UI.DevEx.WindowsFormsElements.FormElements

''' <summary>
''' E-Mail-Reminder-Jobs von WelleRex mit VelteRix und dem Outlook-Stand-in: Hintergrundversand,
''' Zurückstellen, Anlegen aus einer Mail und Hinzufügen einer Mail. Das Postfach hat das Konto
''' ich@firma.de; die Reminder liegen unter einem eigenen Serverpfad.
''' </summary>
<Collection("DRARODORGlob")>
Public Class EmailReminderJobTests
    Implements IDisposable

    ''' <summary>
    ''' A new folder per test instance, since xUnit creates the class again for each test; it holds
    ''' the store, the config file and the reminder files.
    ''' </summary>
    Private ReadOnly m_folder As String = Path.Combine(Path.GetTempPath(), "WelleRexReminderTests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_app As Outlook.Application
    Private ReadOnly m_handling As VelteRix.EmailReminderSettingsHandling
    ''' <summary>
    ''' Captured by the field initializers before the constructor replaces the globals; Dispose puts
    ''' them back.
    ''' </summary>
    Private ReadOnly m_oldApplication As Outlook.Application = DRARODORGlob.Application
    Private ReadOnly m_oldSettings As EmailReminderSettings = DRARODORGlob.EmailReminderSettings
    Private ReadOnly m_oldLocalPath As String = DRARODORGlob.DrarodorApp.DrarodorLocalPath
    Private ReadOnly m_oldConfigFilePath As String = DRARODORGlob.AddInData.ConfigFilePath

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(m_folder, "store"))
        File.WriteAllText(Path.Combine(m_folder, "store", "accounts.txt"), "Ich <ich@firma.de>")
        m_app = New Outlook.Application(Path.Combine(m_folder, "store"))
        ' An explorer is added so ActiveExplorer exists for Selected.
        m_app.Explorers.Add(Nothing)
        DRARODORGlob.Application = m_app
        DRARODORGlob.DrarodorApp.DrarodorLocalPath = m_folder
        DRARODORGlob.AddInData.ConfigFilePath = Path.Combine(m_folder, "config.xml")
        Dim language As New VelteRix.LanguageHelper(Nothing)
        Dim logger As New VelteRix.LoggingHelper(AddressOf DRARODORGlob.WriteLog, AddressOf DRARODORGlob.WriteSystemLog)
        ' The server path set to the test folder places all reminder files below it.
        m_handling = New VelteRix.EmailReminderSettingsHandling(language, logger, New VelteRix.PathesHelper With {.ServerPath = m_folder})
        ' The global settings make EmailReminderHandler and COAUserElements use this m_handling.
        DRARODORGlob.EmailReminderSettings = New EmailReminderSettings With {.EmailReminderLanguageHandler = language, .EmailReminderLogger = logger, .EmailReminderSettingsHandling = m_handling}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DRARODORGlob.Application = m_oldApplication
        DRARODORGlob.EmailReminderSettings = m_oldSettings
        DRARODORGlob.DrarodorApp.DrarodorLocalPath = m_oldLocalPath
        DRARODORGlob.AddInData.ConfigFilePath = m_oldConfigFilePath
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' The mail is only created, not sent or saved to a folder.
    ''' </summary>
    Private Function NewMail(subject As String) As Outlook.MailItem
        Dim mail As Outlook.MailItem = m_app.CreateItem(Outlook.OlItemType.olMailItem)
        mail.Subject = subject
        mail.HTMLBody = $"<html><body>Text zu {subject}</body></html>"
        Return mail
    End Function

    ''' <summary>
    ''' Every reminder gets the remark "Bitte erledigen" and by default the Reminder type.
    ''' </summary>
    Private Sub AddReminder(subject As String, sender As String, recipient As String, nextDate As Date, repeat As VelteRix.EmailReminderRepeatSettings, Optional type As VelteRix.EmailReminderType = VelteRix.EmailReminderType.Reminder)
        Dim settings As New VelteRix.EmailReminderSettings(sender, recipient, nextDate, repeat, "Bitte erledigen")
        settings.ReminderType = type
        m_handling.CreateNewEmailReminder(NewMail(subject), settings)
    End Sub

    ''' <summary>
    ''' Reads the files again on each call, so it shows changes made by the code under test.
    ''' </summary>
    Private Function Reminders() As List(Of VelteRix.EmailReminder)
        Return m_handling.ReadAllEmailReminders().Data.ToList
    End Function

    Private Function FolderMails(folder As Outlook.OlDefaultFolders) As List(Of Outlook.MailItem)
        Return m_app.Session.GetDefaultFolder(folder).Items.Cast(Of Outlook.MailItem).ToList
    End Function

    ''' <summary>
    ''' The selection is set on the active explorer and passed on as the ribbon control's context.
    ''' </summary>
    Private Function Selected(mail As Outlook.MailItem) As Outlook.Selection
        m_app.ActiveExplorer.SetSelection({mail})
        Return m_app.ActiveExplorer.Selection
    End Function

    ''' <summary>
    ''' Walks the whole control tree depth first, a parent before its children, so nested controls
    ''' are found too.
    ''' </summary>
    Private Shared Function Controls(Of T As Control)(parent As Control) As List(Of T)
        Dim result As New List(Of T)
        For Each child As Control In parent.Controls
            If TypeOf child Is T Then result.Add(CType(child, T))
            result.AddRange(Controls(Of T)(child))
        Next
        Return result
    End Function
    ''' <summary>
    ''' Lässt die Nachrichtenschleife laufen, bis condition gilt (Hintergrundarbeit der Übersicht).
    ''' </summary>
    Private Shared Sub PumpUntil(condition As Func(Of Boolean))
        ' Checks every 20 ms for at most 20 seconds; the final Assert fails the test on timeout.
        Dim timeout As Date = Date.Now.AddSeconds(20)
        Do Until condition() OrElse Date.Now > timeout
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.True(condition())
    End Sub
#End Region

    <Fact>
    Public Sub BackgroundJob_SendsDueReminders_NextDateOrDelete()
        ' Every week on Monday and Thursday, ending one year from today.
        Dim weekly As New VelteRix.EmailReminderRepeatSettings(Date.Today.AddYears(1), New VelteRix.EmailReminderRepeatSettingsWeekly With {.RepeatWeeks = 1, .Monday = 1, .Thursday = 1})
        AddReminder("Wöchentlich fällig", "ich@firma.de", "chef@firma.de", Date.Now.AddMinutes(-10), weekly)
        AddReminder("Einmal fällig", "ich@firma.de", "chef@firma.de", Date.Now.AddMinutes(-10), Nothing)
        AddReminder("Morgen", "ich@firma.de", "chef@firma.de", Date.Now.AddDays(1), Nothing)
        ' Another sender one hour overdue: not due, as it is neither an own account nor 24 hours
        ' late.
        AddReminder("Fremd heute", "fremd@firma.de", "chef@firma.de", Date.Now.AddHours(-1), Nothing)
        ' Another sender two days overdue, so due by the 24-hour rule.
        AddReminder("Fremd vorgestern", "fremd@firma.de", "chef@firma.de", Date.Now.AddDays(-2), Nothing)
        ' Due and from the own account, but it is of type Task, which is not sent and still
        ' remains afterwards.
        AddReminder("Aufgabe", "ich@firma.de", "chef@firma.de", Date.Now.AddHours(-1), Nothing, VelteRix.EmailReminderType.Task)

        Assert.True(New EmailReminderHandler().HandleEmailReminderAndCheckForShow(New List(Of String) From {"ich@firma.de"}))

        ' Fällig: eigenes Konto und Zeit erreicht, oder für jeden Absender 24 Stunden überfällig.
        Dim sent = FolderMails(Outlook.OlDefaultFolders.olFolderSentMail)
        ' Sorted, so the order of sending does not matter; each subject gets the reminder prefix.
        Assert.Equal({"**DRARODOR E-Mail Reminder** Einmal fällig", "**DRARODOR E-Mail Reminder** Fremd vorgestern", "**DRARODOR E-Mail Reminder** Wöchentlich fällig"}, sent.Select(Function(m) m.Subject).OrderBy(Function(s) s))
        Dim mail = sent.First(Function(m) m.Subject.EndsWith("Wöchentlich fällig"))
        Assert.Equal("chef@firma.de", mail.To)
        Assert.Equal("ich@firma.de", mail.SenderEmailAddress)
        ' The original mail is attached as Email_001.msg.
        Assert.Contains("Email_001.msg", mail.Attachments.Cast(Of Outlook.Attachment).Select(Function(a) a.FileName))
        ' In Like, each # is one digit: 8 digits, an underscore, 9 digits, then any rest ending in
        ' .xml.
        Assert.Contains(mail.Attachments.Cast(Of Outlook.Attachment), Function(a) a.FileName Like "DRARODOREmailReminder_########_#########*.xml")

        ' Ohne Wiederholung gelöscht, wöchentlich auf den nächsten Montag/Donnerstag gesetzt.
        Dim left = Reminders()
        ' The sent once-only reminders are deleted; "Morgen" and "Fremd heute" are not due yet and
        ' stay.
        Assert.Equal({"Aufgabe", "Fremd heute", "Morgen", "Wöchentlich fällig"}, left.Select(Function(r) r.Settings.EmailSubject).OrderBy(Function(s) s))
        Dim nextDate = left.Single(Function(r) r.Settings.EmailSubject = "Wöchentlich fällig").Settings.NextReminderDate.ReminderDate
        ' The next date lies within the coming week, on Monday or Thursday.
        Assert.True(nextDate > Date.Now AndAlso nextDate < Date.Now.AddDays(7))
        Assert.Contains(nextDate.DayOfWeek, {DayOfWeek.Monday, DayOfWeek.Thursday})
    End Sub

    <Fact>
    Public Sub SetBack_FromReceivedReminderMail_EachSpan()
        ' Sent to the own address, so the reminder mail arrives in the Inbox.
        AddReminder("Rückruf", "ich@firma.de", "ich@firma.de", Date.Now.AddMinutes(-1), Nothing)
        Call New EmailReminderHandler().HandleEmailReminderAndCheckForShow(New List(Of String) From {"ich@firma.de"})
        ' Once-only, so the reminder is gone after sending.
        Assert.Empty(Reminders())
        Dim received = FolderMails(Outlook.OlDefaultFolders.olFolderInbox).Single

        Dim userElements As New COAUserElements()
        Dim spans = {("MICEmailReminderSetBack15Min", TimeSpan.FromMinutes(15)), ("MICEmailReminderSetBack30Min", TimeSpan.FromMinutes(30)),
                     ("MICEmailReminderSetBack45Min", TimeSpan.FromMinutes(45)), ("MICEmailReminderSetBack1Day", TimeSpan.FromDays(1)),
                     ("MICEmailReminderSetBack7Days", TimeSpan.FromDays(7)), ("MICEmailReminderSetBack14Days", TimeSpan.FromDays(14))}
        For Each span In spans
            ' Paths known before the click identify the reminder the click creates.
            Dim known = Reminders().Select(Function(r) r.FilePath).ToList
            ' One second earlier allows for clock resolution between this line and the click.
            Dim before As Date = Date.Now.AddSeconds(-1)
            ' Each click gets a fresh copy, because setting back deletes the selected reminder
            ' mail.
            userElements.MICEmailReminderSetBack_OnClick(New HostRibbonControl(span.Item1, Selected(CType(received.Copy(), Outlook.MailItem)), Nothing))
            Dim setBack = Reminders().Single(Function(r) Not known.Contains(r.FilePath))
            ' The new date must lie between the time before the click plus the span and now plus
            ' the span.
            Assert.InRange(setBack.Settings.NextReminderDate.ReminderDate, before.Add(span.Item2), Date.Now.Add(span.Item2))
            ' The new reminder still carries the original mail file.
            Assert.Equal("Email_001.msg", setBack.Settings.MainFileData.FileDataEmail.FileNameMsg)
        Next
        ' Jede zurückgestellte Reminder-Mail ist gelöscht; nur das Original liegt noch im Posteingang.
        Assert.Single(FolderMails(Outlook.OlDefaultFolders.olFolderInbox))
    End Sub

    ''' <summary>
    ''' Zurückstellen einer Reminder-Mail ohne die angehängte Mail: Löschen der Kopie lässt die
    ''' Mail-Datei des Originals stehen.
    ''' </summary>
    <Fact>
    Public Sub SetBack_WithoutMailAttachment_DeletingTheCopyKeepsTheOriginalMail()
        Dim weekly As New VelteRix.EmailReminderRepeatSettings(Date.Today.AddYears(1), New VelteRix.EmailReminderRepeatSettingsWeekly With {.RepeatWeeks = 1, .Monday = 1, .Thursday = 1})
        AddReminder("Wiedervorlage", "ich@firma.de", "ich@firma.de", Date.Now.AddMinutes(-1), weekly)
        Call New EmailReminderHandler().HandleEmailReminderAndCheckForShow(New List(Of String) From {"ich@firma.de"})
        ' Weekly, so the sent reminder stays on disk as the original.
        Dim original = Reminders().Single
        Dim received = FolderMails(Outlook.OlDefaultFolders.olFolderInbox).Single
        ' FindIndex is zero-based and Attachments counts from 1, hence the +1.
        received.Attachments.Remove(received.Attachments.Cast(Of Outlook.Attachment).ToList.FindIndex(Function(a) a.FileName = "Email_001.msg") + 1)

        Call New COAUserElements().MICEmailReminderSetBack_OnClick(New HostRibbonControl("MICEmailReminderSetBack1Day", Selected(received), Nothing))
        Dim copy = Reminders().Single(Function(r) r.FilePath <> original.FilePath)
        Assert.True(m_handling.DeleteEmailReminder(copy).Success)
        ' The original's mail file is still there after the copy is deleted.
        Assert.True(File.Exists(original.Settings.FilePathEmailMsg))
    End Sub

    <Fact>
    Public Sub CreateFromMail_SettingsFormThenFilesAndLastRecipient()
        Dim mail = NewMail("Angebot 4711")
        ' The mail is read back from the Inbox so the selection holds the stored item.
        mail.Move(m_app.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox))
        mail = FolderMails(Outlook.OlDefaultFolders.olFolderInbox).Single

        ArchiveJobTests.WhenShown(Of VelteRix.FrmEmailReminderSettings)(Sub(form)
                                                            ' The recipient box is the only combo box that is
                                                            ' not the list type.
                                                            Dim recipient = Controls(Of DRARODORDevExComboBox)(form).Single(Function(c) Not TypeOf c Is DRARODORDevExComboBoxList)
                                                            ' Mixed case: the reminder keeps it as entered,
                                                            ' while the last-recipients list holds it in lower
                                                            ' case.
                                                            recipient.Text = "Chef@Firma.de"
                                                            ' The accept button saves the settings and closes
                                                            ' the modal form.
                                                            CType(form.AcceptButton, Button).PerformClick()
                                                        End Sub)
        Call New COAUserElements().MICEmailReminderCreate_OnClick(New HostRibbonControl("MICEmailReminderCreate", Selected(mail), Nothing))

        Dim reminder = Reminders().Single
        Assert.Equal("Chef@Firma.de", reminder.Settings.RecipientEmailAddress)
        Assert.Equal("Angebot 4711", reminder.Settings.EmailSubject)
        ' Files of a reminder lie in its own directory below the reminder path.
        Dim files As String = Path.Combine(m_handling.GetReminderPath(), reminder.Settings.DirectoryName)
        Assert.True(File.Exists(Path.Combine(files, "Email_001.msg")))
        Assert.True(File.Exists(Path.Combine(files, "Email_001.html")))
        Assert.Equal("chef@firma.de", DRARODORGlob.EmailReminderSettings.EmailReminderLastRecipientAddresses.First)
    End Sub

    <Fact>
    Public Sub AddMail_PickedInOverviewSelectMode()
        AddReminder("Projekt A", "ich@firma.de", "chef@firma.de", Date.Now.AddDays(1), Nothing)
        Dim mail = NewMail("Nachtrag zu Projekt A")
        mail.Move(m_app.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox))
        mail = FolderMails(Outlook.OlDefaultFolders.olFolderInbox).Single

        ArchiveJobTests.WhenShown(Of VelteRix.FrmEmailReminderOverview)(Sub(form)
                                                            ' Die Übersicht ist die Liste mit dem einen Reminder; die Vorschau ist noch leer.
                                                            Controls(Of DRARODORDevExImageListBox)(form).Single(Function(l) l.ItemCount = 1).SelectedIndex = 0
                                                            ' Buttons are found by their text, here the resource
                                                            ' key.
                                                            Controls(Of DRARODORDevExButton)(form).Single(Function(b) b.Text = "FrmEmailReminderOverview_ButtonTake").PerformClick()
                                                        End Sub)
        Call New COAUserElements().MICEmailReminderAdd_OnClick(New HostRibbonControl("MICEmailReminderAdd", Selected(mail), Nothing))

        Dim reminder = Reminders().Single
        Assert.Equal("Nachtrag zu Projekt A", reminder.Settings.AdditionalFiles.Single.FileDataEmail.Subject)
        ' Two attachments: the main mail and the added one.
        Assert.Equal(2, m_handling.GetAllAttachments(reminder).Count)
    End Sub

    <Fact>
    Public Sub Overview_FiltersPreviewChangeAndDelete()
        AddReminder("Eigener Reminder", "ich@firma.de", "chef@firma.de", Date.Now.AddDays(1), Nothing)
        AddReminder("Fremder Reminder", "fremd@firma.de", "chef@firma.de", Date.Now.AddDays(2), Nothing)

        ' The overview opens without blocking, so the form is found open afterwards.
        Call New COAUserElements().MICEmailReminderOverview_OnClick(New HostRibbonControl("MICEmailReminderOverview", Nothing, Nothing))
        Dim form = Application.OpenForms.OfType(Of VelteRix.FrmEmailReminderOverview).Single
        Try
            ' Vorgabe des Absenderfilters: nur eigene Adressen.
            Dim lists = Controls(Of DRARODORDevExImageListBox)(form)
            ' Only one entry, because the default sender filter shows own addresses only; the
            ' other list is the preview.
            Dim overview = lists.Single(Function(l) l.ItemCount = 1)
            Dim preview = lists.Single(Function(l) l IsNot overview)
            Dim progress = Controls(Of DRARODORDevProgressPanel)(form).Single
            overview.SelectedIndex = 0
            preview.SelectedIndex = 0
            ' The read-only multi-line box shows the body of the selected preview item.
            Assert.Contains("Text zu Eigener Reminder", Controls(Of TextBox)(form).Single(Function(t) t.ReadOnly AndAlso t.Multiline).Text)

            ArchiveJobTests.WhenShown(Of VelteRix.FrmEmailReminderSettings)(Sub(settingsForm)
                                                                Controls(Of DRARODORDevExMemoEdit)(settingsForm).Single.Text = "Geändert"
                                                                CType(settingsForm.AcceptButton, Button).PerformClick()
                                                            End Sub)
            ' The settings form opened by the change button is modal and handled by the timer
            ' registered above.
            Controls(Of DRARODORDevExButton)(form).Single(Function(b) b.Text = "FrmEmailReminderOverview_ButtonChange").PerformClick()
            ' Speichern und Neuladen laufen im Hintergrund, solange der Fortschritt sichtbar ist.
            PumpUntil(Function() Not progress.Visible)
            Assert.Equal("Geändert", Reminders().Single(Function(r) r.Settings.EmailSubject = "Eigener Reminder").Settings.Remarks)

            ' Selected again after the reload before deleting.
            overview.SelectedIndex = 0
            ' Die Rückfrage (Ja/Nein) mit Ja bestätigen: Ja ist der erste Knopf.
            ArchiveJobTests.WhenShown(Of Form)(Sub(box) box.Controls.OfType(Of Button).First.PerformClick(), Function(f) f IsNot form)
            Controls(Of DRARODORDevExButton)(form).Single(Function(b) b.Text = "FrmEmailReminderOverview_ButtonDelete").PerformClick()
            PumpUntil(Function() Not progress.Visible)
            ' Only the other sender's reminder, hidden by the filter, is left.
            Assert.Equal("Fremder Reminder", Reminders().Single.Settings.EmailSubject)
        Finally
            ' Closed in Finally so the form does not stay open for later tests.
            form.Close()
        End Try
    End Sub

End Class
