Imports System.Text.RegularExpressions

''' <summary>
''' Shares TorveTraFixture; the tests select mails by subject and check the lines the DRARODOR
''' program writes to its log.
''' </summary>
<Collection("TorveTra")>
Public Class ExplorerRibbonTests
    Private ReadOnly m_Fx As TorveTraFixture

    Public Sub New(fx As TorveTraFixture)
        m_Fx = fx
    End Sub

    ''' <summary>Klickt und wartet, bis der Stand-in die erwartete Zeile ins Protokoll geschrieben hat.</summary>
    Private Sub ClickAndExpect(ribbon As String, button As String, context As Object, logPattern As String)
        ' The log grows over all tests, so the count of matching lines before the click is the
        ' baseline and the wait ends when it rises.
        Dim before = Regex.Matches(m_Fx.StandInLog, logPattern).Count
        m_Fx.Click(ribbon, button, context)
        TorveTraFixture.WaitFor(Function() Regex.Matches(m_Fx.StandInLog, logPattern).Count > before)
    End Sub

    <Fact>
    Public Sub ExplorerActions_CallMessengerWithTheSelectedMailsAddresses()
        ' Selection goes through the session on the fixture's thread; the explorer buttons act on
        ' the selected mail.
        m_Fx.Run(Sub() m_Fx.Session.Select("Bestellung zu A-2026-1001"))
        Dim ex = m_Fx.Session.Explorer
        ' Each command logs its label, and the pattern's .* skips what lies between it and the
        ' customer name resolved from the selected mail's addresses.
        ClickAndExpect("RibbonExplorer", "CmdInfo", ex, "Info: .*Muster Maschinenbau GmbH: Info")
        ClickAndExpect("RibbonExplorer", "CmdShowArchive", ex, "Archiv: .*Muster Maschinenbau GmbH: Archiv mit")
        ClickAndExpect("RibbonExplorer", "CmdOrder", ex, "Auftrag: .*Muster Maschinenbau GmbH: neu: Auftrag")
        ClickAndExpect("RibbonExplorer", "CmdOffer", ex, "Angebot: .*Muster Maschinenbau GmbH: neu: Angebot")
        ClickAndExpect("RibbonExplorer", "CmdLetter", ex, "Brief: .*Muster Maschinenbau GmbH: Brief an Thomas Berger")
        ClickAndExpect("RibbonExplorer", "CmdFolderOpenCustomer", ex, "Kundenordner: .*Muster Maschinenbau GmbH: Ordner")
        ClickAndExpect("RibbonExplorer", "CmdFolderOpenOrder", ex, "Auftragsordner: Auftrag A-2026-1001: Ordner")
        ' Lieferant: Absender der Preisliste
        m_Fx.Run(Sub() m_Fx.Session.Select("Preisliste"))
        ' For the supplier folder a mail from a supplier is selected, and the supplier is found
        ' from its sender.
        ClickAndExpect("RibbonExplorer", "CmdFolderOpenSupplier", ex, "Lieferantenordner: .*Stahlhandel Nord GmbH: Ordner")
    End Sub

    <Fact>
    Public Sub ViewRibbon_WorksOnTheOpenMail()
        Dim mail = DirectCast(m_Fx.App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Cast(Of Object)().
                              First(Function(m) DirectCast(m, Outlook.MailItem).Subject = "Preisliste"), Outlook.MailItem)
        Dim insp As Outlook.Inspector = Nothing
        ' Opens the mail in an inspector, the context passed to the buttons of RibbonView.
        m_Fx.Run(Sub() insp = m_Fx.Session.Open(mail))
        Try
            ClickAndExpect("RibbonView", "CmdInfo", insp, "Info: .*Stahlhandel Nord GmbH: Info")
            ClickAndExpect("RibbonView", "CmdFolderOpenSupplier", insp, "Lieferantenordner: .*Stahlhandel Nord GmbH: Ordner")
        Finally
            ' Discarding closes the window even when a check failed.
            m_Fx.Run(Sub() insp.Close(Outlook.OlInspectorClose.olDiscard))
        End Try
    End Sub

    <Fact>
    Public Sub NewEmail_OpensAComposeWindowMarkedArchivable()
        ' Number of open inspectors before the click; exactly one more is expected afterwards.
        Dim count = m_Fx.App.Inspectors.Count
        m_Fx.Click("RibbonExplorer", "CmdNewEmail", m_Fx.Session.Explorer)
        ' The active inspector is taken as the window the command opened.
        Dim insp = m_Fx.App.ActiveInspector
        Try
            Assert.Equal(count + 1, m_Fx.App.Inspectors.Count)
            Dim mail = DirectCast(insp.CurrentItem, Outlook.MailItem)
            Assert.False(mail.Sent)
            ' The new mail carries the archivable property with value 1 under the name suffixed
            ' with the instance name.
            Assert.Equal(1, CInt(mail.ItemProperties("DRARODORArchivable" & DRARODORGlobalsHelper.DRARODOR.InstanceNameProperty).Value))
        Finally
            m_Fx.Run(Sub() insp.Close(Outlook.OlInspectorClose.olDiscard))
        End Try
    End Sub

    <Fact>
    Public Sub DoArchive_SetsTheCategoryByTheArchiveExitCode()
        ' 2 = archiviert (Kunde gefunden), 1 = ignoriert (keine Adresse gefunden), 5 = ignoriert (nur eigene Adressen)
        For Each c In {("Bestellung zu A-2026-1001", "in DRARODOR archiviert"), ("Werbung", "für DRARODOR ignoriert"), ("Intern", "für DRARODOR ignoriert")}
            ' Each case selects its mail and archives it; the category then reflects the archive
            ' run's exit code.
            m_Fx.Run(Sub() m_Fx.Session.Select(c.Item1))
            m_Fx.Click("RibbonExplorer", "CmdDoArchive", m_Fx.Session.Explorer)
            ' The mail is looked up again in the Inbox after the click to read its categories.
            Dim mail = m_Fx.App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Cast(Of Outlook.MailItem)().First(Function(m) m.Subject = c.Item1)
            Assert.Contains(c.Item2, mail.Categories)
        Next
        ' Only the archived case lands in the customer's Archiv.csv.
        Assert.Contains("Bestellung zu A-2026-1001", File.ReadAllText(Path.Combine(m_Fx.DrarodorPath, "StandInData", "Archiv", "Muster Maschinenbau GmbH", "Archiv.csv")))
    End Sub

    <Fact>
    Public Sub Settings_ArchiveSettingsGoToServerAndBack_AndConfigIsWritten()
        ' The server copy of the archive settings lies under ServerPath.
        Dim serverFile = Path.Combine(DRARODORGlobalsHelper.DRARODOR.ServerPath, "WelleRex.Archiv.Server.XML")
        Dim noAuto = Path.Combine(m_Fx.DrarodorPath, "DRARODORArchiv_EmailAddrNoAutoDetect.ini")
        ' Original content of the ini, written back after the check.
        Dim before = File.ReadAllText(noAuto)
        ' Handlers in order: the settings dialog opens the archive settings; there the address is
        ' saved to the server, the field emptied and loaded again from the server, and OK saves
        ' it; then the settings dialog closes with OK.
        m_Fx.Click("RibbonExplorer", "CmdSettings", m_Fx.Session.Explorer,
                   TorveTraFixture.Press("CmdArchiveSettings"),
                   Sub(f)
                       Dim s = DirectCast(f, FrmArchiveSettings)
                       s.TbNotAutoAddresses.Text = "newsletter@beispiel-werke.test"
                       s.CmdSaveToServer.PerformClick()
                       s.TbNotAutoAddresses.Text = ""
                       s.CmdLoadFromServer.PerformClick()
                       s.CmdOk.PerformClick()
                   End Sub,
                   TorveTraFixture.Press("CmdOk"))
        Assert.Contains("newsletter@beispiel-werke.test", File.ReadAllText(serverFile))
        ' The ini holds exactly the address, so the value loaded back from the server is what OK
        ' wrote.
        Assert.Equal("newsletter@beispiel-werke.test", File.ReadAllText(noAuto))
        ' Restores the ini for later tests that read it.
        File.WriteAllText(noAuto, before)
        Dim config = XDocument.Load(Path.Combine(DRARODORGlobalsHelper.DRARODOR.AppDataPath, "WelleRex.xml"))
        ' The configuration in AppDataPath records the archive as switched on with the text True.
        Assert.Equal("True", config.Root.<email_archiv>.@archiv_on)
    End Sub

    <Fact>
    Public Sub About_ShowsTheInstallationData()
        ' Set by the handler and checked after each click, so each ribbon's dialog is checked on
        ' its own.
        Dim rows = 0
        For Each ribbon In {"RibbonExplorer", "RibbonEdit"}
            m_Fx.Click(ribbon, "CmdAbout", Nothing,
                       Sub(f)
                           ' Counts rows whose second cell equals the DRARODOR path; exactly one
                           ' such row is expected.
                           rows = DirectCast(f, FrmInfo).DgInfo.Rows.Cast(Of DataGridViewRow)().Count(Function(r) CStr(r.Cells(1).Value) = m_Fx.DrarodorPath)
                           ' Pressing OK closes the dialog so the click can return.
                           TorveTraFixture.Press("CmdOk")(f)
                       End Sub)
            Assert.Equal(1, rows)
        Next
    End Sub
End Class
