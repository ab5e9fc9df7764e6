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

    Private ReadOnly m_fixture As AddInFixture
    Private ReadOnly m_logStart As Integer

    Public Sub New(fixture As AddInFixture)
        m_fixture = fixture
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", "1")
        m_logStart = LogLines().Count
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", Nothing)
        For Each insp As Outlook.Inspector In m_fixture.Session.Application.Inspectors.Cast(Of Outlook.Inspector).ToList()
            insp.Close(Outlook.OlInspectorClose.olDiscard)
        Next
    End Sub

    Private Function LogLines() As List(Of String)
        Dim log = Path.Combine(m_fixture.DrarodorFolder, "StandInData", "log.txt")
        Return If(File.Exists(log), File.ReadAllLines(log).ToList(), New List(Of String))
    End Function

    Private Function WaitForLogLine(command As String) As String
        Dim until = Date.Now.AddSeconds(30)
        Do
            Dim line = LogLines().Skip(m_logStart).FirstOrDefault(Function(l) l.Contains(" " & command & " "))
            If line IsNot Nothing OrElse Date.Now > until Then Return line
            Threading.Thread.Sleep(100)
        Loop
    End Function

    Private Function SelectNewMail(subject As String, from As String, Optional fromAttributes As String = "") As Outlook.MailItem
        Dim session = m_fixture.Session
        session.SelectFolder("Inbox")
        File.WriteAllText(Path.Combine(session.Application.Store.Root, "Inbox", Guid.NewGuid().ToString("N").ToUpper() & ".mail.xml"),
            $"<mail><from address=""{from}"" {fromAttributes}/><to address=""max.muster@firma.example"" />" &
            $"<subject>{subject}</subject><sent>{Date.Now.AddHours(-1):s}</sent><received>{Date.Now.AddHours(-1):s}</received><body>-</body></mail>")
        Return session.Select(subject).Single()
    End Function

    <Fact>
    Public Sub NewEmail_OpensUnsentMailInInspector()
        Dim session = m_fixture.Session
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

        SelectNewMail("Preise 2027", "j.petersen@stahlhandel-nord.test")
        session.Click("COIExplorerButtonOpenFolderSupplier", session.Explorer)
        Assert.Contains("Lieferant 70001", WaitForLogLine("/open_folder_supplier"))
    End Sub

    <Fact>
    Public Sub ExchangeSender_IsPassedWithItsSmtpAddress()
        SelectNewMail("Termin Abnahme", "/O=FIRMA/OU=EXCHANGE/CN=RECIPIENTS/CN=TBERGER", "type=""EX"" smtp=""t.berger@muster-maschinenbau.test"" ")
        m_fixture.Session.Click("COIExplorerButtonShowInfo", m_fixture.Session.Explorer)
        Assert.Contains("/emailList:S:t.berger@muster-maschinenbau.test;R:", WaitForLogLine("/info"))
    End Sub

    <Fact>
    Public Sub NoMailSelected_ShowsMessage_CallsNothing()
        Dim session = m_fixture.Session
        session.Select(New Outlook.MailItem() {})
        Dim seen As String = Nothing
        ' Mono zeichnet den Meldungstext selbst; er steht im Feld msgbox_text der MessageBoxForm.
        ClickAndAnswer("COIExplorerButtonShowInfo", Sub(f) seen = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
        Assert.Equal(DRARODORGlob.GetResourceString("ui.message.noEmailSelected"), seen)
        Threading.Thread.Sleep(500)
        Assert.Empty(LogLines().Skip(m_logStart))
    End Sub

    ''' <summary>
    ''' Klickt einen Knopf und bedient die modalen Dialoge, die dabei der Reihe nach aufgehen (je einer
    ''' Antwort); ein danach noch offener Dialog wird geschlossen.
    ''' </summary>
    Private Sub ClickAndAnswer(controlId As String, ParamArray answers() As Action(Of Form))
        Dim handled As New List(Of Form)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso x.Modal AndAlso Not handled.Contains(x))
                                   If f Is Nothing Then Return
                                   handled.Add(f)
                                   If handled.Count <= answers.Length Then answers(handled.Count - 1)(f)
                                   If f.Visible Then f.Close()
                               End Sub
        timer.Start()
        Try
            m_fixture.Session.Click(controlId, m_fixture.Session.Explorer)
        Finally
            timer.Stop()
        End Try
        Assert.Equal(answers.Length, handled.Count)
    End Sub

    Private Shared Function Answer(Of T As Form)(act As Action(Of T)) As Action(Of Form)
        Return Sub(f) act(Assert.IsType(Of T)(f))
    End Function

    Private Shared Function Field(form As Form, name As String) As Object
        Dim info = form.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
        If info Is Nothing Then info = form.GetType().GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance)
        Return info.GetValue(form)
    End Function

    <Fact>
    Public Sub Settings_OkSavesFlagsIntoConfig_AboutShowsInstanceAndPaths()
        Try
            ClickAndAnswer("COIExplorerButtonSettings", Answer(Of FrmSettings)(
                Sub(f)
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
            DRARODORGlob.AddInData.ArchivFromOutlook = False
            DRARODORGlob.AddInData.ActivateDRARODORTabInMainView = False
            DRARODORGlob.AddInData.ActivateDRARODORTabInNewEmailView = True
            DRARODORGlob.CreateConfigFile()
        End Try

        Dim rows As New List(Of String)
        ClickAndAnswer("COIExplorerButtonInfo", Answer(Of FrmInfo)(
            Sub(f) rows.AddRange(f.DgInfo.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))))
        Assert.Equal(6, rows.Count)
        Assert.Contains("DRARODOR", rows)
        Assert.Contains(m_fixture.DrarodorFolder, rows)
        Assert.Contains(DRARODORGlob.AddInData.AppDataPath, rows)
    End Sub
    ''' <summary>
    ''' Auftrag mit Positionen aus der PDF-Anlage, Angebot mit Positionen aus dem Mailtext: die
    ''' Positionsdatei geht mit /orderItems an den Messenger.
    ''' </summary>
    <Fact>
    Public Sub OrderAndProcessWithPositions_FromPdfOrBody_ItemsFilePassed()
        Dim mail = SelectNewMail("Bestellung Lagerböcke", "t.berger@muster-maschinenbau.test")
        mail.Body = "Bitte liefern:" & vbCrLf & "4 Stk Art.-Nr. FL-5500"
        Dim pdf = Path.Combine(m_fixture.Folder, "bestellung.pdf")
        Dim builder As New UglyToad.PdfPig.Writer.PdfDocumentBuilder()
        Dim font = builder.AddStandard14Font(UglyToad.PdfPig.Fonts.Standard14Fonts.Standard14Font.Helvetica)
        Dim page = builder.AddPage(UglyToad.PdfPig.Content.PageSize.A4)
        page.AddText("5 Stk Art.-Nr. SW-M8X40", 12, New UglyToad.PdfPig.Core.PdfPoint(50, 700), font)
        page.AddText("2 Stk Art.-Nr. FL-5500", 12, New UglyToad.PdfPig.Core.PdfPoint(50, 680), font)
        File.WriteAllBytes(pdf, builder.Build())
        mail.Attachments.Add(pdf)
        mail.Save()

        ClickAndAnswer("COIExplorerButtonNewOrderPositions", Answer(Of FrmAskOrderItemsSource)(
            Sub(f)
                f.dgData.ClearSelection()
                f.dgData.Rows(1).Selected = True
                f.CmdOk.PerformClick()
            End Sub))
        Dim line = WaitForLogLine("/order")
        Assert.True(line.Contains("Kunde 10001 Muster Maschinenbau GmbH: neu: Auftrag, 2 Positionen"), line)
        Dim items = XDocument.Load(line.Split({"/orderItems:"}, StringSplitOptions.None)(1).Split(" "c)(0).Trim(""""c).Replace("\", "/"))
        Assert.Equal({"SW-M8X40", "FL-5500"}, items.Descendants("ArticleNumber").Select(Function(e) e.Value))
        Assert.Equal({"5", "2"}, items.Descendants("Quantity").Select(Function(e) e.Value))

        ClickAndAnswer("COIExplorerButtonNewProcessPositions",
            Answer(Of FrmAskProcessType)(Sub(f)
                                              f.rbOffer.Checked = True
                                              f.buCreate.PerformClick()
                                          End Sub),
            Answer(Of FrmAskOrderItemsSource)(Sub(f) f.CmdOk.PerformClick()))
        line = WaitForLogLine("/offer")
        Assert.True(line.Contains("Kunde 10001 Muster Maschinenbau GmbH: neu: Angebot, 1 Positionen"), line)
    End Sub
End Class
