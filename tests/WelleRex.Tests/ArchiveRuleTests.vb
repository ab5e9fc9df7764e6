Imports System.IO
Imports System.Reflection

''' <summary>
''' Regeln der Archivierung: Auswertung des Ergebnisses des Archivprogramms, Wiederholung der
''' Archivierung gesendeter Mails, deren Kopie noch nicht gespeichert ist, und nachgeholte
''' Kategorie- und Flag-Änderungen.
''' </summary>
<Collection("DRARODORGlob")>
Public Class ArchiveRuleTests
    Implements IDisposable

    ''' <summary>
    ''' Shared fixture of the "DRARODORGlob" collection; these tests run one after another with the
    ''' other classes in it.
    ''' </summary>
    Private ReadOnly m_fixture As AddInFixture

    Public Sub New(fixture As AddInFixture)
        m_fixture = fixture
        ' With several matching addresses the archiving program stops instead of waiting for a
        ' choice.
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", "1")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DRARODORGlob.AddInData.ArchivFromOutlook = False
        ' Clears the choice preset that some tests set, so later tests start without it.
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", Nothing)
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", Nothing)
    End Sub

    <Fact>
    Public Sub ArchiveResult_2Archived_1And5Ignored_3Unchanged_Bit16Flagged()
        Dim archived = DRARODORGlob.GetResourceString("ui.email.category.archived")
        Dim ignored = DRARODORGlob.GetResourceString("ui.email.category.ignored")
        ' Absender → erwartete Kategorie und Flag; 3: zwei Kunden gefunden, Auswahl abgebrochen.
        Dim cases = {("Ergebnis 2", "info@muster-maschinenbau.test", "max.muster@firma.example", archived, ""),
                     ("Ergebnis 1", "jemand@unbekannt.test", "max.muster@firma.example", ignored, ""),
                     ("Ergebnis 5", "max.muster@firma.example", "max.muster@firma.example", ignored, ""),
                     ("Ergebnis 18", "maria.korn@korn-soehne.test", "max.muster@firma.example", "", "Follow up"),
                     ("Ergebnis 3", "info@muster-maschinenbau.test", "info@korn-soehne.test", "", "")}
        ' Set once for every case of the loop and cleared in Dispose.
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", "-1")
        For Each c In cases
            ' Each case gets its own mail, which ReceivedMail also selects for the context-menu
            ' click.
            Dim mail = ArchiveJobTests.ReceivedMail(m_fixture, c.Item1, c.Item2, c.Item3)
            m_fixture.Session.Click("MICDoArchive", m_fixture.Session.Explorer.Selection)
            ' Trimming ';' lets a single category compare to the plain resource text; the message
            ' names the case so a failure shows which result went wrong.
            Assert.True(c.Item4 = mail.Categories.Trim(";"c), c.Item1 & ": " & mail.Categories)
            ' Result 18 sets the follow-up flag without a category; every other case expects no
            ' flag.
            Assert.True(c.Item5 = mail.FlagRequest, c.Item1 & ": " & mail.FlagRequest)
        Next
    End Sub

    <Fact>
    Public Sub ArchiveOnSend_Result1MarksIgnored_3CancelsSend_18ArchivesAndFlags()
        DRARODORGlob.AddInData.ArchivFromOutlook = True
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", "-1")
        Dim sent As New List(Of Outlook.MailItem)
        ' The second mail has two recipients, each with its own customer, which cancels its send.
        For Each c In {("Senden 1", "jemand@unbekannt.test"), ("Senden 3", "info@muster-maschinenbau.test; info@korn-soehne.test"), ("Senden 18", "maria.korn@korn-soehne.test")}
            Dim mail = ArchiveJobTests.NewMail(m_fixture, c.Item1, c.Item2)
            ' Registered again before each Send, since each send opens its own modal dialog.
            ArchiveJobTests.WhenShown(Of FrmAskArchiv)(Sub(f) f.PbYes.PerformClick())
            mail.Send()
            sent.Add(mail)
        Next
        ' Result 1 marks the mail to get the ignored category later instead of archiving it.
        Assert.NotNull(sent(0).UserProperties.Find("DRARODORMustSetIgnoredId"))
        ' Result 3 stops the send; the mail is discarded so its inspector does not stay open.
        Assert.False(sent(1).Sent)
        sent(1).Close(Outlook.OlInspectorClose.olDiscard)
        ' Result 18 marks the mail for archiving like an archived result.
        Assert.NotNull(sent(2).UserProperties.Find("DRARODORMustArchiveId"))

        ' The cancelled mail never arrives, so a count of exactly two means both other mails have
        ' been moved back.
        Assert.True(ArchiveJobTests.WaitFor(Function() ArchiveJobTests.MailsIn(m_fixture, "Sent Items").Where(Function(m) m.Subject.StartsWith("Senden ")).Count() = 2, 20))
        Assert.Equal(DRARODORGlob.GetResourceString("ui.email.category.ignored"), sent(0).Categories.Trim(";"c))
        Assert.Equal("Follow up", sent(2).FlagRequest)
        Assert.NotEmpty(ArchiveJobTests.ArchivedFiles(m_fixture, "Senden 18"))
    End Sub

    <Fact>
    Public Sub ArchiveOnSend_SentCopyNotSavedYet_IsArchivedByALaterTimerRun()
        DRARODORGlob.AddInData.ArchivFromOutlook = True
        Dim mail = ArchiveJobTests.NewMail(m_fixture, "Nachfrage Lieferzeit", "t.berger@muster-maschinenbau.test")
        ArchiveJobTests.WhenShown(Of FrmAskArchiv)(Sub(f) f.PbYes.PerformClick())
        mail.Send()
        Dim holding = CType(mail.Parent, Outlook.MAPIFolder).Name
        ' Die gesendete Kopie ist noch nicht gespeichert, wenn der Timer zum ersten Mal läuft.
        mail.Subject = mail.Subject
        ' The check never holds, so this only pumps messages for 7 seconds, past the first timer
        ' run; the wait returns False as asserted.
        Assert.False(ArchiveJobTests.WaitFor(Function() False, 7))
        ' After that run the mail is still in the holding folder, not archived.
        Assert.Contains(ArchiveJobTests.MailsIn(m_fixture, "Sent Items/" & holding), Function(m) m.Subject = "Nachfrage Lieferzeit")
        ' Once saved, a later timer run archives the mail and moves it back.
        mail.Save()

        Assert.True(ArchiveJobTests.WaitFor(Function() ArchiveJobTests.MailsIn(m_fixture, "Sent Items").Any(Function(m) m.Subject = "Nachfrage Lieferzeit"), 15))
        Assert.NotEmpty(ArchiveJobTests.ArchivedFiles(m_fixture, "Nachfrage Lieferzeit"))
    End Sub

    <Fact>
    Public Sub QueuedChanges_AreAppliedAtStart()
        Dim flagged = ArchiveJobTests.ReceivedMail(m_fixture, "Nachholen Flag", "maria.korn@korn-soehne.test")
        Dim category = ArchiveJobTests.ReceivedMail(m_fixture, "Nachholen Kategorie", "info@muster-maschinenbau.test")
        ' The private queueing method is called by reflection; each call uses a new archiver, yet
        ' all entries reach the shared list and file, as the next checks show.
        Dim queue = GetType(COAMailArchiver).GetMethod("AddEmailChangeDataToList", BindingFlags.NonPublic Or BindingFlags.Instance)
        queue.Invoke(New COAMailArchiver, {flagged.EntryID, 18L})
        queue.Invoke(New COAMailArchiver, {category.EntryID, 2L})
        ' The same mail is queued twice, with 2 and then 3; the checks below give the outcome.
        queue.Invoke(New COAMailArchiver, {category.EntryID, 3L})
        Dim file = Path.Combine(DRARODORGlob.AddInData.AppDataPath, ArchivHandlingData.ChangingsFileName)
        Assert.Contains(category.EntryID, IO.File.ReadAllText(file))
        ' Emptying the in-memory list means the changes below can only come from the saved file.
        DRARODORGlob.ArchivHandlingData.EmailArchivingNeededChangings.Clear()

        ' Beim Start (m_StartTimer) liest ChangeArchivedEmails die gespeicherte Liste.
        GetType(ThisAddIn).GetMethod("ChangeArchivedEmails", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m_fixture.Session.AddIn, Nothing)
        Assert.Equal("Follow up", flagged.FlagRequest)
        Assert.Equal("", flagged.Categories)
        Assert.Equal(DRARODORGlob.GetResourceString("ui.email.category.archived"), category.Categories.Trim(";"c))
        Assert.Equal("", category.FlagRequest)
        ' After applying, both the in-memory list and the saved file no longer hold the entries.
        Assert.Empty(DRARODORGlob.ArchivHandlingData.EmailArchivingNeededChangings)
        Assert.DoesNotContain(category.EntryID, IO.File.ReadAllText(file))
    End Sub
End Class
