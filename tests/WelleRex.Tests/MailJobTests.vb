Imports System.IO

''' <summary>
''' Mail-Jobs von WelleRex mit dem DRARODORMailJob-Stand-in (Lauf frequent des Handler-Timers):
''' Statusmail aus ihrer .msg-Vorlage mit den Auftragsdaten, einfache Mail aus
''' sys_dats\MailJobTemplate.msg, danach die Reminder-Übersicht über DRARODOREmailReminderAnzeige.exe.
''' </summary>
<Collection("DRARODORGlob")>
Public Class MailJobTests
    Implements IDisposable

    Private ReadOnly m_fixture As AddInFixture

    Public Sub New(fixture As AddInFixture)
        m_fixture = fixture
        ' Set for every test instance and cleared again in Dispose, so the variable does not stay
        ' set for other test classes.
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", "1")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", Nothing)
    End Sub

    ''' <summary>
    ''' Returns the first mail in Sent Items with exactly this subject, or Nothing; tests use it as
    ''' a polling condition.
    ''' </summary>
    Private Function SentMail(subject As String) As Outlook.MailItem
        Return ArchiveJobTests.MailsIn(m_fixture, "Sent Items").FirstOrDefault(Function(m) m.Subject = subject)
    End Function

    ''' <summary>
    ''' Reads the handler's private _mailJobTimer by reflection. It polls because the handler may
    ''' not have created its timer yet, and the assertion fails if the timer never appears within
    ''' the limit of 30.
    ''' </summary>
    Private Shared Function MailJobTimer() As Timers.Timer
        Dim timer As Timers.Timer = Nothing
        Assert.True(ArchiveJobTests.WaitFor(Function()
                                                timer = GetType(COAMailJobHandler).GetField("_mailJobTimer", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(MailJobHelper.MailJobHandler)
                                                Return timer IsNot Nothing
                                            End Function, 30))
        Return timer
    End Function

    <Fact>
    Public Sub MailJobHandler_SendsStatusAndPlainJob_ThenShowsReminderOverview()
        Dim jobs = Path.Combine(m_fixture.DrarodorFolder, "StandInData", "MailJobs")
        ' The sample status job is copied unchanged. The plain job has its Lauf attribute switched
        ' from startup to frequent, so the timer run picks it up.
        File.Copy(Path.Combine(jobs, "Beispiele", "Lieferstatus.xml"), Path.Combine(jobs, "Lieferstatus.xml"))
        File.WriteAllText(Path.Combine(jobs, "Nachricht.xml"), File.ReadAllText(Path.Combine(jobs, "Beispiele", "Nachricht.xml")).Replace("Lauf=""startup""", "Lauf=""frequent"""))
        ' Ein eigener, noch nicht fälliger Reminder: die Übersicht wird gezeigt, gesendet wird er nicht.
        Dim handling = DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling
        ' The reminder mail is created through Outlook and given a due date one day ahead.
        Dim reminderMail As Outlook.MailItem = m_fixture.Session.Application.CreateItem(Outlook.OlItemType.olMailItem)
        reminderMail.Subject = "Rückfrage Lieferung"
        handling.CreateNewEmailReminder(reminderMail, New VelteRix.EmailReminderSettings("max.muster@firma.example", "chef@firma.example", Date.Now.AddDays(1), Nothing, ""))
        ' Die eigenen Adressen für den Filter der Übersicht, wie beim Anlegen eines Reminders.
        DRARODORGlob.CreateAddressInfoInDrarodorClient()
        ' Auto-show on and a next show time one minute in the past make the overview due on the
        ' next timer run.
        DRARODORGlob.EmailReminderSettings.EmailReminderOverviewAutoShow = True
        DRARODORGlob.EmailReminderSettings.EmailReminderOverviewNextShowDateTime = Date.Now.AddMinutes(-1)
        ' Der Timer des beim Start angelegten Handlers (5 Minuten) läuft für den Test gleich ab.
        Dim timer = MailJobTimer()
        ' 200 ms lets timer runs follow quickly; Finally sets it back to 5 * 60 * 1000 = 300000
        ' ms, the five minutes the handler uses.
        timer.Interval = 200
        Try
            ' Waits for both effects of the timer run: the plain mail has been sent and the next
            ' show time has moved into the future, which happens once the overview has been
            ' triggered.
            Assert.True(ArchiveJobTests.WaitFor(Function() SentMail("Ihr Auftrag A-2026-1001") IsNot Nothing AndAlso
                                                           DRARODORGlob.EmailReminderSettings.EmailReminderOverviewNextShowDateTime > Date.Now, 60))

            Dim status = SentMail("Status Ihres Auftrags A-2026-1001")
            Assert.Equal("max.muster@firma.example", status.SenderEmailAddress)
            Assert.Equal("t.berger@muster-maschinenbau.test", status.To)
            ' The order date is expected in the current culture's short date form, so this check
            ' holds on any culture.
            Assert.Contains($"Ihr Auftrag A-2026-1001 (Ihre Bestellung 4500123 vom {New Date(2026, 12, 1).ToShortDateString}) ", status.HTMLBody)
            Assert.Contains("hat den Status 40 - versandbereit.", status.HTMLBody)
            Assert.Contains("<table><tr><td>12</td><td>0</td><td>AB-100</td>", status.HTMLBody)
            Assert.Contains("</tr><tr><td>4</td><td>2</td><td>AB-200</td>", status.HTMLBody)
            ' No "{" left in the body means every placeholder in the template was replaced.
            Assert.DoesNotContain("{", status.HTMLBody)
            Assert.Equal(1, status.UserProperties.Find("DRARODORNotArchivable").Value)
            ' The temporary order data XML written for the status mail must be deleted after
            ' sending.
            Assert.Empty(Directory.GetFiles(Path.Combine(m_fixture.DrarodorFolder, "Temp"), "MailJobOrderData_*.xml"))

            Dim plain = SentMail("Ihr Auftrag A-2026-1001")
            Assert.Equal("t.berger@muster-maschinenbau.test", plain.To)
            Assert.Equal("max.muster@firma.example", plain.SenderEmailAddress)
            ' The job's own text comes first, followed by the HTML of the plain template.
            Assert.StartsWith("<p>Guten Tag Herr Berger, Ihr Auftrag A-2026-1001 ist in Fertigung.</p><html><body><p>Mit freundlichen Grüßen</p><p>Katrin Weber", plain.HTMLBody)
            Assert.False(DRARODORGlob.ArchivHandlingData.MultiSendOn)

            ' The Like pattern needs a shown count whose first digit is 1 to 9, so at least one
            ' reminder must appear in the filtered overview.
            Assert.True(ArchiveJobTests.WaitFor(Function() File.ReadAllLines(Path.Combine(m_fixture.DrarodorFolder, "StandInData", "log.txt")).
                                                    Any(Function(l) l Like "*DRARODOREmailReminderAnzeige /CheckFiltered:1 -> [1-9]* von * (gefiltert) angezeigt"), 30))
        Finally
            timer.Interval = 5 * 60 * 1000
            DRARODORGlob.EmailReminderSettings.EmailReminderOverviewAutoShow = False
            ' Deletes only reminders whose subject matches the one created here; other reminders
            ' stay untouched.
            For Each reminder In handling.ReadAllEmailReminders().Item3.Where(Function(r) r.Settings.EmailSubject = reminderMail.Subject).ToList
                handling.DeleteEmailReminder(reminder)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub MailJobHandler_SendFails_NextRunStillComes()
        Dim jobs = Path.Combine(m_fixture.DrarodorFolder, "StandInData", "MailJobs")
        Dim job = File.ReadAllText(Path.Combine(jobs, "Beispiele", "Nachricht.xml")).Replace("Lauf=""startup""", "Lauf=""frequent""")
        ' A third job built from the same sample, with receiver and subject replaced so only this
        ' one matches the refusing handler.
        File.WriteAllText(Path.Combine(jobs, "Abgelehnt.xml"), job.Replace("t.berger@muster-maschinenbau.test", "lager@abgelehnt.example").Replace("Ihr Auftrag A-2026-1001", "Abgelehnter Auftrag"))
        ' Der Versand lehnt den Empfänger ab, wie Outlook einen nicht erkannten Namen.
        Dim refuse As Outlook.ApplicationEvents_11_ItemSendEventHandler =
            Sub(item As Object, ByRef cancel As Boolean)
                ' Only mails whose To contains "abgelehnt" are refused; every other job is sent
                ' normally.
                If CType(item, Outlook.MailItem).To.Contains("abgelehnt") Then Throw New Runtime.InteropServices.COMException("Empfänger nicht erkannt")
            End Sub
        AddHandler m_fixture.Session.Application.ItemSend, refuse
        Dim timer = MailJobTimer()
        timer.Interval = 200
        Try
            ' Waiting for the job file to vanish shows the failed job was taken off the queue.
            Assert.True(ArchiveJobTests.WaitFor(Function() Not File.Exists(Path.Combine(jobs, "Abgelehnt.xml")), 30))
            ' Written only after the failure, so sending it proves the timer kept running after
            ' the exception.
            File.WriteAllText(Path.Combine(jobs, "Danach.xml"), job.Replace("Ihr Auftrag A-2026-1001", "Auftrag nach dem Fehler"))
            Assert.True(ArchiveJobTests.WaitFor(Function() SentMail("Auftrag nach dem Fehler") IsNot Nothing, 30))
        Finally
            ' Removed in Finally so the refusal does not reach other tests that share the Outlook
            ' session.
            RemoveHandler m_fixture.Session.Application.ItemSend, refuse
            timer.Interval = 5 * 60 * 1000
        End Try
    End Sub

    <Fact>
    Public Sub StatusMailData_EntryDateInGermanForm_ReadOnAnyCulture()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Under en-US the day-first value below, with a day above 12, cannot be read month-first,
        ' so the expected date proves it is parsed in the German form regardless of culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Dim data = CType(New Xml.Serialization.XmlSerializer(GetType(MailJobStatusMailContentData)).Deserialize(
                New StringReader("<MailJobOrderData><EntryDate>13.12.2026 09:30:00</EntryDate></MailJobOrderData>")), MailJobStatusMailContentData)
            Assert.Equal(New Date(2026, 12, 13, 9, 30, 0), data.EntryDate)
        Finally
            ' Restores the thread culture so later tests on this thread are not affected.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub StatusMail_SpellMarkupAndCaseOfPlaceholders_EachBlockPerPosition()
        Dim template = Path.Combine(m_fixture.Folder, "Status.msg")
        Dim data = Path.Combine(m_fixture.Folder, "MailJobOrderData_Regel.xml")
        ' The template mixes placeholder cases and wraps one name in SpellE span markup. It also
        ' uses the position block twice, once opened in lower case and closed capitalized, and
        ' once the other way round.
        File.WriteAllText(template, "<mail><subject>Regel {auftragsnr}</subject><html><![CDATA[<p>{<span class=SpellE>Anrede</span>}</p>" &
                          "{positionen}<li>{ArtikelNr} {Menge}</li>{/Positionen}|{Positionen}{artikelnr};{/positionen}]]></html></mail>")
        File.WriteAllText(data, "<MailJobOrderData><OrderNoRep>A-1</OrderNoRep><Salutation>Hallo Anna</Salutation><Positions>" &
                          "<Position><ArticleCode>X1</ArticleCode><Quantity>2</Quantity></Position>" &
                          "<Position><ArticleCode>X2</ArticleCode><Quantity>3</Quantity></Position></Positions></MailJobOrderData>")

        Call New MailJobData With {.MailJobType = "StatusEmail", .HtmlFile = template, .EmailDataXmlFilePath = data, .Receiver = "anna@kunde.example"}.Send()

        ' The span markup is stripped and names match regardless of case. Each block is repeated
        ' once per position in order: X1 then X2 gives "<li>X1 2</li><li>X2 3</li>" and "X1;X2;".
        Assert.Equal("<p>Hallo Anna</p><li>X1 2</li><li>X2 3</li>|X1;X2;", SentMail("Regel A-1").HTMLBody)
        ' Sending deletes the order data file it was given.
        Assert.False(File.Exists(data))
    End Sub

    <Fact>
    Public Sub ReminderOverview_ShownOnceUntilIntervalPassed()
        Dim log = Path.Combine(m_fixture.DrarodorFolder, "StandInData", "log.txt")
        ' Counts log lines from the overview program started with /CheckFiltered:1; each start
        ' writes one line.
        Dim shown = Function() File.ReadAllLines(log).Count(Function(l) l.Contains("DRARODOREmailReminderAnzeige /CheckFiltered:1"))
        Dim before = shown()
        DRARODORGlob.EmailReminderSettings.EmailReminderOverviewAutoShow = True
        DRARODORGlob.EmailReminderSettings.EmailReminderOverviewNextShowDateTime = Date.Now.AddMinutes(-1)
        Try
            ' Two calls in a row: the first moves the next show time forward, so the second must
            ' not start the overview again.
            DRARODORGlob.ShowEmailReminderOverview()
            DRARODORGlob.ShowEmailReminderOverview()
            Assert.True(ArchiveJobTests.WaitFor(Function() shown() > before, 30))
            ' Gives a second, unwanted start time to reach the log before the count is checked.
            Threading.Thread.Sleep(2000)
            Assert.Equal(before + 1, shown())
            ' After showing, the next show time is set about four hours ahead: within one minute
            ' before now plus four hours.
            Assert.InRange(DRARODORGlob.EmailReminderSettings.EmailReminderOverviewNextShowDateTime, Date.Now.AddHours(4).AddMinutes(-1), Date.Now.AddHours(4))
        Finally
            DRARODORGlob.EmailReminderSettings.EmailReminderOverviewAutoShow = False
        End Try
    End Sub

End Class
