Imports WelleRexServers

''' <summary>
''' CRM über die Pipe "drarodor.crm.&lt;Benutzer&gt;" mit dem CRM-Stand-in: Kontextmenü und Öffnen
''' einer Mail mit "CRM beim Öffnen".
''' </summary>
<Collection("DRARODORGlob")>
Public Class CrmPipeTests
    ''' <summary>
    ''' Shared fixture of the "DRARODORGlob" collection.
    ''' </summary>
    Private ReadOnly m_fixture As AddInFixture

    Public Sub New(fixture As AddInFixture)
        m_fixture = fixture
    End Sub

    <Fact>
    Public Sub ContextMenuAndOpen_ShowSenderOrFirstRecipient_UnknownAddressGivesMessage()
        ' Using stops the pipe server at the end, also when an assertion fails.
        Using crm As New CrmPipeServer()
            crm.AddContact("anna.berg@kunde.test", "Anna Berg", "Berg GmbH")
            crm.AddContact("otto@lieferant.test", "Otto Lang", "Lang KG")
            ' Started after the contacts are added, so each lookup sees both.
            crm.Start()

            ' The sender differs in case from the stored contact, yet the first opened contact is
            ' found.
            ArchiveJobTests.ReceivedMail(m_fixture, "Termin Montag", "Anna.Berg@kunde.test")
            m_fixture.Session.Click("MICCrmByMailAddress")
            ' Von einem eigenen Konto: der erste Empfänger.
            ArchiveJobTests.ReceivedMail(m_fixture, "Bestellung Lang", "max.muster@firma.example", "otto@lieferant.test")
            ' The sender is the mailbox's own address, so the lookup uses the first recipient.
            m_fixture.Session.Click("MICCrmByMailAddress")
            Assert.Equal({"Anna Berg", "Otto Lang"}, crm.OpenedContacts.Select(Function(c) c.Name))

            ' Saved and restored in Finally so the setting does not carry into other tests.
            Dim showOnOpen = DRARODORGlob.AddInData.CrmShowOnOpenEmail
            DRARODORGlob.AddInData.CrmShowOnOpenEmail = True
            Try
                Dim inspector = m_fixture.Session.Open(ArchiveJobTests.ReceivedMail(m_fixture, "Rechnung 17", "anna.berg@kunde.test"))
                inspector.Close(Outlook.OlInspectorClose.olDiscard)
            Finally
                DRARODORGlob.AddInData.CrmShowOnOpenEmail = showOnOpen
            End Try
            ' Opening the mail with the setting on added a third opened contact.
            Assert.Equal(3, crm.OpenedContacts.Count)

            Dim message As String = Nothing
            ' Registered before the click because the message box is modal; it is matched by its
            ' form type name.
            ArchiveJobTests.WhenShown(Of Form)(Sub(box)
                                                   message = ArchiveJobTests.MessageText(box)
                                                   box.Close()
                                               End Sub, Function(f) f.GetType().Name = "MessageBoxForm")
            ArchiveJobTests.ReceivedMail(m_fixture, "Werbung Kalender 2027", "werbung@unbekannt.test")
            m_fixture.Session.Click("MICCrmByMailAddress")
            Assert.Equal(DRARODORGlob.GetResourceString("ui.callCrmByEmailAddress.crmCannotBeOpened"), message)
            ' An unknown address opens no contact, so the count stays at three.
            Assert.Equal(3, crm.OpenedContacts.Count)
        End Using
    End Sub

End Class
