Imports System.IO
Imports System.Reflection

''' <summary>
''' Knöpfe des DRARODOR-Tabs im Explorer: neue E-Mail und die ERP-Aufrufe mit den Adressen der
''' markierten Mail, die der Messenger-Stand-in gegen StandInData/Stammdaten.xml auflöst und in
''' StandInData/log.txt einträgt.
''' </summary>
<Collection("DRARODORGlob")>
Public Class ExplorerJobTests
    Implements IDisposable

    ''' <summary>
    ''' Shared fixture giving every test the same add-in session, mail store, log and DRARODOR
    ''' folder. Each test restores what it changes in a Finally block, because the next test sees
    ''' the same session, log, config and folder.
    ''' </summary>
    Private ReadOnly m_fixture As AddInFixture
    ''' <summary>
    ''' Number of log lines already present when this instance is built. xUnit builds a new instance
    ''' for each test, so MessengerCalls and WaitForLogLine skip everything earlier tests logged and
    ''' see only this test's calls.
    ''' </summary>
    Private ReadOnly m_logStart As Integer

    Public Sub New(fixture As AddInFixture)
        m_fixture = fixture
        ' Set for each test here and cleared again in Dispose, so the variable is present only
        ' while a test of this class runs.
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", "1")
        m_logStart = m_fixture.LogLines().Count
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", Nothing)
        ' ToList takes a snapshot first, because closing an inspector removes it from the
        ' Inspectors collection being walked. Discarding leaves no drafts behind, such as the mail
        ' NewEmail_OpensUnsentMailInInspector opens.
        For Each insp As Outlook.Inspector In m_fixture.Session.Application.Inspectors.Cast(Of Outlook.Inspector).ToList()
            insp.Close(Outlook.OlInspectorClose.olDiscard)
        Next
    End Sub

    ''' <summary>
    ''' Aufrufe des Messengers seit Testbeginn (ohne den Mail-Job, den der Start-Timer einmal ruft).
    ''' </summary>
    Private Function MessengerCalls() As List(Of String)
        Return m_fixture.LogLines().Skip(m_logStart).Where(Function(l) l.Contains(" DRARODORMessageVonEmail ")).ToList()
    End Function

    Private Function WaitForLogLine(command As String) As String
        ' Polls the log every 100 ms for at most 30 seconds. The ERP call shows up in the log
        ' asynchronously after the click returns.
        Dim until = Date.Now.AddSeconds(30)
        Do
            ' The command is padded with spaces, so "/order" matches neither "/open_order" nor the
            ' "/orderItems:" argument. Only lines written after m_logStart are searched, and the
            ' first hit wins.
            Dim line = m_fixture.LogLines().Skip(m_logStart).FirstOrDefault(Function(l) l.Contains(" " & command & " "))
            ' On timeout this returns Nothing rather than failing. The callers' asserts then fail
            ' on the missing line.
            If line IsNot Nothing OrElse Date.Now > until Then Return line
            Threading.Thread.Sleep(100)
        Loop
    End Function

    ''' <summary>
    ''' Builds a mail as a .mail.xml file in the store's Inbox folder and selects it. fromAttributes
    ''' is placed inside the from element, so an Exchange sender can carry type and smtp. An empty
    ''' toXml gives a mail with no recipient.
    ''' </summary>
    Private Function SelectNewMail(subject As String, from As String, Optional fromAttributes As String = "",
                                   Optional toXml As String = "<to address=""max.muster@firma.example"" />") As Outlook.MailItem
        Dim session = m_fixture.Session
        session.SelectFolder("Inbox")
        ' A fresh upper-case GUID file name keeps each mail apart on disk. Subject and addresses
        ' go into the XML as they are, and sent and received are both set one hour before now.
        File.WriteAllText(Path.Combine(session.Application.Store.Root, "Inbox", Guid.NewGuid().ToString("N").ToUpper() & ".mail.xml"),
            $"<mail><from address=""{from}"" {fromAttributes}/>{toXml}" &
            $"<subject>{subject}</subject><sent>{Date.Now.AddHours(-1):s}</sent><received>{Date.Now.AddHours(-1):s}</received><body>-</body></mail>")
        ' Single throws unless exactly one item matches the subject, so every call in this class
        ' uses a subject of its own.
        Return session.Select(subject).Single()
    End Function

    <Fact>
    Public Sub NewEmail_OpensUnsentMailInInspector()
        Dim session = m_fixture.Session
        ' Counts the inspectors before the click, so the assert holds whatever other windows are
        ' already open. Exactly one new inspector must appear.
        Dim count = session.Application.Inspectors.Count
        session.Click("COIExplorerButtonNewEmail", session.Explorer)
        Assert.Equal(count + 1, session.Application.Inspectors.Count)
        Assert.False(CType(session.Application.ActiveInspector().CurrentItem, Outlook.MailItem).Sent)
    End Sub

    <Fact>
    Public Sub ErpCalls_PassSenderAndRecipientAddresses_StandInOpensPartnerAndOrder()
        Dim session = m_fixture.Session
        SelectNewMail("Rückfrage zu A-2026-1001", "t.berger@muster-maschinenbau.test")
        For Each call_ In {("COIExplorerButtonShowInfo", "/info", "Kunde 10001"), ("COIExplorerButtonNewOrder", "/order", "Kunde 10001"),
                          ("COIExplorerButtonNewLetter", "/letter", "Kunde 10001"), ("COIExplorerButtonNewPhonecall", "/phonecall", "Kunde 10001"),
                          ("COIExplorerButtonOpenFolderCustomer", "/open_folder_customer", "Kunde 10001"),
                          ("COIExplorerButtonOpenOrder", "/open_order", "A-2026-1001")}
            session.Click(call_.Item1, session.Explorer)
            Dim line = WaitForLogLine(call_.Item2)
            Assert.NotNull(line)
            Assert.True(line.Contains(call_.Item3), line)
            ' Absender als S:, Empfänger als R: (open_order bekommt die Betreff-Datei).
            If call_.Item2 <> "/open_order" Then Assert.Contains("/emailList:S:t.berger@muster-maschinenbau.test;R:max.muster@firma.example ", line)
        Next

        ' A second mail from another sender must resolve to a supplier rather than a customer,
        ' checked through the supplier folder button.
        SelectNewMail("Preise 2027", "j.petersen@stahlhandel-nord.test")
        session.Click("COIExplorerButtonOpenFolderSupplier", session.Explorer)
        Assert.Contains("Lieferant 70001", WaitForLogLine("/open_folder_supplier"))
    End Sub

    <Fact>
    Public Sub ExchangeSender_IsPassedWithItsSmtpAddress()
        ' The from address is an Exchange-style distinguished name, with the SMTP form only in the
        ' smtp attribute. The assert expects that SMTP address after S:.
        SelectNewMail("Termin Abnahme", "/O=FIRMA/OU=EXCHANGE/CN=RECIPIENTS/CN=TBERGER", "type=""EX"" smtp=""t.berger@muster-maschinenbau.test"" ")
        m_fixture.Session.Click("COIExplorerButtonShowInfo", m_fixture.Session.Explorer)
        Assert.Contains("/emailList:S:t.berger@muster-maschinenbau.test;R:", WaitForLogLine("/info"))
    End Sub

    ''' <summary>
    ''' Archiv und neuer Vorgang: die in FrmAskProcessType gewählte Art geht als Schalter an den
    ''' Messenger, Abbrechen ruft nichts auf.
    ''' </summary>
    <Fact>
    Public Sub ShowArchiveAndNewProcess_ChosenProcessTypeIsCalled()
        Dim session = m_fixture.Session
        SelectNewMail("Nachbestellung Lagerböcke", "t.berger@muster-maschinenbau.test")
        session.Click("COIExplorerButtonShowArchive", session.Explorer)
        Dim line = WaitForLogLine("/archiv")
        ' The whole expected tail is checked in one piece: sender and recipient in the email list,
        ' then the archive result for customer 10001.
        Assert.True(line.Contains("/emailList:S:t.berger@muster-maschinenbau.test;R:max.muster@firma.example -> Archiv: Kunde 10001 "), line)

        For Each choice In {(New Func(Of FrmAskProcessType, RadioButton)(Function(f) f.rbOffer), "/offer", "Angebot"),
                            (New Func(Of FrmAskProcessType, RadioButton)(Function(f) f.rbCalendarOffer), "/calendar_offer", "Terminangebot"),
                            (New Func(Of FrmAskProcessType, RadioButton)(Function(f) f.rbInquiry), "/inquiry", "Anfrage")}
            ' The answer runs on the modal dialog: it checks the chosen kind, then presses Create,
            ' which closes the dialog and lets the click go on.
            ClickAndAnswer("COIExplorerButtonNewProcess", Answer(Of FrmAskProcessType)(Sub(f)
                                                                                          choice.Item1(f).PerformClick()
                                                                                          f.buCreate.PerformClick()
                                                                                      End Sub))
            line = WaitForLogLine(choice.Item2)
            Assert.True(line.Contains($"-> {choice.Item3}: Kunde 10001 Muster Maschinenbau GmbH: neu: {choice.Item3}"), line)
        Next
        ' Taken after the three successful calls, so the count already includes them. Cancel must
        ' add none.
        Dim count = MessengerCalls().Count
        ClickAndAnswer("COIExplorerButtonNewProcess", Answer(Of FrmAskProcessType)(Sub(f) f.buCancel.PerformClick()))
        ' Waits half a second so a late asynchronous call would reach the log before the count is
        ' compared.
        Threading.Thread.Sleep(500)
        Assert.Equal(count, MessengerCalls().Count)
    End Sub

    ''' <summary>
    ''' Auftragsordner, Termine und Druck bekommen die DRARODOROpenOrderFolder-Datei mit dem Betreff.
    ''' </summary>
    <Fact>
    Public Sub OpenFolderOrderScheduleAndPrint_PassSubjectFile()
        Dim session = m_fixture.Session
        SelectNewMail("AW: Liefertermin A-2026-1001", "t.berger@muster-maschinenbau.test")
        For Each call_ In {("COIExplorerButtonOpenFolderOrder", "/open_folder_order", "-> Auftragsordner: Auftrag A-2026-1001: Ordner "),
                          ("COIExplorerButtonOpenSchedule", "/open_schedule", "-> Termine: Auftrag A-2026-1001: Termin 15.01.2027"),
                          ("COIExplorerButtonOpenPrint", "/open_print", "-> Druck: Auftrag A-2026-1001: Druck ")}
            session.Click(call_.Item1, session.Explorer)
            Dim line = WaitForLogLine(call_.Item2)
            Assert.True(line.Contains(call_.Item3), line)
            ' Takes the argument after "/email_data:" up to the next space, strips quotes and
            ' turns backslashes into slashes. For example "/email_data:\"x\\a.xml\" /y" gives
            ' x/a.xml, so the file path must not contain a space.
            Dim dataFile = line.Split({"/email_data:"}, StringSplitOptions.None)(1).Split(" "c)(0).Trim(""""c).Replace("\", "/")
            Assert.Equal("AW: Liefertermin A-2026-1001", XDocument.Load(dataFile).Element("DRARODOROpenOrderFolder").Element("subject").Value)
        Next
        ' The print call must also have left a file under StandInData/Druck named after order
        ' A-2026-1001 that contains AB-100.
        Assert.Contains("AB-100", File.ReadAllText(Path.Combine(m_fixture.DrarodorFolder, "StandInData", "Druck", "A-2026-1001.txt")))
    End Sub

    ''' <summary>
    ''' CheckDataOkOrder: fehlt die Absenderadresse, fragt es mit den gefundenen Adressen nach (Nein
    ''' ruft nichts auf, Ja ruft mit ihnen auf); ist keine Adresse brauchbar, kommt nur die Meldung.
    ''' </summary>
    <Fact>
    Public Sub CheckDataOkOrder_AddressMissing_AsksToContinue_NoneUsable_OnlyMessage()
        ' An empty sender address with the default recipient leads to a question listing the
        ' recipient as the only usable address.
        SelectNewMail("Lieferschein fehlt", "")
        Dim seen As String = Nothing
        ClickAndAnswer("COIExplorerButtonShowInfo", Sub(f)
                                                        seen = ArchiveJobTests.MessageText(f)
                                                        Press(f, "No")
                                                    End Sub)
        ' The expected text is three resource strings joined by blank lines, then a single line
        ' break and the found addresses with their R: prefix.
        Assert.Equal(String.Join(vbNewLine & vbNewLine, {"ui.message.errorOnGetSomeEmailAddresses", "ui.message.noSenderAddressFound",
                                                         "ui.message.continueWithAddresses"}.Select(AddressOf DRARODORGlob.GetResourceString)) &
                     vbNewLine & "R:max.muster@firma.example", seen)
        Threading.Thread.Sleep(500)
        ' No was pressed, so no messenger call may appear.
        Assert.Empty(MessengerCalls())
        ClickAndAnswer("COIExplorerButtonShowInfo", Sub(f) Press(f, "Yes"))
        ' Yes continues with only the recipient, so the email list holds R: and no S: part.
        Assert.Contains(" /info /emailList:R:max.muster@firma.example ", WaitForLogLine("/info"))

        ' With neither sender nor recipient, only a message comes up, with no question, and the
        ' answer merely reads it.
        SelectNewMail("Ohne Adressen", "", toXml:="")
        ClickAndAnswer("COIExplorerButtonShowInfo", Sub(f) seen = ArchiveJobTests.MessageText(f))
        Assert.Equal(String.Join(vbNewLine & vbNewLine, {"ui.message.noEmailAddressesForFurtherHandling", "ui.message.noSenderAddressFound",
                                                         "ui.message.errorOnGetRecipientAddresses"}.Select(AddressOf DRARODORGlob.GetResourceString)), seen)
        Threading.Thread.Sleep(500)
        ' Single rather than Empty, because the /info call after Yes earlier in this same test is
        ' still counted; this case must add none.
        Assert.Single(MessengerCalls())
    End Sub

    <Fact>
    Public Sub SeveralMailsSelected_ShowsMessage_CallsNothing()
        Dim session = m_fixture.Session
        Dim first = SelectNewMail("Sammelbestellung Teil 1", "t.berger@muster-maschinenbau.test")
        ' Selects both mails at once. The three buttons must refuse a multiple selection with the
        ' same message used for no selection.
        session.Select(first, SelectNewMail("Sammelbestellung Teil 2", "t.berger@muster-maschinenbau.test"))
        For Each id In {"COIExplorerButtonShowArchive", "COIExplorerButtonNewProcess", "COIExplorerButtonOpenPrint"}
            Dim seen As String = Nothing
            ClickAndAnswer(id, Sub(f) seen = ArchiveJobTests.MessageText(f))
            Assert.Equal(DRARODORGlob.GetResourceString("ui.message.noEmailSelected"), seen)
        Next
        Threading.Thread.Sleep(500)
        Assert.Empty(MessengerCalls())
    End Sub

    <Fact>
    Public Sub NoMailSelected_ShowsMessage_CallsNothing()
        ' An empty array clears the selection, so the button has no mail to work on.
        m_fixture.Session.Select(New Outlook.MailItem() {})
        Dim seen As String = Nothing
        ClickAndAnswer("COIExplorerButtonShowInfo", Sub(f) seen = ArchiveJobTests.MessageText(f))
        Assert.Equal(DRARODORGlob.GetResourceString("ui.message.noEmailSelected"), seen)
        Threading.Thread.Sleep(500)
        Assert.Empty(MessengerCalls())
    End Sub

    ''' <summary>
    ''' Klickt einen Knopf und bedient die modalen Dialoge, die dabei der Reihe nach aufgehen (je einer
    ''' Antwort); ein danach noch offener Dialog wird geschlossen. Die Antwort läuft nach dem Tick
    ''' (Monos Timer tickt nicht, solange sein Tick läuft), so wird auch ein Dialog bedient, den sie öffnet.
    ''' </summary>
    Private Sub ClickAndAnswer(controlId As String, ParamArray answers() As Action(Of Form))
        ' Dialogs already answered, in the order they opened. The position of a dialog in this
        ' list picks its answer.
        Dim handled As New List(Of Form)
        ' A Windows Forms timer, so Tick runs on the UI thread and keeps firing inside the modal
        ' loop of a dialog opened by the click.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' Takes the first visible modal form not yet handled, so each
                                   ' dialog is answered only once even though the timer keeps
                                   ' ticking while it is open.
                                   Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso x.Modal AndAlso Not handled.Contains(x))
                                   If f Is Nothing Then Return
                                   handled.Add(f)
                                   ' Captured now, because later ticks grow the list before the
                                   ' BeginInvoke callback runs.
                                   Dim n = handled.Count
                                   f.BeginInvoke(Sub()
                                                     ' Dialogs past the last answer get no action and are
                                                     ' only closed.
                                                     If n <= answers.Length Then answers(n - 1)(f)
                                                     If f.Visible Then f.Close()
                                                 End Sub)
                               End Sub
        timer.Start()
        Try
            ' The click blocks until every dialog it opened has closed. Finally stops the timer
            ' even when the click throws.
            m_fixture.Session.Click(controlId, m_fixture.Session.Explorer)
        Finally
            timer.Stop()
        End Try
        ' Fails when fewer dialogs opened than answers were given, or when an extra dialog
        ' appeared and was only closed.
        Assert.Equal(answers.Length, handled.Count)
    End Sub

    Private Shared Function Answer(Of T As Form)(act As Action(Of T)) As Action(Of Form)
        ' Assert.IsType fails the test when the dialog at this position is of another type, and
        ' otherwise hands the typed form to the action.
        Return Sub(f) act(Assert.IsType(Of T)(f))
    End Function

    Private Shared Function Field(form As Form, name As String) As Object
        ' Private instance fields only. The second lookup tries the same name with a leading
        ' underscore, and when neither exists GetValue throws.
        Dim info = form.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
        If info Is Nothing Then info = form.GetType().GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance)
        Return info.GetValue(form)
    End Function

    ''' <summary>
    ''' Drückt in einer Meldung den Knopf mit dieser Aufschrift.
    ''' </summary>
    Private Shared Sub Press(form As Form, text As String)
        ' Searches only the form's direct child controls and needs an exact text match. First
        ' throws when no button carries that text.
        form.Controls.OfType(Of Button).First(Function(b) b.Text = text).PerformClick()
    End Sub

    <Fact>
    Public Sub Settings_OkSavesFlagsIntoConfig_AboutShowsInstanceAndPaths()
        Try
            ClickAndAnswer("COIExplorerButtonSettings", Answer(Of FrmSettings)(
                Sub(f)
                    ' Sets the private check boxes directly and then presses OK. The config file
                    ' is read right after ClickAndAnswer returns.
                    Field(f, "m_checkBoxArchiveOn").Checked = True
                    Field(f, "m_checkBoxViewActivateDRARODORTabMain").Checked = True
                    Field(f, "m_checkBoxViewActivateDRARODORTabNew").Checked = False
                    Field(f, "m_buttonOk").PerformClick()
                End Sub))
            Dim config = XDocument.Load(m_fixture.ConfigFile).Root
            Assert.Equal("True", config.Element("email_archiv").Attribute("archiv_on").Value)
            Assert.Equal("True", config.Element("view").Attribute("tab_main_view").Value)
            Assert.Equal("False", config.Element("view").Attribute("tab_new_email_view").Value)
        Finally
            ' Puts the flags back to the values the other tests rely on and writes the config
            ' again, even when an assert above failed.
            DRARODORGlob.AddInData.ArchivFromOutlook = False
            DRARODORGlob.AddInData.ActivateDRARODORTabInMainView = False
            DRARODORGlob.AddInData.ActivateDRARODORTabInNewEmailView = True
            DRARODORGlob.CreateConfigFile()
        End Try

        Dim rows As New List(Of String)
        ' Collects the second cell of each info row. The asserts expect exactly six rows, among
        ' them the product name, the DRARODOR folder and the app-data path.
        ClickAndAnswer("COIExplorerButtonInfo", Answer(Of FrmInfo)(
            Sub(f) rows.AddRange(f.DgInfo.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))))
        Assert.Equal(6, rows.Count)
        Assert.Contains("DRARODOR", rows)
        Assert.Contains(m_fixture.DrarodorFolder, rows)
        Assert.Contains(DRARODORGlob.AddInData.AppDataPath, rows)
    End Sub

    ''' <summary>
    ''' Zurücksetzen löscht WelleRex.xml und bittet den Host zu beenden; der Host-Stand-in meldet das
    ''' nur (QuitRequested), der Testprozess läuft weiter.
    ''' </summary>
    <Fact>
    Public Sub SettingsReset_DeletesConfig_AsksHostToQuit()
        Dim quit = False
        ' Kept in a variable so the same delegate can be removed in Finally. The session raises
        ' QuitRequested instead of ending the process.
        Dim onQuit As EventHandler = Sub(s, e) quit = True
        AddHandler m_fixture.Session.QuitRequested, onQuit
        Try
            ' Two dialogs in order: the settings dialog, whose reset button opens a confirmation,
            ' then that confirmation answered with Yes.
            ClickAndAnswer("COIExplorerButtonSettings", Answer(Of FrmSettings)(Sub(f) Field(f, "m_buttonResetSettings").PerformClick()),
                           Sub(f) Press(f, "Yes"))
            Assert.False(File.Exists(m_fixture.ConfigFile))
            Assert.True(quit)
        Finally
            RemoveHandler m_fixture.Session.QuitRequested, onQuit
            ' The reset deleted the config file, so it is written again for the tests that follow.
            DRARODORGlob.CreateConfigFile()
        End Try
    End Sub

    ''' <summary>
    ''' Archiveinstellungen: liest und schreibt die zwei Adress-.ini im DRARODOR-Verzeichnis,
    ''' speichert WelleRex.Archiv.Server.XML im Serverpfad und lädt sie wieder.
    ''' </summary>
    <Fact>
    Public Sub ArchiveSettings_EditAddressFiles_SaveAndLoadServerFile()
        Dim ownIni = Path.Combine(m_fixture.DrarodorFolder, FrmArchiveSettings.constSettingsFileNameEmailAddrOwn)
        Dim notAutoIni = Path.Combine(m_fixture.DrarodorFolder, FrmArchiveSettings.constSettingsFileNameEmailAddrNoAutoDetect)
        ' Seeds the own-address file, so the archive settings dialog must show this value when it
        ' opens.
        File.WriteAllText(ownIni, "max.muster@firma.example")
        Try
            Dim shown As String = Nothing
            ' The archive settings form opens as a second modal dialog from inside the first, and
            ' the second answer handles it.
            ClickAndAnswer("COIExplorerButtonSettings", Answer(Of FrmSettings)(Sub(f) Field(f, "m_buttonArchiveSettings").PerformClick()),
                Answer(Of FrmArchiveSettings)(Sub(f)
                                                  shown = f.TbOwnEmailAddresses.Text
                                                  f.TbNotAutoAddresses.Text = "newsletter@stahlhandel-nord.test"
                                                  f.CmdSaveToServer.PerformClick()
                                                  ' Clearing both boxes before loading means the
                                                  ' asserts below pass only if loading from the server
                                                  ' restored the saved values before OK.
                                                  f.TbOwnEmailAddresses.Text = ""
                                                  f.TbNotAutoAddresses.Text = ""
                                                  f.CmdLoadFromServer.PerformClick()
                                                  f.CmdOk.PerformClick()
                                              End Sub))
            Assert.Equal("max.muster@firma.example", shown)
            Dim server = XDocument.Load(Path.Combine(DRARODORGlob.DrarodorApp.DrarodorServerPath.Replace("\", "/"), "WelleRex.Archiv.Server.XML")).Root
            Assert.Equal("newsletter@stahlhandel-nord.test", server.Element("not_auto_addresses").Value)
            Assert.Equal("max.muster@firma.example", File.ReadAllText(ownIni))
            Assert.Equal("newsletter@stahlhandel-nord.test", File.ReadAllText(notAutoIni))
        Finally
            ' Both address files are removed even when an assert failed, so later tests start
            ' without them.
            File.Delete(ownIni)
            File.Delete(notAutoIni)
        End Try
    End Sub
    ''' <summary>
    ''' Auftrag mit Positionen aus der PDF-Anlage, Angebot mit Positionen aus dem Mailtext: die
    ''' Positionsdatei geht mit /orderItems an den Messenger.
    ''' </summary>
    <Fact>
    Public Sub OrderAndProcessWithPositions_FromPdfOrBody_ItemsFilePassed()
        Dim mail = SelectNewMail("Bestellung Lagerböcke", "t.berger@muster-maschinenbau.test")
        ' The body names one article and the PDF attachment names two, so the position counts in
        ' the log show which source was used.
        mail.Body = "Bitte liefern:" & vbCrLf & "4 Stk Art.-Nr. FL-5500"
        Dim pdf = Path.Combine(m_fixture.Folder, "bestellung.pdf")
        Dim builder As New UglyToad.PdfPig.Writer.PdfDocumentBuilder()
        Dim font = builder.AddStandard14Font(UglyToad.PdfPig.Fonts.Standard14Fonts.Standard14Font.Helvetica)
        Dim page = builder.AddPage(UglyToad.PdfPig.Content.PageSize.A4)
        page.AddText("5 Stk Art.-Nr. SW-M8X40", 12, New UglyToad.PdfPig.Core.PdfPoint(50, 700), font)
        page.AddText("2 Stk Art.-Nr. FL-5500", 12, New UglyToad.PdfPig.Core.PdfPoint(50, 680), font)
        ' Built with PdfPig from two text lines at fixed positions on an A4 page, then attached
        ' and saved with the mail.
        File.WriteAllBytes(pdf, builder.Build())
        mail.Attachments.Add(pdf)
        mail.Save()

        ClickAndAnswer("COIExplorerButtonNewOrderPositions", Answer(Of FrmAskOrderItemsSource)(
            Sub(f)
                f.dgData.ClearSelection()
                ' Selects the second row of the source list. The asserts show that this row yields
                ' the PDF's two articles with their quantities.
                f.dgData.Rows(1).Selected = True
                f.CmdOk.PerformClick()
            End Sub))
        Dim line = WaitForLogLine("/order")
        Assert.True(line.Contains("Kunde 10001 Muster Maschinenbau GmbH: neu: Auftrag, 2 Positionen"), line)
        ' Same path extraction as for /email_data, here from the /orderItems argument: cut at the
        ' next space, quotes stripped, slashes normalised.
        Dim items = XDocument.Load(line.Split({"/orderItems:"}, StringSplitOptions.None)(1).Split(" "c)(0).Trim(""""c).Replace("\", "/"))
        Assert.Equal({"SW-M8X40", "FL-5500"}, items.Descendants("ArticleNumber").Select(Function(e) e.Value))
        Assert.Equal({"5", "2"}, items.Descendants("Quantity").Select(Function(e) e.Value))

        ' Two dialogs in order: the process kind first, then the item source confirmed with its
        ' default row, which yields the single body article.
        ClickAndAnswer("COIExplorerButtonNewProcessPositions",
            Answer(Of FrmAskProcessType)(Sub(f)
                                              f.rbOffer.Checked = True
                                              f.buCreate.PerformClick()
                                          End Sub),
            Answer(Of FrmAskOrderItemsSource)(Sub(f) f.CmdOk.PerformClick()))
        line = WaitForLogLine("/offer")
        Assert.True(line.Contains("Kunde 10001 Muster Maschinenbau GmbH: neu: Angebot, 1 Positionen"), line)
    End Sub

    ''' <summary>
    ''' Regeln des Extraktors auf einem Mailtext: Menge vor der Nummer, Menge aus der Zeile davor,
    ''' eine Nummer ist nicht ihre eigene Menge, Nummer ohne Präfix.
    ''' </summary>
    <Fact>
    Public Sub OrderDataExtractor_Body_FindsArticlesAndQuantities()
        ' Lines end in CrLf, Cr and Lf alone, and all three split lines. Greeting and closing
        ' lines yield no items.
        Dim items = New COAOrderDataExtractor().ExtractOrderItems(
            "Guten Tag," & vbCrLf & "4 Stk Art.-Nr. FL-5500" & vbCrLf & "3 Stück" & vbCr & "Art.-Nr. AB-100" & vbLf &
            "Art.-Nr. 4711" & vbCrLf & "12 x SW-M8X40" & vbCrLf & "Mit freundlichen Grüßen")
        Assert.Equal({"FL-5500", "AB-100", "4711", "SW-M8X40"}, items.Select(Function(i) i.ArticleNumber))
        ' Traced: 4 stands before FL-5500 on the same line, and 3 comes from the "3 Stück" line
        ' before AB-100. 4711 has no quantity, so it gets 0 rather than itself, and 12 before
        ' SW-M8X40 counts without any article prefix.
        Assert.Equal({4.0, 3.0, 0.0, 12.0}, items.Select(Function(i) i.Quantity))
    End Sub

    ''' <summary>
    ''' Eine Zeile, die mit einer Zahl über 9 beginnt, ist keine Menge und sperrt die Mengenzeile
    ''' danach nicht.
    ''' </summary>
    <Fact>
    Public Sub OrderDataExtractor_LeadingNumberAbove9_IsNoQuantity()
        Dim items = New COAOrderDataExtractor().ExtractOrderItems("25 Jahre Muster GmbH" & vbLf & "3 Stück" & vbLf & "Art.-Nr. AB-100")
        ' 25 is above 9, so the first line sets no quantity. The 3 from the next line still
        ' applies to AB-100.
        Assert.Equal(3.0, items.Single().Quantity)
    End Sub

    ''' <summary>
    ''' Der Auftragsknopf der Selvora-Variante zeigt sich nur für die Benutzer-Id FSELVORA (die der
    ''' Messenger aus Stammdaten.xml meldet), gleich welcher Schreibweise.
    ''' </summary>
    <Fact>
    Public Sub SelvoraOrderButton_VisibleOnlyForThatUserId()
        Dim data = Path.Combine(m_fixture.DrarodorFolder, "StandInData", "Stammdaten.xml")
        ' The file content is kept so Finally can restore it exactly, even when an assert fails.
        Dim original = File.ReadAllText(data)
        Try
            Assert.False(m_fixture.Session.IsVisible("COIExplorerButtonNewOrderPositionsSelvoraWelriRen"))
            ' Lower-case fselvora checks that the user id is compared without regard to case.
            File.WriteAllText(data, original.Replace("BenutzerId=""KWEBER""", "BenutzerId=""fselvora"""))
            ' Rewriting the rights file comes after the master data change; the button is expected
            ' to be visible only after this step.
            m_fixture.WriteRights(AddInFixture.AllRights)
            Assert.True(m_fixture.Session.IsVisible("COIExplorerButtonNewOrderPositionsSelvoraWelriRen"))
        Finally
            File.WriteAllText(data, original)
            m_fixture.WriteRights(AddInFixture.AllRights)
        End Try
    End Sub

    ''' <summary>
    ''' Für FSELVORA liest der Knopf eine Portal-Mail im WelriRen-Aufbau: der Besteller geht als
    ''' genaue Adresse an den Messenger, dazu Positionen und Rechnungsadresse.
    ''' </summary>
    <Fact>
    Public Sub SelvoraOrderButton_PortalMail_PassesOrdererPositionsAndInvoiceAddress()
        Dim data = Path.Combine(m_fixture.DrarodorFolder, "StandInData", "Stammdaten.xml")
        Dim original = File.ReadAllText(data)
        Dim mail = SelectNewMail("Bestellung 4500012345", "bestellung@portal.welriren.test")
        ' The body follows the portal layout: the orderer line carries the address, the invoice
        ' address block comes next, then each article line is followed by its quantity line.
        mail.Body = String.Join(vbCrLf, "Besteller", "Thomas Berger, t.berger@muster-maschinenbau.test", "Rechnungsprüfungsadresse",
                                "Muster Maschinenbau GmbH", "GLN 4012345000009", "70173 Stuttgart", "Zu liefernde Artikel",
                                "WR_FL-5500 Flansch", "4 Stk", "WR_SW-M8X40 Schraube", "12 Stk")
        mail.Save()
        Try
            File.WriteAllText(data, original.Replace("BenutzerId=""KWEBER""", "BenutzerId=""FSELVORA"""))
            m_fixture.WriteRights(AddInFixture.AllRights)
            m_fixture.Session.Click("COIExplorerButtonNewOrderPositionsSelvoraWelriRen", m_fixture.Session.Explorer)
            Dim line = WaitForLogLine("/order")
            ' The email list holds the bare orderer address, with no S: or R: prefix and without
            ' the portal sender, followed by /no_domain_search.
            Assert.True(line.Contains(" /order /emailList:t.berger@muster-maschinenbau.test /no_domain_search "), line)
            Assert.True(line.Contains("Kunde 10001 Muster Maschinenbau GmbH: neu: Auftrag, 2 Positionen, Rechnungsadresse"), line)
            Dim items = XDocument.Load(line.Split({"/orderItems:"}, StringSplitOptions.None)(1).Split(" "c)(0).Trim(""""c).Replace("\", "/"))
            ' The WR_ prefix and the description are dropped, leaving the plain article numbers,
            ' and each quantity comes from the line after its article.
            Assert.Equal({"FL-5500", "SW-M8X40"}, items.Descendants("ArticleNumber").Select(Function(e) e.Value))
            Assert.Equal({"4", "12"}, items.Descendants("Quantity").Select(Function(e) e.Value))
        Finally
            File.WriteAllText(data, original)
            m_fixture.WriteRights(AddInFixture.AllRights)
        End Try
    End Sub
End Class
