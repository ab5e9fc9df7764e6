Imports System.IO

''' <summary>
''' Start im Outlook-Host: Konfiguration, Pfade, Rechteprüfung über den Messenger-Stand-in,
''' Sprachtexte; danach die Sichtbarkeit je Recht.
''' </summary>
<Collection("DRARODORGlob")>
Public Class StartTests
    Private ReadOnly m_fixture As AddInFixture

    Public Sub New(fixture As AddInFixture)
        m_fixture = fixture
    End Sub

    <Fact>
    Public Sub Start_ReadsConfig_SetsPaths_ChecksRights_LoadsLanguage_WritesConfig()
        ' Start was run by the fixture; both paths are derived from the DRARODOR folder by
        ' appending \Temp and \Resources.
        Assert.True(DRARODORGlob.IsInitalized)
        With DRARODORGlob.DrarodorApp
            Assert.Equal(m_fixture.DrarodorFolder, .DrarodorLocalPath)
            Assert.Equal(m_fixture.DrarodorFolder & "\Temp", .DRARODORLocalTempPath)
            Assert.Equal(m_fixture.DrarodorFolder & "\Resources", .DRARODORLocalResourcePath)
            Assert.True(.InstallationComplete)
            Assert.Equal(DRARODORVersionEdition.Profi, .Edition)
            Assert.Equal("de", .LanguageId)
        End With
        ' Backslashes are turned into forward slashes to match the form of the fixture's config
        ' path.
        Assert.Equal(m_fixture.ConfigFile, DRARODORGlob.AddInData.ConfigFilePath.Replace("\", "/"))
        Assert.False(DRARODORGlob.AddInData.ArchivFromOutlook)

        Assert.Equal("Einstellungen", DRARODORGlob.GetResourceString("ui.ribbon.settings"))
        Assert.Equal("Sammelbestellung mit Positionen", DRARODORGlob.Resource_Description(635408))
        Assert.True(File.Exists(Path.Combine(m_fixture.DrarodorFolder, "Resources", "WelleRexLanguage.xml")))
        Assert.NotNull(DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling)

        ' Die Datei wurde im Format 2.3 neu geschrieben und wird so wieder gelesen.
        Dim config = XDocument.Load(m_fixture.ConfigFile).Root
        Assert.Equal("2.3", config.Attribute("version").Value)
        Assert.Equal("False", config.Element("email_archiv").Attribute("archiv_on").Value)
        Assert.Equal("True", config.Element("view").Attribute("tab_new_email_view").Value)
        ' No key containing "Allowed" in the config shows the rights are not saved into it.
        Assert.DoesNotContain("Allowed", config.ToString())
    End Sub

    ''' <summary>
    ''' config.ini im Programmordner: eine Zeile ohne "=" wird übergangen, die übrigen gelten.
    ''' </summary>
    <Fact>
    Public Sub ConfigIni_LineWithoutEquals_IsSkipped()
        ' A config.ini in the program folder is read when AddInData is built; Finally deletes it
        ' again.
        Dim ini = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "config.ini")
        ' Saved because the new AddInData may set the shared log path; Finally restores it.
        Dim logFile = DRARODORGlob.GetLogFilePath()
        File.WriteAllLines(ini, {"Instance", "ShowName = ""DRARODOR Test"""})
        Try
            Dim data As New AddInData(DRARODORGlob)
            ' The "Instance" line has no "=", so it is skipped and InstanceName keeps "DRARODOR";
            ' the quotes around the ShowName value are removed.
            Assert.Equal("DRARODOR", data.InstanceName)
            Assert.Equal("DRARODOR Test", data.ShowName)
        Finally
            File.Delete(ini)
            DRARODORGlob.SetLogFilePath(logFile)
        End Try
    End Sub

    <Fact>
    Public Sub Rights_EachOffHidesItsControls_OnShowsThem()
        Dim session = m_fixture.Session
        Dim insp = session.NewMailInspector()
        Try
            ' Maps each right key to the controls it hides and the action whose availability it
            ' decides.
            Dim checks = New Dictionary(Of String, (Ids As String(), Action As COAAction)) From {
                {"AddInAllowed", ({"COIExplorerTabDRARODOR", "COIExplorerGroupEmailReminder", "COIWriteButtonInsertSalutation", "MICEmailReminderOverview", "MICCrmByMailAddress"}, COAAction.COA_FT_CallInfo)},
                {"InquiryAllowed", ({"COIWriteGroupInquiry", "COIWriteButtonInquirySend"}, COAAction.COA_FT_SendInquiry)},
                {"NewsletterAllowed", ({"COIWriteGroupNewsletter", "COIWriteButtonSendNewsletter"}, COAAction.COA_FT_SendNewsletter)},
                {"ArchiveAllowed", ({"COIExplorerGroupArchiv", "COIExplorerButtonShowArchive", "COIWriteGroupInfo", "MICDoArchive"}, COAAction.COA_FT_Archive)}}
            For Each check In checks
                ' Writes all rights with just this one set to 0, so each pass tests a single
                ' right.
                m_fixture.WriteRights(AddInFixture.AllRights.Replace(check.Key & "=1", check.Key & "=0"))
                For Each id In check.Value.Ids
                    Assert.False(session.IsVisible(id, ContextFor(session, id, insp)), check.Key & " aus: " & id)
                Next
                ' AddInAllowed is checked only through visibility while it is off; its action is
                ' checked only when on.
                If check.Key <> "AddInAllowed" Then Assert.False(DRARODORGlob.CheckFunctionAvailible(check.Value.Action, True), check.Key)
                ' All rights are restored before the next pass, so passes do not affect each
                ' other.
                m_fixture.WriteRights(AddInFixture.AllRights)
                For Each id In check.Value.Ids
                    Assert.True(session.IsVisible(id, ContextFor(session, id, insp)), check.Key & " an: " & id)
                Next
                Assert.True(DRARODORGlob.CheckFunctionAvailible(check.Value.Action, True), check.Key)
            Next
            ' The write tab shows "DRARODOR"; a settings label different from its own id shows it
            ' comes from the language texts.
            Assert.Equal("DRARODOR", session.GetLabel("COIWriteTabDRARODOR", insp))
            Assert.NotEqual("COIExplorerButtonSettings", session.GetLabel("COIExplorerButtonSettings", session.Explorer))
        Finally
            m_fixture.WriteRights(AddInFixture.AllRights)
            ' Finally restores all rights and discards the test inspector, whatever assertion
            ' failed.
            insp.Close(Outlook.OlInspectorClose.olDiscard)
        End Try
    End Sub

    ''' <summary>
    ''' COIWrite controls are checked against the mail inspector and MIC menu items against the
    ''' explorer selection; every other id uses the explorer.
    ''' </summary>
    Private Shared Function ContextFor(session As OfficeHost.OutlookSession, id As String, insp As Outlook.Inspector) As Object
        If id.StartsWith("COIWrite") Then Return insp
        If id.StartsWith("MIC") Then Return session.Explorer.Selection
        Return session.Explorer
    End Function
End Class
