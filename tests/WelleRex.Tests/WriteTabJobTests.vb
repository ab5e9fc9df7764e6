Imports System.IO
Imports System.Runtime.InteropServices
Imports OfficeHost
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' Jobs des DRARODOR-Schreiben-Tabs einer neuen Mail im Outlook-Host: jeder Knopf wird über das
''' onAction des Menüband-XML mit dem Inspector als Kontext geklickt, Dialoge beantwortet der Test
''' wie ein Benutzer. Die ERP-Auswahl trifft DRARODOR_STANDIN_CHOICE, Daten aus
''' StandInData/Stammdaten.xml des Stand-ins.
''' </summary>
<Collection("DRARODORGlob")>
Partial Public Class WriteTabJobTests
    Implements IDisposable

    ''' <summary>
    ''' Shared collection fixture; the same add-in host and log are used by every test in the
    ''' "DRARODORGlob" collection.
    ''' </summary>
    Private ReadOnly m_fixture As AddInFixture
    Private ReadOnly m_session As OutlookSession
    ''' <summary>
    ''' Number of log lines that existed when this test started; NewLogLines skips them, so
    ''' assertions only see what this test caused.
    ''' </summary>
    Private ReadOnly m_logStart As Integer

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this constructor and Dispose run around every
    ''' single test.
    ''' </summary>
    Public Sub New(fixture As AddInFixture)
        m_fixture = fixture
        m_session = fixture.Session
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", "1")
        m_logStart = m_fixture.LogLines().Count
    End Sub

    ''' <summary>
    ''' Resets the global archive flag and the environment variables the tests set, and discards
    ''' every open inspector, so no mail window or setting leaks into the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        DRARODORGlob.AddInData.ArchivFromOutlook = False
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", Nothing)
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", Nothing)
        For Each insp As Outlook.Inspector In m_session.Application.Inspectors
            insp.Close(Outlook.OlInspectorClose.olDiscard)
        Next
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' Neue Mail im Inspector; body mit "&lt;html" wird HTML, sonst tippt der Benutzer ihn ein
    ''' (Cursor am Ende).
    ''' </summary>
    Private Function NewMail(subject As String, body As String, ParamArray recipients As String()) As Outlook.Inspector
        ' Opens an empty compose window from the host session and fills it before any button is
        ' clicked.
        Dim insp = m_session.NewMailInspector()
        Dim mail = CType(insp.CurrentItem, Outlook.MailItem)
        mail.Subject = subject
        For Each recipient In recipients
            mail.Recipients.Add(recipient)
        Next
        ' The check is case-sensitive: only a body beginning exactly with "<html" is set as HTML;
        ' anything else goes through the Word editor as typed text.
        If body.StartsWith("<html") Then
            mail.HTMLBody = body
        Else
            Dim doc = CType(insp.WordEditor, Word.Document)
            doc.SetText(body)
            ' Puts the cursor at the end of the content, so jobs that insert at the cursor append
            ' after the typed text.
            doc.Selection.Start = doc.Content.End
        End If
        Return insp
    End Function

    ''' <summary>
    ''' Klick auf einen Knopf des Schreiben-Tabs, wie ihn das Inspector-Menüband ausführt.
    ''' </summary>
    Private Sub Click(controlId As String, insp As Outlook.Inspector)
        ' Looks the control up in the compose ribbon XML by id and asserts it is visible for this
        ' inspector before running its onAction. A hidden button therefore fails the test, with
        ' its id as the message, instead of being clicked anyway.
        Dim ribbon = m_session.RibbonFor(OutlookSession.ComposeRibbonId)
        Dim control = ribbon.Xml.Find(controlId)
        Assert.True(ribbon.IsVisible(control, insp), controlId)
        ribbon.OnAction(control, insp)
    End Sub

    Private Function NewLogLines() As List(Of String)
        ' Skips the lines counted in the constructor, so earlier tests' log output cannot satisfy
        ' an assertion.
        Return m_fixture.LogLines().Skip(m_logStart).ToList()
    End Function

    ' Gesendete Elemente samt Unterordnern (die Archivierung beim Senden legt dort ab).
    Private Function SentMails(subjectPart As String) As List(Of Outlook.MailItem)
        ' Searches Sent Items and its direct subfolders, one level deep, because archiving on send
        ' files mails there; the match is a substring of the subject.
        Dim sent = m_session.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
        Return sent.Items.Cast(Of Outlook.MailItem).Concat(sent.Folders.Cast(Of Outlook.MAPIFolder).SelectMany(Function(f) f.Items.Cast(Of Outlook.MailItem))).
            Where(Function(m) m.Subject.Contains(subjectPart)).ToList()
    End Function

    Private Shared Function Address(mail As Outlook.MailItem) As String
        ' Joins all recipient addresses with ";". Tests use the result as a dictionary key, so two
        ' sent mails with the same recipients make ToDictionary throw and the test fail.
        Return String.Join(";", mail.Recipients.Cast(Of Outlook.Recipient).Select(Function(r) r.Address))
    End Function

    Private Shared Function Cells(grid As DataGridView, column As Integer) As List(Of String)
        ' Reads one column of every grid row as text; an empty cell becomes "" so lists compare
        ' cleanly.
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) If(CStr(r.Cells(column).Value), "")).ToList()
    End Function

    ''' <summary>
    ''' Beantwortet die Dialoge eines Jobs der Reihe nach, sobald der nächste sichtbar ist. Texte der
    ''' Meldungen landen in Seen; eine unerwartete Meldung wird notiert und geschlossen.
    ''' </summary>
    Private Class Dialogs
        ''' <summary>
        ''' Expected dialogs in the order they must appear; each tick tests only the head of the
        ''' queue, so a dialog that shows up out of order is not answered by its step.
        ''' </summary>
        Private ReadOnly m_steps As New Queue(Of (Match As Func(Of Form, Boolean), Act As Action(Of Form)))
        ''' <summary>
        ''' Forms already answered or closed by Tick; they can stay visible until their posted
        ''' action runs, and must not be matched a second time.
        ''' </summary>
        Private ReadOnly m_done As New List(Of Form)
        ''' <summary>
        ''' Deadline set by Run; once passed, Tick closes every visible form.
        ''' </summary>
        Private m_until As Date
        ''' <summary>
        ''' Message texts in the order they were answered, plus entries starting with "Unerwartet"
        ''' or "Zeitüberschreitung" that make Run fail.
        ''' </summary>
        Public ReadOnly Seen As New List(Of String)

        ''' <summary>
        ''' Matches by TypeOf, so a form of a type derived from T also matches, and then hands it to
        ''' the action as T.
        ''' </summary>
        Public Function Answer(Of T As Form)(act As Action(Of T)) As Dialogs
            m_steps.Enqueue((Function(f) TypeOf f Is T, Sub(f) act(CType(f, T))))
            Return Me
        End Function

        ''' <summary>
        ''' Matches any message box, records its text before pressing, then presses the button whose
        ''' caption is exactly the given text.
        ''' </summary>
        Public Function Message(button As String) As Dialogs
            m_steps.Enqueue((AddressOf IsMessage, Sub(f)
                                                      Seen.Add(ArchiveJobTests.MessageText(f))
                                                      Press(f, button)
                                                  End Sub))
            Return Me
        End Function

        ''' <summary>
        ''' Matches a form whose type name contains "CommonDialog". Single on the plain ComboBox
        ''' type with DropDown style, and on the "Open" button, throws if there are none or several.
        ''' </summary>
        Public Function FileName(file As String) As Dialogs
            m_steps.Enqueue((Function(f) f.GetType().FullName.Contains("CommonDialog"),
                             Sub(f)
                                 All(f).OfType(Of ComboBox).Single(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                 All(f).OfType(Of Button).Single(Function(b) b.Text = "Open").PerformClick()
                             End Sub))
            Return Me
        End Function

        ''' <summary>
        ''' The Windows Forms timer ticks on the UI thread only while messages are pumped, i.e.
        ''' while the job waits in a modal dialog. The 60-second deadline counts from the start of
        ''' the job.
        ''' </summary>
        Public Sub Run(job As Action)
            m_until = Date.Now.AddSeconds(60)
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, AddressOf Tick
            timer.Start()
            ' The timer is stopped even when the job throws; the exception then leaves Run without
            ' reaching the final assertion.
            Try
                job()
            Finally
                timer.Stop()
            End Try
            ' After the job, every queued step must have been used and no unexpected or timed-out
            ' message may have been seen; the failure text lists the leftover count and everything
            ' seen.
            Assert.True(m_steps.Count = 0 AndAlso Not Seen.Any(Function(s) s.StartsWith("Unerwartet") OrElse s.StartsWith("Zeitüberschreitung")),
                        "Nicht erschienene Dialoge: " & m_steps.Count & "; gesehen: " & String.Join(" | ", Seen))
        End Sub

        Private Sub Tick(sender As Object, e As EventArgs)
            ' Only visible forms not handled yet are candidates for matching.
            Dim open = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso Not m_done.Contains(f)).ToList()
            If Date.Now > m_until Then
                ' Ein Dialog blieb stehen: schließen, damit der Test scheitert statt zu hängen.
                For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible).ToList()
                    Seen.Add("Zeitüberschreitung: " & f.Text)
                    f.Close()
                Next
                Return
            End If
            ' Only the queue head is tried, against the first open form it matches.
            Dim form = If(m_steps.Count = 0, Nothing, open.FirstOrDefault(m_steps.Peek().Match))
            ' Die Antwort läuft nach dem Tick: öffnet sie selbst einen Dialog, tickt der Timer weiter.
            If form IsNot Nothing Then
                ' The form is marked handled before the posted action runs, so the next tick
                ' ignores it while it is still visible.
                m_done.Add(form)
                Dim act = m_steps.Dequeue().Act
                form.BeginInvoke(Sub() act(form))
            ElseIf open.Any(AddressOf IsMessage) Then
                form = open.First(AddressOf IsMessage)
                m_done.Add(form)
                Seen.Add("Unerwartet: " & ArchiveJobTests.MessageText(form))
                ' An unplanned message box gets its first button in depth-first control order
                ' pressed, and its text is recorded as unexpected. Other unplanned forms are left
                ' open until the deadline.
                form.BeginInvoke(Sub() Press(form, All(form).OfType(Of Button).First().Text))
            End If
        End Sub

        Private Shared Function IsMessage(f As Form) As Boolean
            ' Message boxes are recognised only by this type name.
            Return f.GetType().Name = "MessageBoxForm"
        End Function

        Private Shared Sub Press(f As Form, button As String)
            ' First throws if no button caption equals the text exactly.
            All(f).OfType(Of Button).First(Function(b) b.Text = button).PerformClick()
        End Sub

        Private Shared Function All(parent As Control) As IEnumerable(Of Control)
            ' Walks the control tree depth-first: each control is followed by all of its
            ' descendants, at any depth.
            Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(All(c)))
        End Function
    End Class
#End Region

    <Fact>
    Public Sub Inquiry_SelectSuppliersThenSend_OneMailPerRecipientWithSalutation_ArchivedAsMultiSend()
        ' Ein Ansprechpartner (Anrede des Ansprechpartners) und ein Lieferant ohne Ansprechpartner;
        ' Archivierung beim Senden: nur die erste Mail fragt, die zweite übernimmt die Antworten.
        DRARODORGlob.AddInData.ArchivFromOutlook = True
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", "Jens Petersen;Farbenwerk Süd GmbH")
        ' Eine Adresse im An-Feld der offenen Mail bekommt keine der Kopien.
        Dim insp = NewMail("Anfrage Flanschlager 55 mm", "<html><body><p>bitte senden Sie uns ein Angebot.</p></body></html>", "einkauf@firma.example")
        ' Supplier selection finishes asynchronously; the log line naming the recipients file
        ' shows it is written before Send is clicked.
        Click("COIWriteButtonInquirySelectSupplier", insp)
        Assert.True(ArchiveJobTests.WaitFor(Function() NewLogLines().Any(Function(l) l.Contains("DRARODORAnfrageEmailRecipients.xml:"))))

        Dim listed As List(Of String) = Nothing
        ' Expected order: recipients grid (column 2 holds the addresses), the archive form, two
        ' Yes questions, then the OK confirmation. Only the three message texts reach Seen.
        Dim dialogs = New Dialogs().Answer(Of FrmEmailRecipients)(Sub(f)
                                                                       listed = Cells(f.DgRecipients, 2)
                                                                       f.CmdOk.PerformClick()
                                                                   End Sub).
            Answer(Of FrmAskArchiv)(Sub(f) f.PbYes.PerformClick()).Message("Yes").Message("Yes").Message("OK")
        dialogs.Run(Sub() Click("COIWriteButtonInquirySend", insp))

        ' The contact person's own address is used for the first entry; the supplier without a
        ' contact gets its general address.
        Assert.Equal({"j.petersen@stahlhandel-nord.test", "info@farbenwerk-sued.test"}, listed)
        ' Message texts are compared with the resource strings, in the order shown.
        Assert.Equal({"ui.multiEmail.askAutoArchiv", "ui.multiEmail.askCreateUserTask", "ui.frmRecipients.emailsAreSent"}.Select(AddressOf DRARODORGlob.GetResourceString), dialogs.Seen)
        Assert.Contains(NewLogLines(), Function(l) l.Contains("""Anfrage Flanschlager 55 mm"": Lieferant 70001 Stahlhandel Nord GmbH vorgemerkt"))
        Assert.Contains(NewLogLines(), Function(l) l.Contains("""Anfrage Flanschlager 55 mm"": Lieferant 70003 Farbenwerk Süd GmbH vorgemerkt"))
        ' Keyed by address; each copy has a single recipient, and a duplicate would make
        ' ToDictionary throw.
        Dim sent = SentMails("Anfrage Flanschlager 55 mm").ToDictionary(AddressOf Address)
        Assert.Equal(2, sent.Count)
        ' In the pattern, "?" makes the comma after the salutation optional and "\." matches a
        ' literal dot. The salutation comes before the original text, followed by two line breaks.
        Assert.Matches("<body><p>Sehr geehrter Herr Petersen,?<br><br>bitte senden Sie uns ein Angebot\.", sent("j.petersen@stahlhandel-nord.test").HTMLBody)
        Assert.Matches("<body><p>Sehr geehrte Damen und Herren,?<br><br>bitte senden", sent("info@farbenwerk-sued.test").HTMLBody)
        ' The compose window itself is closed after the copies are sent.
        Assert.True(insp.IsClosed)
        Assert.False(DRARODORGlob.ArchivHandlingData.MultiSendOn)
        ' m_ArchiveTimer archiviert die Dateien nach und legt beide Mails zurück nach "Gesendete Elemente".
        Assert.True(ArchiveJobTests.WaitFor(Function() SentMails("Anfrage Flanschlager 55 mm").Where(Function(m) CType(m.Parent, Outlook.MAPIFolder).Name = "Sent Items").Count = 2))
        ' One "archiviert" log line for each supplier.
        Assert.Equal(2, NewLogLines().Where(Function(l) l.Contains("""Anfrage Flanschlager 55 mm"": Lieferant") AndAlso l.Contains(" archiviert")).Count)
    End Sub

    <Fact>
    Public Sub Inquiry_SendRefused_ErrorShown_MailStaysOpen()
        ' Saves the archive flag and restores it in Finally, even if the job throws.
        Dim archiv = DRARODORGlob.AddInData.ArchivFromOutlook
        DRARODORGlob.AddInData.ArchivFromOutlook = False
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", "Jens Petersen;Farbenwerk Süd GmbH")
        Dim insp = NewMail("Anfrage Lager 60 mm", "<html><body><p>bitte senden Sie uns ein Angebot.</p></body></html>")
        Click("COIWriteButtonInquirySelectSupplier", insp)
        Assert.True(ArchiveJobTests.WaitFor(Function() NewLogLines().Any(Function(l) l.Contains("DRARODORAnfrageEmailRecipients.xml:"))))
        ' The handler throws for the mail to the farbenwerk address, so only that send fails.
        Dim refuse As Outlook.ApplicationEvents_11_ItemSendEventHandler =
            Sub(item As Object, ByRef cancel As Boolean)
                If Address(CType(item, Outlook.MailItem)).Contains("farbenwerk") Then Throw New COMException("Empfänger nicht erkannt")
            End Sub
        AddHandler m_session.Application.ItemSend, refuse
        ' Archiving is off, so the only message expected after the recipients grid is the single
        ' OK.
        Dim dialogs = New Dialogs().Answer(Of FrmEmailRecipients)(Sub(f) f.CmdOk.PerformClick()).Message("OK")
        Try
            dialogs.Run(Sub() Click("COIWriteButtonInquirySend", insp))
        Finally
            ' The handler is removed even on failure, so later tests' sends are not refused.
            RemoveHandler m_session.Application.ItemSend, refuse
            DRARODORGlob.AddInData.ArchivFromOutlook = archiv
        End Try

        ' The only message shown is the exception text.
        Assert.Equal({"Empfänger nicht erkannt"}, dialogs.Seen)
        Assert.False(insp.IsClosed)
        ' The multi-send flag is reset after a failed send as well.
        Assert.False(DRARODORGlob.ArchivHandlingData.MultiSendOn)
    End Sub

    <Fact>
    Public Sub Newsletter_ListNotReadable_ProgressWindowClosed()
        Dim list = Path.Combine(m_fixture.Folder, "Newsletter.xlsx")
        ' A file named .xlsx with only four bytes in it, which cannot be read as a list.
        File.WriteAllBytes(list, {&H50, &H4B, 3, 4})
        Dim insp = NewMail("Neuheiten", "<html><body><p>Neues.</p></body></html>")
        Dim dialogs = New Dialogs().Answer(Of FrmNewsletterInfo)(Sub(f) f.CmdOk.PerformClick()).FileName(list)
        ' The COMException escapes the job, passes through Run's Finally and fails the Click, so
        ' Run's own assertion is never reached.
        Assert.Throws(Of COMException)(Sub() dialogs.Run(Sub() Click("COIWriteButtonSendNewsletter", insp)))
        ' The progress window must not be left visible after the failure.
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) f.Visible AndAlso f.GetType().Name = "FrmProgress")
    End Sub

    <Theory>
    <InlineData(1)>
    <InlineData(8)>
    Public Sub Newsletter_FromListWithHeaderRow_PlaceholdersFilled_FailedRowsListed(headerRow As Integer)
        Dim list = Path.Combine(m_fixture.Folder, $"Newsletter{headerRow}.csv")
        Dim lines As New List(Of String)
        ' With headerRow 8, a title line and six empty lines come first, so the header is the
        ' eighth line of the file.
        If headerRow = 8 Then lines.AddRange({"Kundenliste Hausmesse", "", "", "", "", "", ""})
        ' The quoted name contains the ";" separator and must stay one field. Betreff is filled
        ' only for that row, and the last row has no valid address.
        lines.AddRange({"Name1;AnredeBrief;Adressfeld;eMail;Betreff;Ort",
                        "Beispiel Maschinenbau GmbH;Sehr geehrte Frau Einkauf;Musterstraße 5;einkauf@beispiel.example;;Kassel",
                        "Handel Nord KG;Sehr geehrter Herr Lager;Hafenweg 12;lager@abgelehnt.example;;Kiel",
                        """Müller; Söhne OHG"";Sehr geehrte Damen und Herren;Am Markt 1;info@mueller.example;Einladung Hausmesse " & headerRow & ";Ulm",
                        "Ohne Adresse;Hallo;;keine-adresse;;Bonn"})
        File.WriteAllLines(list, lines)
        ' $Name1$ in the subject is replaced per row from the Name1 column.
        Dim subject = $"Neues für $Name1$ ({headerRow})"
        Dim insp = NewMail(subject, "<html><body><p>wir laden Sie nach $Ort$ ein.</p></body></html>")
        ' Der Versand lehnt einen Empfänger ab, wie Outlook einen nicht erkannten Namen.
        Dim refuse As Outlook.ApplicationEvents_11_ItemSendEventHandler =
            Sub(item As Object, ByRef cancel As Boolean)
                ' The address containing "abgelehnt" is refused on send.
                If Address(CType(item, Outlook.MailItem)).Contains("abgelehnt") Then Throw New COMException("Empfänger nicht erkannt")
            End Sub
        AddHandler m_session.Application.ItemSend, refuse

        Dim listed As List(Of String) = Nothing, failed As List(Of String) = Nothing
        ' Expected order: info, file choice, the unused-address notice, the recipients grid
        ' (column 3 is the subject), a question, a confirmation, then a second grid listing failed
        ' addresses in column 2.
        Dim dialogs = New Dialogs().Answer(Of FrmNewsletterInfo)(Sub(f) f.CmdOk.PerformClick()).FileName(list).Message("OK").
            Answer(Of FrmEmailRecipients)(Sub(f)
                                              listed = Cells(f.DgRecipients, 3)
                                              f.CmdOk.PerformClick()
                                          End Sub).Message("Yes").Message("OK").
            Answer(Of FrmEmailRecipients)(Sub(f)
                                              failed = Cells(f.DgRecipients, 2)
                                              f.CmdOk.PerformClick()
                                          End Sub)
        Try
            dialogs.Run(Sub() Click("COIWriteButtonSendNewsletter", insp))
        Finally
            RemoveHandler m_session.Application.ItemSend, refuse
        End Try

        ' One row, the one with "keine-adresse", is reported as not used.
        Assert.Equal(String.Format(DRARODORGlob.GetResourceString("ui.message.newsletter.notUsedAddresses"), 1), dialogs.Seen(0))
        ' Three rows are listed; the subject column is empty except where the list gives a
        ' Betreff.
        Assert.Equal({"", "", "Einladung Hausmesse " & headerRow}, listed)
        Assert.Equal({"lager@abgelehnt.example"}, failed)
        ' The Müller row carries its own subject from Betreff, so both subject patterns are
        ' collected.
        Dim sent = SentMails($"({headerRow})").Concat(SentMails("Einladung Hausmesse " & headerRow)).ToDictionary(AddressOf Address)
        ' Only two mails go out: the refused address and the row without an address are missing.
        Assert.Equal({"einkauf@beispiel.example", "info@mueller.example"}, sent.Keys.OrderBy(Function(k) k))
        Assert.Equal($"Neues für Beispiel Maschinenbau GmbH ({headerRow})", sent("einkauf@beispiel.example").Subject)
        ' The AnredeBrief salutation comes first without a comma, then two line breaks, with $Ort$
        ' replaced.
        Assert.Contains("<p>Sehr geehrte Frau Einkauf<br><br>wir laden Sie nach Kassel ein.</p>", sent("einkauf@beispiel.example").HTMLBody)
        Assert.Contains("<p>Sehr geehrte Damen und Herren<br><br>wir laden Sie nach Ulm ein.</p>", sent("info@mueller.example").HTMLBody)
        ' The compose window is closed even though one send was refused.
        Assert.True(insp.IsClosed)
    End Sub

    <Fact>
    Public Sub InsertSalutation_ButtonAsksErpForRecipient_PromptOnOpeningMailWithSalutations()
        ' The body starts with an empty line where the salutation is to go.
        Dim insp = NewMail("Ihre Bestellung", vbLf & "vielen Dank.", "t.berger@muster-maschinenbau.test")
        Dim doc = CType(insp.WordEditor, Word.Document)
        ' Moves the cursor back to the start, onto the empty first line, so the salutation is
        ' inserted there.
        doc.Selection.End = 0
        Dim offered As List(Of String) = Nothing
        ' Call is needed because a Visual Basic statement cannot begin with New.
        Call New Dialogs().Answer(Of FrmAskSalutation)(Sub(f)
                                                           offered = Cells(f.DgSalutations, 0)
                                                           ' Selects the second row, the general salutation,
                                                           ' before confirming.
                                                           f.DgSalutations.CurrentCell = f.DgSalutations.Rows(1).Cells(0)
                                                           f.CmdOk.PerformClick()
                                                       End Sub).Run(Sub() Click("COIWriteButtonInsertSalutation", insp))
        Assert.Equal({"Sehr geehrter Herr Berger", "Sehr geehrte Damen und Herren"}, offered)
        ' The chosen salutation fills the empty first line; Body separates lines with CR LF.
        Assert.Equal("Sehr geehrte Damen und Herren" & vbCrLf & "vielen Dank.", CType(insp.CurrentItem, Outlook.MailItem).Body)

        ' Eine Mail aus dem ERP trägt ihre Anreden als Eigenschaft; beim Öffnen wird gefragt.
        Dim mail = CType(m_session.Application.CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        mail.Body = "anbei die Unterlagen."
        ' Salutations are separated by "#@#@#"; "Hallo Anna" appears twice.
        mail.ItemProperties.Add("DRARODOR.Salutations", Outlook.OlUserPropertyType.olText).Value = "Hallo Anna#@#@#Liebe Frau Berg#@#@#Hallo Anna"
        Call New Dialogs().Answer(Of FrmAskSalutation)(Sub(f)
                                                           offered = Cells(f.DgSalutations, 0)
                                                           f.CmdOk.PerformClick()
                                                       End Sub).Run(Sub() m_session.Open(mail))
        ' The duplicate is offered only once, and the first-seen order is kept.
        Assert.Equal({"Hallo Anna", "Liebe Frau Berg"}, offered)
        ' Confirming without a selection change takes the first row; the text arrives later, hence
        ' the wait.
        Assert.True(ArchiveJobTests.WaitFor(Function() mail.Body.StartsWith("Hallo"), 10))
        Assert.Equal("Hallo Anna" & vbCrLf & "anbei die Unterlagen.", mail.Body)
        ' The property is removed from the mail once it has been used.
        Assert.DoesNotContain(mail.ItemProperties.Cast(Of Outlook.ItemProperty), Function(p) p.Name = "DRARODOR.Salutations")
    End Sub

    <Fact>
    Public Sub InsertTextBlock_ChosenDocumentPastedAtCursor()
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", "Zahlungsbedingungen")
        Dim insp = NewMail("Angebot 4711", "Guten Tag," & vbLf)
        ' A Dialogs with no steps expects no dialog at all; any message box is recorded as
        ' unexpected and fails Run.
        Call New Dialogs().Run(Sub() Click("COIWriteButtonInsertTextBlock", insp))
        Dim block = File.ReadAllText(Path.Combine(m_fixture.DrarodorFolder, "StandInData", "Textbausteine", "zahlungsbedingungen.doc"))
        ' Line endings are normalised because Body returns CR LF; the block must follow the typed
        ' first line, where the cursor was.
        Assert.Equal(("Guten Tag," & vbLf & block).Replace(vbCrLf, vbLf), CType(insp.CurrentItem, Outlook.MailItem).Body.Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub ImportTextBlocks_EachBlockBecomesQuickPartInCategoryDrarodor()
        Dim insp = NewMail("Textbausteine", "")
        ' A question confirmed with Yes, then an OK notice whose text is checked below.
        Dim dialogs = New Dialogs().Message("Yes").Message("OK")
        dialogs.Run(Sub() Click("COIWriteButtonImportTextBlocks", insp))

        Dim template = CType(CType(insp.WordEditor, Word.Document).AttachedTemplate, Word.Template)
        ' Only Building Blocks in category "DRARODOR" count; a repeated name would make
        ' ToDictionary throw.
        Dim parts = template.BuildingBlockEntries.Cast(Of Word.BuildingBlock).Where(Function(b) b.Category = "DRARODOR").ToDictionary(Function(b) b.Name)
        ' The three-digit prefix counts blocks per customer name, so "001_" occurs once for each
        ' customer.
        Assert.Equal({"001_Bäckerei Korn & Söhne KG", "001_Muster Maschinenbau GmbH", "002_Muster Maschinenbau GmbH"}, parts.Keys.OrderBy(Function(k) k))
        Dim block = File.ReadAllText(Path.Combine(m_fixture.DrarodorFolder, "StandInData", "Textbausteine", "zahlungsbedingungen.doc"))
        Assert.Equal(block.Replace(vbCrLf, vbLf), parts("002_Muster Maschinenbau GmbH").Value.Replace(vbCrLf, vbLf))
        Assert.Equal(Word.WdBuildingBlockTypes.wdTypeQuickParts, parts("002_Muster Maschinenbau GmbH").Type)
        ' The second message reports three imported blocks.
        Assert.Contains(String.Format(DRARODORGlob.GetResourceString("ui.massage.boilerplates.import.done.imported.multi"), 3), dialogs.Seen(1))
        ' Importing does not insert anything into the mail.
        Assert.Equal("", CType(insp.CurrentItem, Outlook.MailItem).Body)
    End Sub

    <Fact>
    Public Sub OpenFolders_CustomerSupplierFromFirstRecipient_OrderFromSubject()
        Dim insp = NewMail("AW: Auftrag A-2026-1001", "", "t.berger@muster-maschinenbau.test", "j.petersen@stahlhandel-nord.test")
        ' The customer button uses the first recipient.
        Click("COIWriteButtonOpenFolderCustomer", insp)
        Dim mail = CType(insp.CurrentItem, Outlook.MailItem)
        ' Outlook recipient indexes start at 1, so this removes t.berger and leaves j.petersen
        ' first for the supplier button.
        mail.Recipients.Remove(1)
        Click("COIWriteButtonOpenFolderSupplier", insp)
        ' The order button takes the order number from the subject, not from a recipient.
        Click("COIWriteButtonOpenFolderOrder", insp)

        Dim expected = {"/open_folder_customer /emailList:t.berger@muster-maschinenbau.test -> Kundenordner: Kunde 10001 Muster Maschinenbau GmbH: Ordner",
                        "/open_folder_supplier /emailList:j.petersen@stahlhandel-nord.test -> Lieferantenordner: Lieferant 70001 Stahlhandel Nord GmbH: Ordner",
                        "/open_folder_order /email_data:"}
        ' Folders open asynchronously; the wait needs all three log fragments, and on failure the
        ' message lists the whole new log.
        Assert.True(ArchiveJobTests.WaitFor(Function() expected.All(Function(e) NewLogLines().Any(Function(l) l.Contains(e)))), String.Join(vbLf, NewLogLines()))
        ' The order folder is found from the subject's order number.
        Assert.Contains("-> Auftragsordner: Auftrag A-2026-1001: Ordner", NewLogLines().First(Function(l) l.Contains(expected(2))))
    End Sub

    <Fact>
    Public Sub MailJobDemoAndTemplate_SavedAndHandedOver_MailClosed()
        ' The {…} placeholders in the body are left as they are.
        Dim insp = NewMail("Statusmail Demo", "<html><body><p>{Anrede}</p><p>Ihr Auftrag {AuftragsNr}</p></body></html>")
        Click("COIWriteButtonMailJobDemo", insp)
        ' The job closes the compose window before Click returns.
        Assert.True(insp.IsClosed)
        Assert.Contains(NewLogLines(), Function(l) l.Contains("--mode=saveDemo"))
        ' Single requires exactly one saved demo file.
        Dim demo = Directory.GetFiles(Path.Combine(m_fixture.DrarodorFolder, "StandInData", "MailJobs", "Demo")).Single()
        Assert.Equal("Statusmail Demo", CType(m_session.Application.OpenSharedItem(demo), Outlook.MailItem).Subject)

        ' The template file is deleted in Finally, so every run starts without it.
        Dim templateFile = Path.Combine(m_fixture.DrarodorFolder, "sys_dats", "MailJobTemplateWithSignature.msg")
        insp = NewMail("Vorlage mit Signatur", "Mit freundlichen Grüßen" & vbLf & "Katrin Weber")
        Try
            Dim dialogs = New Dialogs().Message("Yes").Message("OK")
            dialogs.Run(Sub() Click("COIWriteButtonMailJobTemplate", insp))
            ' The second message is the mail job info text.
            Assert.Equal(DRARODORGlob.GetResourceString("ui.ribbon.mailJob.infotext"), dialogs.Seen(1))
            ' The signature text typed into the mail is kept in the saved template.
            Assert.Contains("Katrin Weber", CType(m_session.Application.OpenSharedItem(templateFile), Outlook.MailItem).Body)
            Assert.True(insp.IsClosed)
        Finally
            File.Delete(templateFile)
        End Try
    End Sub

    <Fact>
    Public Sub AddInRightOff_WriteTabHidden_JobsDoNothing()
        Dim insp = NewMail("Ohne Recht", "Text")
        Dim ribbon = m_session.RibbonFor(OutlookSession.ComposeRibbonId)
        Try
            ' Writes rights with AddInAllowed=0; Finally restores the full rights.
            m_fixture.WriteRights(AddInFixture.AllRights.Replace("AddInAllowed=1", "AddInAllowed=0"))
            Assert.False(ribbon.IsVisible(ribbon.Xml.Find("COIWriteTabDRARODOR"), insp))
            ' OnAction is called directly, bypassing Click's visibility check, to show that the
            ' job itself does nothing.
            ribbon.OnAction(ribbon.Xml.Find("COIWriteButtonMailJobDemo"), insp)
            Assert.False(insp.IsClosed)
            Assert.DoesNotContain(NewLogLines(), Function(l) l.Contains("saveDemo"))
        Finally
            m_fixture.WriteRights(AddInFixture.AllRights)
        End Try
        ' With the full rights restored, the tab is visible again without reopening the mail.
        Assert.True(ribbon.IsVisible(ribbon.Xml.Find("COIWriteTabDRARODOR"), insp))
    End Sub

End Class
