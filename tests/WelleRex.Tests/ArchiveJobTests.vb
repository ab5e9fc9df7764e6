Imports System.IO

''' <summary>
''' Archivierung im Outlook-Host mit dem Archiv-Stand-in: markierte Mails archivieren (Menüband,
''' Kontextmenü) und Archivierung beim Senden (FrmAskArchiv Ja, Abbrechen, Nie). Kunden und
''' Lieferanten kommen aus StandInData/Stammdaten.xml des Stand-ins.
''' </summary>
<Collection("DRARODORGlob")>
Public Class ArchiveJobTests
    Implements IDisposable

    ''' <summary>
    ''' Shared through the "DRARODORGlob" collection, so tests in this class run one after another
    ''' with the other classes of that collection and must leave the global settings as they found
    ''' them.
    ''' </summary>
    Private ReadOnly m_fixture As AddInFixture
    ''' <summary>
    ''' Set when xUnit creates the instance for a test, so the temp-folder check below ignores
    ''' entries written before this test started.
    ''' </summary>
    Private ReadOnly m_start As Date = Date.Now

    ''' <summary>
    ''' The environment variable stays set for the whole test and is cleared again in Dispose.
    ''' </summary>
    Public Sub New(fixture As AddInFixture)
        m_fixture = fixture
        ' Fände der Stand-in mehrere Adressen, bräche er ab, statt auf eine Auswahl zu warten.
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", "1")
    End Sub

    ''' <summary>
    ''' The send-time tests switch ArchivFromOutlook on in the shared global data; resetting it here
    ''' keeps later tests in the collection from asking to archive on send.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        DRARODORGlob.AddInData.ArchivFromOutlook = False
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", Nothing)
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' Legt eine empfangene Mail im Posteingang ab (eine Datei im Format des Store-Stand-ins).
    ''' </summary>
    Friend Shared Function ReceivedMail(fixture As AddInFixture, subject As String, from As String, Optional [to] As String = "max.muster@firma.example") As Outlook.MailItem
        ' The inbox is selected first, so the Select by subject at the end looks at the folder the
        ' new file is written into.
        Dim inbox = fixture.Session.SelectFolder("Inbox")
        Dim toXml = String.Join("", [to].Split(";"c).Select(Function(a) $"<to address=""{a}"" />"))
        ' The name is a new uppercase GUID without hyphens, so every call adds a separate mail;
        ' subject and addresses go into the XML unescaped, so they must not hold markup
        ' characters.
        File.WriteAllText(Path.Combine(fixture.Session.Application.Store.Root, "Inbox", Guid.NewGuid().ToString("N").ToUpper() & ".mail.xml"),
            $"<mail><from address=""{from}"" />{toXml}<subject>{subject}</subject><sent>{Date.Now.AddHours(-1):s}</sent>" &
            $"<received>{Date.Now.AddHours(-1):s}</received><body>Text zu {subject}</body></mail>")
        ' Single fails unless exactly one mail matches, so each call needs a subject not used
        ' before in the same store.
        Return fixture.Session.Select(subject).Single()
    End Function

    ''' <summary>
    ''' Reads every Archiv.csv below StandInData/Archiv, keeps lines containing the subject and
    ''' splits their last ';' field on ','; a line ending in ";a.msg,a.html" gives two entries. With
    ''' no archive folder yet the result is an empty list.
    ''' </summary>
    Friend Shared Function ArchivedFiles(fixture As AddInFixture, subject As String) As List(Of String)
        Dim archiv = Path.Combine(fixture.DrarodorFolder, "StandInData", "Archiv")
        If Not Directory.Exists(archiv) Then Return New List(Of String)
        Return Directory.GetFiles(archiv, "Archiv.csv", SearchOption.AllDirectories).
            SelectMany(Function(f) File.ReadAllLines(f)).Where(Function(l) l.Contains(subject)).
            SelectMany(Function(l) l.Split(";"c).Last().Split(","c)).ToList()
    End Function

    ''' <summary>
    ''' An unknown folder path gives an empty list; Cast fails if the folder holds an item that is
    ''' not a mail.
    ''' </summary>
    Friend Shared Function MailsIn(fixture As AddInFixture, folder As String) As List(Of Outlook.MailItem)
        Dim f = fixture.Session.Application.Store.GetFolder(folder)
        If f Is Nothing Then Return New List(Of Outlook.MailItem)
        Return f.Items.Cast(Of Outlook.MailItem).ToList()
    End Function

    ''' <summary>
    ''' Führt action aus, sobald ein Formular vom Typ T sichtbar ist (für modale Dialoge).
    ''' </summary>
    Friend Shared Sub WhenShown(Of T As Form)(action As Action(Of T), Optional condition As Func(Of T, Boolean) = Nothing)
        ' Must be called before the action that opens the modal dialog, because that call blocks
        ' until the dialog closes; the WinForms timer keeps ticking inside the dialog's message
        ' loop, checks every 100 ms and stops before running the action so it runs once.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim form = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible AndAlso (condition Is Nothing OrElse condition(f)))
                                   If form IsNot Nothing Then
                                       timer.Stop()
                                       action(form)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Wartet wie Outlook mit DoEvents, bis check zutrifft (höchstens seconds Sekunden).
    ''' </summary>
    Friend Shared Function WaitFor(check As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        ' DoEvents lets WinForms timers of the add-in, such as the archive timer, fire during the
        ' wait; on timeout the result is False rather than an exception.
        Dim until = Date.Now.AddSeconds(seconds)
        Do Until check()
            If Date.Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Der Text eines MsgBox-Fensters (Mono zeichnet ihn selbst, ohne Label).
    ''' </summary>
    Friend Shared Function MessageText(box As Form) As String
        ' The private msgbox_text field is read by reflection where the form has it; otherwise the
        ' texts of all direct child controls are joined with spaces.
        Dim field = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(field IsNot Nothing, CStr(field.GetValue(box)), String.Join(" ", box.Controls.Cast(Of Control).Select(Function(c) c.Text)))
    End Function

    Friend Shared Function NewMail(fixture As AddInFixture, subject As String, [to] As String) As Outlook.MailItem
        ' The mail comes from a new inspector, so it is open like a mail the user writes, and Send
        ' later raises the add-in's send handling.
        Dim mail As Outlook.MailItem = fixture.Session.NewMailInspector().CurrentItem
        mail.To = [to]
        mail.Subject = subject
        mail.Body = "Text zu " & subject
        Return mail
    End Function
#End Region

    <Fact>
    Public Sub ArchiveSelectedMails_RibbonAndContextMenu_SetCategory_FileArchive_DeleteTempFiles()
        ' Read from resources, so the check follows the current language.
        Dim archived = DRARODORGlob.GetResourceString("ui.email.category.archived")
        Dim mail = ReceivedMail(m_fixture, "Bestellung Fräser 4711", "t.berger@muster-maschinenbau.test")
        ' The ribbon button archives the explorer selection, which ReceivedMail has just set to
        ' the new mail.
        m_fixture.Session.Click("COIExplorerButtonArchivEmail")

        Assert.Contains(archived, mail.Categories)
        ' Keeps what follows "4711" in each archived name, e.g. "..._body.txt" gives "_body.txt";
        ' Equal also checks the order of the five files.
        Assert.Equal({".msg", ".html", "_body.txt", "_ohne_Anhang.msg", "_ohne_Anhang.html"}, ArchivedFiles(m_fixture, "Bestellung Fräser 4711").Select(Function(f) f.Substring(f.IndexOf("4711") + 4)))
        Dim temp = Path.Combine(m_fixture.DrarodorFolder, "Temp", "WelleRexEmails")
        ' Only entries written since m_start count, so an empty result means the files of this run
        ' were removed.
        Assert.Empty(Directory.GetFileSystemEntries(temp).Where(Function(f) File.GetLastWriteTime(f) >= m_start))
        ' Die Kopie ohne Anhänge liegt im Papierkorb.
        Assert.Contains(MailsIn(m_fixture, "Deleted Items"), Function(m) m.Subject = "Bestellung Fräser 4711")

        ' Kontextmenü mit zwei Mails: Kunde gefunden und unbekannter Absender.
        Dim first = ReceivedMail(m_fixture, "Lieferung Stahl", "j.petersen@stahlhandel-nord.test")
        ' An unknown sender, so no customer or supplier is found for this mail.
        Dim second = ReceivedMail(m_fixture, "Werbung Kalender", "werbung@unbekannt.test")
        m_fixture.Session.Select(first, second)
        ' The multi-selection context menu archives both selected mails in one run.
        m_fixture.Session.Click("MICDoArchiveMulti")
        Assert.Contains(archived, first.Categories)
        ' The unknown sender gets the ignored category instead of the archived one, and no files
        ' are written for it.
        Assert.Contains(DRARODORGlob.GetResourceString("ui.email.category.ignored"), second.Categories)
        Assert.NotEmpty(ArchivedFiles(m_fixture, "Lieferung Stahl"))
        Assert.Empty(ArchivedFiles(m_fixture, "Werbung Kalender"))
    End Sub

    <Fact>
    Public Sub ArchiveSelectedMail_WithoutArchivingProgram_ShowsMessage()
        ' Renamed away for the test and restored in Finally, so later tests still find the
        ' archiving program.
        Dim exe = Path.Combine(m_fixture.DrarodorFolder, "DRARODOROutlookArchivierung.exe")
        Dim mail = ReceivedMail(m_fixture, "Rechnung Juni", "info@muster-maschinenbau.test")
        Dim shown As String = Nothing
        File.Move(exe, exe & ".weg")
        Try
            ' Registered before the click because the message box is modal; the caption condition
            ' skips any other visible form.
            WhenShown(Of Form)(Sub(f)
                                   shown = MessageText(f)
                                   f.Close()
                               End Sub, Function(f) f.Text = "WelleRex")
            m_fixture.Session.Click("MICDoArchive", m_fixture.Session.Explorer.Selection)
        Finally
            File.Move(exe & ".weg", exe)
        End Try
        Assert.Contains("DRARODOROutlookArchivierung.exe nicht vorhanden", shown)
        ' Without the program no category is set on the mail.
        Assert.Equal("", mail.Categories)
    End Sub

    <Fact>
    Public Sub ArchiveOnSend_Yes_ArchivesData_RedirectsSentCopy_LaterFilesAndMovesBack()
        ' Turns on asking at send time; Dispose switches it off again.
        DRARODORGlob.AddInData.ArchivFromOutlook = True
        Dim mail = NewMail(m_fixture, "Angebot Zahnräder 88", "t.berger@muster-maschinenbau.test")
        ' The list of mails waiting to be archived after sending.
        Dim pending = Path.Combine(m_fixture.DrarodorFolder, "StandInData", "Archiv", "Vormerkungen.csv")
        ' Yes is clicked from the timer while Send waits in the modal dialog.
        WhenShown(Of FrmAskArchiv)(Sub(f) f.PbYes.PerformClick())
        mail.Send()

        Assert.True(mail.Sent)
        Assert.Contains("Angebot Zahnräder 88", File.ReadAllText(pending))
        ' After sending, the mail sits in a holding folder named after FolderNameSendArchiv, below
        ' Sent Items as the later check shows.
        Dim holding = CType(mail.Parent, Outlook.MAPIFolder)
        Assert.Equal(DRARODORGlob.AddInData.FolderNameSendArchiv, holding.Name)
        ' This user property marks the sent copy for the timer run that archives it.
        Assert.NotNull(mail.UserProperties.Find("DRARODORMustArchiveId"))

        ' m_ArchiveTimer archiviert nach 5 s die Dateien und legt die Mail nach "Gesendete Elemente" zurück.
        Assert.True(WaitFor(Function() MailsIn(m_fixture, "Sent Items").Any(Function(m) m.Subject = "Angebot Zahnräder 88"), 20))
        ' The holding folder is empty once the mail has been moved back.
        Assert.Empty(MailsIn(m_fixture, "Sent Items/" & holding.Name))
        Assert.Contains(DRARODORGlob.GetResourceString("ui.email.category.archived"), mail.Categories)
        Assert.Contains(".msg", String.Join(",", ArchivedFiles(m_fixture, "Angebot Zahnräder 88")))
        ' The entry leaves the pending list once the files are archived.
        Assert.DoesNotContain("Angebot Zahnräder 88", File.ReadAllText(pending))
    End Sub

    <Fact>
    Public Sub ArchiveOnSend_Cancel_StopsSend()
        DRARODORGlob.AddInData.ArchivFromOutlook = True
        Dim mail = NewMail(m_fixture, "Entwurf Preisliste", "t.berger@muster-maschinenbau.test")
        ' Cancel is clicked inside the modal dialog that Send opens.
        WhenShown(Of FrmAskArchiv)(Sub(f) f.PbCancel.PerformClick())
        mail.Send()

        Assert.False(mail.Sent)
        Assert.DoesNotContain(MailsIn(m_fixture, "Sent Items"), Function(m) m.Subject = "Entwurf Preisliste")
        ' Die Mail bleibt als archivierbar markiert, der nächste Versuch fragt wieder.
        Assert.NotNull(mail.UserProperties.Find("DRARODORArchivable" & DRARODORGlob.AddInData.InstanceNameProperty))
        ' Discarded so the open inspector does not carry into later tests.
        mail.Close(Outlook.OlInspectorClose.olDiscard)
    End Sub

    <Fact>
    Public Sub ArchiveOnSend_Never_SendsWithoutArchive_TurnsSettingOff()
        DRARODORGlob.AddInData.ArchivFromOutlook = True
        ' Writes the config file first, so turning the setting off can be stored and read back
        ' below.
        DRARODORGlob.CreateConfigFile()
        Dim mail = NewMail(m_fixture, "Termin Montag", "t.berger@muster-maschinenbau.test")
        WhenShown(Of FrmAskArchiv)(Sub(f)
                                       f.ChBNeverArchiv.Checked = True
                                       f.PbNo.PerformClick()
                                   End Sub)
        mail.Send()

        Assert.True(mail.Sent)
        ' With "never" the sent mail goes straight to Sent Items and not to the holding folder.
        Assert.Equal("Sent Items", CType(mail.Parent, Outlook.MAPIFolder).Name)
        Assert.False(DRARODORGlob.AddInData.ArchivFromOutlook)
        ' The choice is also stored in the config file, not only in memory.
        Assert.Equal("False", XDocument.Load(m_fixture.ConfigFile).Root.Element("email_archiv").Attribute("archiv_on").Value)
    End Sub
End Class
