Imports System.Text.RegularExpressions

''' <summary>
''' Shares the TorveTraFixture with the other classes of the TorveTra collection, so sent mails and
''' the DRARODOR program's log accumulate across tests.
''' </summary>
<Collection("TorveTra")>
Public Class EditRibbonTests
    Private ReadOnly m_Fx As TorveTraFixture

    Public Sub New(fx As TorveTraFixture)
        m_Fx = fx
    End Sub

    ''' <summary>Neue E-Mail im Inspector, wie sie der Benutzer schreibt.</summary>
    Private Function NewMail(subject As String, html As String, ParamArray recipients() As String) As Outlook.Inspector
        Dim insp As Outlook.Inspector = Nothing
        ' The body is set as HTML because the salutation and newsletter tests check the HTMLBody
        ' markup.
        m_Fx.Run(Sub()
                     insp = m_Fx.Session.NewMailInspector()
                     Dim mail = DirectCast(insp.CurrentItem, Outlook.MailItem)
                     mail.Subject = subject
                     mail.HTMLBody = html
                     For Each r In recipients
                         mail.Recipients.Add(r)
                     Next
                 End Sub)
        Return insp
    End Function

    Private Sub Close(insp As Outlook.Inspector)
        m_Fx.Run(Sub() insp.Close(Outlook.OlInspectorClose.olDiscard))
    End Sub

    Private Function SentMails(subject As String) As List(Of Outlook.MailItem)
        ' Reads Sent Items anew on each call and keeps mails with exactly this subject.
        Return m_Fx.App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Cast(Of Outlook.MailItem)().Where(Function(m) m.Subject = subject).ToList()
    End Function

    ''' <summary>
    ''' Sets the choice only for the duration of action and clears it in Finally, so a failing
    ''' action does not leave it set for other tests.
    ''' </summary>
    Private Sub WithChoice(choice As String, action As Action)
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", choice)
        Try
            action()
        Finally
            Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub Inquiry_SendsOneCopyPerSupplierWithItsSalutation()
        ' Eine Adresse im An-Feld der offenen Mail bekommt keine der Kopien.
        Dim insp = NewMail("Anfrage Flanschlager", "<html><body><p>bitte um Ihr Angebot.</p></body></html>", "einkauf@firma.example")
        ' File in the Temp folder of the DRARODOR path that holds the chosen recipients.
        Dim recipientsFile = Path.Combine(m_Fx.DrarodorPath, "Temp", "DRARODORAnfrageEmailRecipients.xml")
        ' Two supplier names separated by a semicolon choose both suppliers in one selection.
        WithChoice("Jens Petersen;Paul Weiss",
                   Sub()
                       m_Fx.Click("RibbonEdit", "CmdSelectSupplier", insp)
                       ' The click does not wait for the selection, so the test waits until the
                       ' recipients file exists and the log names the second supplier.
                       TorveTraFixture.WaitFor(Function() File.Exists(recipientsFile) AndAlso m_Fx.StandInLog.Contains("Paul Weiss"))
                   End Sub)
        ' The first handler ticks the salutation box in FrmEmailRecipients before pressing OK; the
        ' second answers the following message with Ok.
        m_Fx.Click("RibbonEdit", "CmdSendInquiry", insp,
                   Sub(f)
                       DirectCast(f, FrmEmailRecipients).ChkAddSalutation.Checked = True
                       TorveTraFixture.Press("CmdOk")(f)
                   End Sub,
                   AddressOf TorveTraFixture.Ok)
        Dim sent = SentMails("Anfrage Flanschlager")
        ' One copy per chosen supplier and none for the address in the To field.
        Assert.Equal(2, sent.Count)
        Dim petersen = sent.Single(Function(m) m.Recipients(1).Address = "j.petersen@stahlhandel-nord.test")
        ' The salutation goes at the start of the first paragraph, followed by a comma and two br
        ' tags before the original text.
        Assert.Contains("<p>Sehr geehrter Herr Petersen,<br><br>bitte um Ihr Angebot", petersen.HTMLBody)
        Assert.Contains("Sehr geehrter Herr Weiss", sent.Single(Function(m) m.Recipients(1).Address = "p.weiss@schrauben-weiss.test").HTMLBody)
        Assert.All(sent, Sub(m) Assert.Equal(1, m.Recipients.Count))
        ' After the copies are sent the compose window itself is closed.
        Assert.True(insp.IsClosed)
    End Sub

    <Fact>
    Public Sub Newsletter_SendsEveryValidRowOfTheList()
        Dim list = Path.Combine(m_Fx.Root, "Newsletter.xls")
        ' A semicolon-separated text file under an .xls name: a header row and three rows, where
        ' the third has no usable address, so two mails are expected.
        File.WriteAllLines(list, {"Name1;AnredeBrief;eMail;Betreff",
                                  "Muster Maschinenbau GmbH;Sehr geehrter Herr Berger;t.berger@muster-maschinenbau.test;Neuheiten 2027",
                                  "Elektro Funke e.K.;Sehr geehrte Frau Funke;funke@postfach-mail.test;Neuheiten 2027",
                                  "Ohne Adresse;Hallo;keine-adresse;Neuheiten 2027"})
        Dim insp = NewMail("Newsletter", "<html><body><p>Neues für $Name1$.</p></body></html>", "alt@beispiel.test")
        ' One handler per dialog, given in the order the dialogs are expected to appear.
        m_Fx.Click("RibbonEdit", "CmdSendNewsletter", insp,
                   TorveTraFixture.Press("CmdOk"),
                   TorveTraFixture.ChooseFile(list),
                   AddressOf TorveTraFixture.Ok,
                   TorveTraFixture.Press("CmdOk"),
                   AddressOf TorveTraFixture.Yes,
                   AddressOf TorveTraFixture.Ok,
                   AddressOf TorveTraFixture.Ok)
        Dim sent = SentMails("Neuheiten 2027")
        Assert.Equal(2, sent.Count)
        Dim funke = sent.Single(Function(m) m.Recipients.Count = 1 AndAlso m.Recipients(1).Address = "funke@postfach-mail.test")
        ' $Name1$ is replaced by the Name1 column; that name ends with a period and the template's
        ' own period follows, giving two periods. The AnredeBrief column becomes the salutation.
        Assert.Contains("<p>Sehr geehrte Frau Funke,<br><br>Neues für Elektro Funke e.K..</p>", funke.HTMLBody)
    End Sub

    <Fact>
    Public Sub Newsletter_ListNotReadable_ProgressWindowClosed()
        Dim list = Path.Combine(m_Fx.Root, "Newsletter.xlsx")
        ' Four bytes written under an .xlsx name; the test expects the click to throw and no
        ' progress window to stay visible.
        File.WriteAllBytes(list, {&H50, &H4B, 3, 4})
        Dim insp = NewMail("Neuheiten", "<html><body><p>Neues.</p></body></html>")
        Try
            Assert.ThrowsAny(Of Exception)(Sub() m_Fx.Click("RibbonEdit", "CmdSendNewsletter", insp, TorveTraFixture.Press("CmdOk"), TorveTraFixture.ChooseFile(list)))
            Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) f.Visible AndAlso TypeOf f Is FrmProgress)
        Finally
            Close(insp)
        End Try
    End Sub

    <Fact>
    Public Sub InsertSalutation_WritesTheChosenSalutationIntoTheMail()
        Dim insp = NewMail("Rückfrage", "<html><body><p>zu Ihrer Bestellung</p></body></html>", "t.berger@muster-maschinenbau.test")
        Try
            ' OK accepts the salutation the dialog offers for the mail's recipient, which becomes
            ' the start of the plain body.
            m_Fx.Click("RibbonEdit", "CmdInsertSalutation", insp, TorveTraFixture.Press("CmdOk"))
            Assert.StartsWith("Sehr geehrter Herr Berger", DirectCast(insp.CurrentItem, Outlook.MailItem).Body)
        Finally
            Close(insp)
        End Try
    End Sub

    <Fact>
    Public Sub TextBlocks_InsertOneAndImportAllAsQuickParts()
        Dim insp = NewMail("Angebot", "<html><body></body></html>", "t.berger@muster-maschinenbau.test")
        Try
            WithChoice("Zahlungsbedingungen", Sub() m_Fx.Click("RibbonEdit", "CmdInsertTextBlock", insp))
            Assert.Contains("Zahlbar innerhalb von 14 Tagen", DirectCast(insp.CurrentItem, Outlook.MailItem).Body)

            ' Import is answered Yes, then the summary Ok; the quick parts land in
            ' BuildingBlocks.xml under the store root, three of them with the DRARODOR category.
            m_Fx.Click("RibbonEdit", "CmdImportTextBlocks", insp, AddressOf TorveTraFixture.Yes, AddressOf TorveTraFixture.Ok)
            Dim quickParts = XDocument.Load(Path.Combine(m_Fx.App.Store.Root, "BuildingBlocks.xml"))
            Assert.Equal(3, quickParts.Descendants().Count(Function(e) e.@category = "DRARODOR"))
        Finally
            Close(insp)
        End Try
    End Sub

    <Fact>
    Public Sub OpenFolders_UseTheRecipientAndTheSubject()
        Dim insp = NewMail("Lieferung A-2026-1001", "<html><body></body></html>", "t.berger@muster-maschinenbau.test")
        Try
            ' Each pair is a button and the log pattern its call must produce; .* accepts any text
            ' before the name.
            For Each c In {("CmdFolderOpenCustomer", "Kundenordner: .*Muster Maschinenbau GmbH: Ordner"),
                           ("CmdFolderOpenOrder", "Auftragsordner: Auftrag A-2026-1001: Ordner")}
                ' Matches are counted before the click because the log keeps lines from earlier
                ' tests; the wait ends only when a new matching line appears.
                Dim before = Regex.Matches(m_Fx.StandInLog, c.Item2).Count
                m_Fx.Click("RibbonEdit", c.Item1, insp)
                TorveTraFixture.WaitFor(Function() Regex.Matches(m_Fx.StandInLog, c.Item2).Count > before)
            Next
        Finally
            Close(insp)
        End Try
    End Sub
End Class
