Imports System.IO

''' <summary>
''' Mail-Jobs von WelleRex mit dem DRARODORMailJob-Stand-in: Statusmail aus ihrer .msg-Vorlage
''' mit den Auftragsdaten, einfache Mail aus sys_dats\MailJobTemplate.msg, danach die
''' Reminder-Übersicht über DRARODOREmailReminderAnzeige.exe.
''' </summary>
<Collection("DRARODORGlob")>
Public Class MailJobTests
    Implements IDisposable

    Private ReadOnly m_fixture As AddInFixture

    Public Sub New(fixture As AddInFixture)
        m_fixture = fixture
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", "1")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", Nothing)
    End Sub

    Private Function SentMail(subject As String) As Outlook.MailItem
        Return ArchiveJobTests.MailsIn(m_fixture, "Sent Items").FirstOrDefault(Function(m) m.Subject = subject)
    End Function

    <Fact>
    Public Sub MailJobHandler_SendsStatusAndPlainJob_ThenShowsReminderOverview()
        Dim jobs = Path.Combine(m_fixture.DrarodorFolder, "StandInData", "MailJobs")
        File.Copy(Path.Combine(jobs, "Beispiele", "Lieferstatus.xml"), Path.Combine(jobs, "Lieferstatus.xml"))
        File.Copy(Path.Combine(jobs, "Beispiele", "Nachricht.xml"), Path.Combine(jobs, "Nachricht.xml"))
        ' Ein eigener, noch nicht fälliger Reminder: die Übersicht wird gezeigt, gesendet wird er nicht.
        Dim handling = DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling
        Dim reminderMail As Outlook.MailItem = m_fixture.Session.Application.CreateItem(Outlook.OlItemType.olMailItem)
        reminderMail.Subject = "Rückfrage Lieferung"
        handling.CreateNewEmailReminder(reminderMail, New VelteRix.EmailReminderSettings("max.muster@firma.example", "chef@firma.example", Date.Now.AddDays(1), Nothing, ""))
        DRARODORGlob.EmailReminderSettings.EmailReminderOverviewAutoShow = True
        DRARODORGlob.EmailReminderSettings.EmailReminderOverviewNextShowDateTime = Date.Now.AddMinutes(-1)
        Try
            ' Wie ThisAddIn nach dem Start: der Startlauf läuft im eigenen Thread.
            Dim handler As New COAMailJobHandler()
            Assert.True(ArchiveJobTests.WaitFor(Function() SentMail("Ihr Auftrag A-2026-1001") IsNot Nothing AndAlso
                                                           DRARODORGlob.EmailReminderSettings.EmailReminderOverviewNextShowDateTime > Date.Now, 60))

            Dim status = SentMail("Status Ihres Auftrags A-2026-1001")
            Assert.Equal("max.muster@firma.example", status.SenderEmailAddress)
            Assert.Contains("Ihr Auftrag A-2026-1001 (Ihre Bestellung 4500123 vom ", status.HTMLBody)
            Assert.Contains("hat den Status 40 - versandbereit.", status.HTMLBody)
            Assert.Contains("<table><tr><td>12</td><td>0</td><td>AB-100</td>", status.HTMLBody)
            Assert.Contains("</tr><tr><td>4</td><td>2</td><td>AB-200</td>", status.HTMLBody)
            Assert.DoesNotContain("{", status.HTMLBody)
            Assert.Equal(1, status.UserProperties.Find("DRARODORNotArchivable").Value)
            Assert.Empty(Directory.GetFiles(Path.Combine(m_fixture.DrarodorFolder, "Temp"), "MailJobOrderData_*.xml"))

            Dim plain = SentMail("Ihr Auftrag A-2026-1001")
            Assert.Equal("t.berger@muster-maschinenbau.test", plain.To)
            Assert.Equal("max.muster@firma.example", plain.SenderEmailAddress)
            Assert.StartsWith("<p>Guten Tag Herr Berger, Ihr Auftrag A-2026-1001 ist in Fertigung.</p><html><body><p>Mit freundlichen Grüßen</p><p>Katrin Weber", plain.HTMLBody)
            Assert.False(DRARODORGlob.ArchivHandlingData.MultiSendOn)

            Assert.True(ArchiveJobTests.WaitFor(Function() File.ReadAllText(Path.Combine(m_fixture.DrarodorFolder, "StandInData", "log.txt")).Contains("1 von 1 Wiedervorlagen (gefiltert) angezeigt"), 30))
        Finally
            DRARODORGlob.EmailReminderSettings.EmailReminderOverviewAutoShow = False
            For Each reminder In handling.ReadAllEmailReminders().Item3.ToList
                handling.DeleteEmailReminder(reminder)
            Next
        End Try
    End Sub

End Class
