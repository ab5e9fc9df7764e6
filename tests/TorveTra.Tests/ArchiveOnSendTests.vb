''' <summary>
''' Tests archiving on send in the Outlook add-in. A compose mail is built on the fixture's thread,
''' sent while the fixture answers the archive question, and then checked in Sent Items, in its
''' DRARODOR_Send_Archiv subfolder and in the CSV files the DRARODOR program writes. The first test
''' then calls the add-in's archive timer handler once by hand, which moves the parked copy back and
''' files it; the second shows that cancel, or an archive run ending with exit code 3, keeps the
''' mail unsent and still marked archivable. Environment variable changes are undone in Finally
''' blocks.
''' </summary>
<Collection("TorveTra")>
Public Class ArchiveOnSendTests
    Private ReadOnly m_Fx As TorveTraFixture

    Public Sub New(fx As TorveTraFixture)
        m_Fx = fx
    End Sub

    ''' <summary>
    ''' The mail is assigned inside the Run callback, on the thread that owns the session, and
    ''' returned afterwards; recipients are added by address text.
    ''' </summary>
    Private Function NewMail(subject As String, ParamArray recipients() As String) As Outlook.MailItem
        Dim mail As Outlook.MailItem = Nothing
        m_Fx.Run(Sub()
                     mail = DirectCast(m_Fx.Session.NewMailInspector().CurrentItem, Outlook.MailItem)
                     mail.Subject = subject
                     mail.Body = "Text"
                     For Each r In recipients
                         mail.Recipients.Add(r)
                     Next
                 End Sub)
        Return mail
    End Function

    ''' <summary>
    ''' Cast throws if the folder holds an item that is not a MailItem; matching is on the exact
    ''' subject.
    ''' </summary>
    Private Function FolderMails(folder As Outlook.MAPIFolder, subject As String) As List(Of Outlook.MailItem)
        Return folder.Items.Cast(Of Outlook.MailItem)().Where(Function(m) m.Subject = subject).ToList()
    End Function

    <Fact>
    Public Sub Yes_ArchivesData_SentCopyGoesToSendArchiv_TimerArchivesFilesAndMovesItBack()
        Dim sentItems = m_Fx.App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
        Dim mail = NewMail("Angebot Lagerbock", "t.berger@muster-maschinenbau.test")
        ' The handler presses PbYes in the dialog that appears while Send runs.
        m_Fx.Run(Sub() mail.Send(), TorveTraFixture.Press("PbYes"))
        Assert.True(mail.Sent)
        Dim sendArchiv = sentItems.Folders.Cast(Of Outlook.MAPIFolder)().Single(Function(f) f.Name = "DRARODOR_Send_Archiv")
        ' Single requires exactly one parked copy; the DRARODORMustArchiveId property marks it as
        ' still to be archived.
        Dim parked = FolderMails(sendArchiv, "Angebot Lagerbock").Single()
        Assert.NotNull(parked.UserProperties.Find("DRARODORMustArchiveId"))
        Assert.Contains("Angebot Lagerbock", File.ReadAllText(Path.Combine(m_Fx.DrarodorPath, "StandInData", "Archiv", "Vormerkungen.csv")))

        ' Ein Tick des Archiv-Timers (der Timer selbst feuert erst nach 30 s)
        m_Fx.Run(Sub() DirectCast(m_Fx.Session.AddIn, ThisAddIn).m_ArchiveTimer_Elapsed(Nothing, Nothing))
        Assert.Empty(FolderMails(sendArchiv, "Angebot Lagerbock"))
        ' After the tick the copy must be back in Sent Items exactly once, with the marker removed
        ' and the archived category set.
        Dim back = FolderMails(sentItems, "Angebot Lagerbock").Single()
        Assert.Null(back.UserProperties.Find("DRARODORMustArchiveId"))
        Assert.Contains("in DRARODOR archiviert", back.Categories)
        Assert.Contains("Angebot Lagerbock", File.ReadAllText(Path.Combine(m_Fx.DrarodorPath, "StandInData", "Archiv", "Muster Maschinenbau GmbH", "Archiv.csv")))
    End Sub

    <Fact>
    Public Sub CancelInTheDialogOrArchiveExitCode3_StopTheSend_AndAskAgainNextTime()
        Dim mail = NewMail("Zwei Partner", "t.berger@muster-maschinenbau.test", "j.petersen@stahlhandel-nord.test")
        Try
            m_Fx.Run(Sub() mail.Send(), TorveTraFixture.Press("PbCancel"))
            Assert.False(mail.Sent)
            ' Archivierung abgebrochen (Exit-Code 3): die Mail bleibt ungesendet.
            Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", "-1")
            Try
                ' With the choice -1 the archive run ends with exit code 3; the variable is
                ' cleared in Finally so later tests get no choice.
                m_Fx.Run(Sub() mail.Send(), TorveTraFixture.Press("PbYes"))
            Finally
                Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", Nothing)
            End Try
            Assert.False(mail.Sent)
            Assert.Contains("Archivierung abgebrochen", m_Fx.StandInLog)
            ' The property name ends with the instance name; a value of 1 keeps the mail
            ' archivable, so the next send asks again.
            Assert.Equal(1, CInt(mail.ItemProperties("DRARODORArchivable" & DRARODORGlobalsHelper.DRARODOR.InstanceNameProperty).Value))
        Finally
            ' Discarding closes the compose window without saving, even when an assertion above
            ' failed.
            m_Fx.Run(Sub() mail.GetInspector.Close(Outlook.OlInspectorClose.olDiscard))
        End Try
    End Sub
End Class
