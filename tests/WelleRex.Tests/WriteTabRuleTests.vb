Imports System.IO

''' <summary>
''' Regeln der Schreiben-Tab-Jobs: Empfänger der Anfrage aus der ERP-Datei (Ansprechpartner vor
''' Lieferant, ohne Adresse entfällt) und eine Newsletter-Liste ohne eMail-Spalte.
''' </summary>
Partial Public Class WriteTabJobTests

    <Fact>
    Public Sub InquiryRecipients_ContactPersonBeforeSupplier_WithoutAddressDropped_CancelSendsNothing()
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", "-1")
        Dim insp = NewMail("Anfrage Regeln", "<html><body>Text</body></html>")
        Click("COIWriteButtonInquirySelectSupplier", insp)
        Assert.True(ArchiveJobTests.WaitFor(Function() NewLogLines().Any(Function(l) l.Contains("Auswahl abgebrochen"))))
        ' Die Datei, wie das ERP sie schreibt: ein Ansprechpartner ohne Adresse, ein Lieferant ohne Adresse.
        Dim recipients = Path.Combine(m_fixture.DrarodorFolder, "Temp", "DRARODORAnfrageEmailRecipients.xml")
        ' The file starts with an XML comment, which reading it has to skip.
        File.WriteAllText(recipients, "<?xml version=""1.0""?><!-- Auswahl --><inquiry_recipients>" &
            "<recipient><supplier name=""Stahlhandel Nord GmbH"" salutation=""Sehr geehrte Damen und Herren"" email=""verkauf@stahl.test"" />" &
            "<contact_person description=""Vertrieb"" salutation=""Sehr geehrter Herr Petersen"" name=""Jens Petersen"" email=""j.petersen@stahl.test"" /></recipient>" &
            "<recipient><supplier name=""Schrauben Weiss AG"" salutation=""Sehr geehrte Damen und Herren"" email=""anfrage@weiss.test"" />" &
            "<contact_person salutation=""Sehr geehrter Herr Weiss"" name=""Paul Weiss"" /></recipient>" &
            "<recipient><supplier name=""Ohne Adresse KG"" salutation=""Hallo"" /></recipient></inquiry_recipients>")

        Dim rows As List(Of String) = Nothing
        Call New Dialogs().Answer(Of FrmEmailRecipients)(Sub(f)
                                                             ' Zips columns 0–2 into "name|salutation|address"
                                                             ' per row; trailing commas are trimmed from the
                                                             ' second and third columns only.
                                                             rows = Enumerable.Range(0, 3).Select(Function(c) Cells(f.DgRecipients, c)).
                                                                 Aggregate(Function(a, b) a.Zip(b, Function(x, y) x & "|" & y.TrimEnd(","c)).ToList())
                                                             ' Cancels the grid; the assertions below check that
                                                             ' nothing is sent.
                                                             f.CmdCancel.PerformClick()
                                                         End Sub).Run(Sub() Click("COIWriteButtonInquirySend", insp))

        ' A contact person's address and salutation come before the supplier's. A contact without
        ' an address keeps its salutation but takes the supplier's address, and a supplier with no
        ' address at all is dropped.
        Assert.Equal({"Stahlhandel Nord GmbH|Sehr geehrter Herr Petersen|j.petersen@stahl.test",
                      "Schrauben Weiss AG|Sehr geehrter Herr Weiss|anfrage@weiss.test"}, rows)
        Assert.Empty(SentMails("Anfrage Regeln"))
        Assert.False(insp.IsClosed)
        ' The recipients file is deleted even when the send is cancelled.
        Assert.False(File.Exists(recipients))
    End Sub

    <Fact>
    Public Sub Newsletter_ListWithoutEmailHeader_InvalidFormat_NothingSent()
        Dim list = Path.Combine(m_fixture.Folder, "OhneEmail.csv")
        ' The header has "Mail" but no "eMail" column, so the list is rejected.
        File.WriteAllLines(list, {"Name1;Mail;Ort", "Handel Nord KG;lager@handel.example;Kiel"})
        Dim insp = NewMail("Ungültige Liste", "<html><body>Text</body></html>")
        Dim dialogs = New Dialogs().Answer(Of FrmNewsletterInfo)(Sub(f) f.CmdOk.PerformClick()).FileName(list).Message("OK")
        dialogs.Run(Sub() Click("COIWriteButtonSendNewsletter", insp))
        ' The format error is the only message, shown after the file choice.
        Assert.Equal({DRARODORGlob.GetResourceString("ui.message.newsletter.invalid.fileFormat")}, dialogs.Seen)
        Assert.Empty(SentMails("Ungültige Liste"))
        Assert.False(insp.IsClosed)
    End Sub

End Class
