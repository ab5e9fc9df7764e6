Imports System.IO
Imports DevExpress.XtraEditors
Imports WelleRexServers

''' <summary>
''' Kontextmenü "E-Mail ins Projektmanagement" im Outlook-Host: Maske gegen den PM-Stand-in,
''' Zwischenablage, fehlendes Modul; CRM-Aufruf ohne Pipe.
''' </summary>
<Collection("DRARODORGlob")>
Public Class ProjectManagementJobTests
    Implements IDisposable

    ''' <summary>
    ''' FrmConnectToProjectManagement baut seinen Datenhandler einmal je Prozess mit den dann
    ''' gültigen Einstellungen, daher ein Server für alle Tests dieser Klasse.
    ''' </summary>
    Private Shared s_server As ProjectManagementServer

    Private ReadOnly m_fixture As AddInFixture

    Public Sub New(fixture As AddInFixture)
        m_fixture = fixture
        ' Row 3 has groupId "Warten" rather than "warten", so the group count "Warten 2" in the
        ' first test shows group matching ignores case.
        If s_server Is Nothing Then
            s_server = New ProjectManagementServer(Path.Combine(fixture.Folder, "PmServer"))
            s_server.State.Users.Add(New PmUser With {.UserName = "mmuster", .Password = "geheim123"})
            s_server.State.RowGroups.Add(New PmRowGroup With {.Name = "offen", .Title = "Offen", .Index = 1})
            s_server.State.RowGroups.Add(New PmRowGroup With {.Name = "warten", .Title = "Warten", .Index = 2})
            s_server.State.Rows.Add(New PmRow With {.Id = 1, .Values = New Dictionary(Of String, String) From {{"groupId", "offen"}, {"subject", "Angebot Meier"}}})
            s_server.State.Rows.Add(New PmRow With {.Id = 2, .Values = New Dictionary(Of String, String) From {{"groupId", "warten"}, {"subject", "Rückruf Huber"}}})
            s_server.State.Rows.Add(New PmRow With {.Id = 3, .Values = New Dictionary(Of String, String) From {{"groupId", "Warten"}, {"subject", "Muster Schulz"}}})
            ' Rows 1 to 3 exist, so the row created by the new-task mask gets id 4.
            s_server.State.NextRowId = 4
            s_server.Start()
        End If
        ' Written on every construction, because Dispose and the last test switch availability off
        ' again.
        With DRARODORGlob.ProjectManagementSettings
            .ProjectManagamentAvailable = True
            .ProjectManagamentUrl = s_server.BaseUrl
            .ProjectManagamentUser = "mmuster"
            .ProjectManagamentPassword = "geheim123"
        End With
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DRARODORGlob.ProjectManagementSettings.ProjectManagamentAvailable = False
    End Sub

    ''' <summary>
    ''' If neither a property nor a field of that name exists, GetValue is called on Nothing and
    ''' throws, failing the test.
    ''' </summary>
    Private Shared Function Member(Of T)(form As Form, name As String) As T
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' WithEvents-Felder sind Eigenschaften, die übrigen Felder.
        Dim prop = form.GetType().GetProperty(name, flags)
        Return CType(If(prop IsNot Nothing, prop.GetValue(form), form.GetType().GetField(name, flags).GetValue(form)), T)
    End Function

    ''' <summary>
    ''' Returns the Value of each list item in display order, for casting to the model types.
    ''' </summary>
    Private Shared Function Values(list As ImageListBoxControl) As List(Of Object)
        Return CType(list, ListBox).Items.Cast(Of Controls.ListBoxItem)().Select(Function(i) i.Value).ToList()
    End Function

    ''' <summary>
    ''' Klickt "per Maske" für eine neue Mail; choose wählt in der Maske aus, sobald die Gruppen
    ''' geladen sind, und gibt den Knopf zurück, der die Mail verknüpft. True, wenn das Ergebnis kam.
    ''' </summary>
    Private Function ConnectByMask(subject As String, choose As Func(Of Form, ImageListBoxControl, ImageListBoxControl, String)) As Boolean
        ' The handler for the form is registered before the click that opens it.
        ArchiveJobTests.ReceivedMail(m_fixture, subject, "einkauf@kunde.test")
        Dim resultShown As Boolean
        ArchiveJobTests.WhenShown(Of FrmConnectToProjectManagement)(
            Sub(form)
                Dim groupList = Member(Of ImageListBoxControl)(form, "m_listBoxProjectManagementRowGroup")
                ' The form fills its group list after it appears, so the choice waits for both
                ' groups; there are two in the server state.
                ArchiveJobTests.WaitFor(Function() groupList.ItemCount = 2, 20)
                Member(Of SimpleButton)(form, choose(form, groupList, Member(Of ImageListBoxControl)(form, "m_listBoxProjectManagementRow"))).PerformClick()
                ' The result label turning visible marks the upload as finished; False when it
                ' does not appear within the limit of 20.
                resultShown = ArchiveJobTests.WaitFor(Function() form.GetType().GetField("m_labelResult", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form).Visible, 20)
            End Sub)
        ' The click runs last, so the handler registered above is already waiting for the form.
        m_fixture.Session.Click("MICEmailToProjectManagementByMask")
        Return resultShown
    End Function

    <Fact>
    Public Sub ByMask_ListsGroups_FiltersTasksByGroup_UploadsMailToSelectedOrNewTask()
        Dim groups As New List(Of String), tasksOfWarten As New List(Of String)
        Assert.True(ConnectByMask("Anfrage Rohre",
            Function(form, groupList, rowList)
                ' Records each group as title and task count, giving "Offen 1" and "Warten 2".
                groups.AddRange(Values(groupList).Cast(Of ProjectManagementRowGroupModel).Select(Function(g) $"{g.Title} {g.RowCount}"))
                ' Selecting the second group filters the task list down to that group's tasks.
                groupList.SelectedIndex = 1
                tasksOfWarten.AddRange(Values(rowList).Cast(Of ProjectManagementRow).Select(Function(r) r.Subject))
                rowList.SelectedIndex = 0
                Return "m_buttonConnectToSelectedProjectManagementRow"
            End Function))
        Assert.Equal({"Offen 1", "Warten 2"}, groups)
        Assert.Equal({"Rückruf Huber", "Muster Schulz"}, tasksOfWarten)
        ' The first task of Warten is row 2, so the mail is stored under its attachment folder,
        ' named after the subject plus ".msg".
        Assert.True(File.Exists(Path.Combine(s_server.AttachmentFolder(2), "Anfrage Rohre.msg")))

        Assert.True(ConnectByMask("Anfrage Flansche",
            Function(form, groupList, rowList)
                ' The first group is "offen", which the new task is expected to carry.
                groupList.SelectedIndex = 0
                ArchiveJobTests.WhenShown(Of FrmProjectManagementNewRow)(
                    Sub(newRow)
                        Dim subjectEdit = Member(Of TextEdit)(newRow, "m_editRowAddRow")
                        ' Erst nach dem Lesen der Benutzer nimmt die Maske den Betreff an.
                        ArchiveJobTests.WaitFor(Function() Not Member(Of ComponentModel.BackgroundWorker)(newRow, "m_bgw").IsBusy, 20)
                        subjectEdit.Text = "Flansche DN50"
                        Member(Of SimpleButton)(newRow, "m_buttonAdd").PerformClick()
                    End Sub)
                Return "m_buttonConnectToNewProjectManagementRow"
            End Function))
        ' The last row in the server state is the one just created by the new-task form.
        Dim created = s_server.State.Rows.Last()
        Assert.Equal({"offen", "Flansche DN50"}, {created.Values("groupId"), created.Values("subject")})
        Assert.Equal({"Anfrage Flansche.msg"}, created.Attachments)
        ' Temporary .msg files written for the upload must be removed from Temp\WelleRexEmails.
        Assert.Empty(Directory.GetFiles(Path.Combine(m_fixture.DrarodorFolder, "Temp", "WelleRexEmails"), "*.msg"))

        ' Die Einstellungen stehen in WelleRex.xml.
        DRARODORGlob.CreateConfigFile()
        Dim settings = XDocument.Load(m_fixture.ConfigFile).Root.Element("project_management")
        Assert.Equal({"True", s_server.BaseUrl, "mmuster"}, {settings.@available, settings.@url, settings.@user})
    End Sub

    <Fact>
    Public Sub ByClipboard_PutsEncodedMailOnClipboard()
        Dim mail = ArchiveJobTests.ReceivedMail(m_fixture, "Reklamation Ventil", "service@kunde.test")
        Dim message As String = Nothing
        ' Matches the message box by its type name, reads its text and closes it, so the menu
        ' click can return.
        ArchiveJobTests.WhenShown(Of Form)(Sub(box)
                                               message = ArchiveJobTests.MessageText(box)
                                               box.Close()
                                           End Sub, Function(f) f.GetType().Name = "MessageBoxForm")

        m_fixture.Session.Click("MICEmailToProjectManagementByClipboard")

        Assert.Equal(DRARODORGlob.GetResourceString("ui.connectToProjectManagement.isInClipboard"), message)
        ' Clipboard layout: a begin line, fileName, contentType and length lines, one further
        ' line, then Base64 lines from index 5 up to the end line.
        Dim text = Clipboard.GetText().Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(DRARODOR.Utils.TextEncodedFile.BeginLine, text(0))
        Assert.Equal("fileName: Reklamation Ventil.msg", text(1))
        Assert.Equal("contentType: application/vnd.ms-outlook", text(2))
        ' Joins the Base64 lines up to the end line and decodes them into the mail bytes.
        Dim content = Convert.FromBase64String(String.Join("", text.Skip(5).TakeWhile(Function(l) l <> DRARODOR.Utils.TextEncodedFile.EndLine)))
        ' The length line states the decoded byte count, not the length of the Base64 text.
        Assert.Equal("length: " & content.Length, text(3))
        Dim copy = Path.Combine(m_fixture.Folder, "Reklamation.msg")
        mail.SaveAs(copy, Outlook.OlSaveAsType.olMSG)
        ' The decoded bytes must equal a fresh .msg save of the same mail.
        Assert.Equal(File.ReadAllBytes(copy), content)
        Assert.Empty(Directory.GetFiles(Path.Combine(m_fixture.DrarodorFolder, "Temp", "WelleRexEmails"), "*.msg"))
    End Sub

    <Fact>
    Public Sub WithoutProjectManagementOrCrmPipe_FunctionMissingShows()
        ' With project management off, the mask entry opens the missing-function form; so does the
        ' CRM entry, which finds no pipe here.
        DRARODORGlob.ProjectManagementSettings.ProjectManagamentAvailable = False
        ArchiveJobTests.ReceivedMail(m_fixture, "Frage Preis", "info@kunde.test")
        Dim shown As New List(Of String)
        For Each id In {"MICEmailToProjectManagementByMask", "MICCrmByMailAddress"}
            ' Registered anew before each click, and the form is closed, so the next click can
            ' open its own form.
            ArchiveJobTests.WhenShown(Of FrmFunctionMissing)(Sub(f)
                                                                 shown.Add(id)
                                                                 f.Close()
                                                             End Sub)
            m_fixture.Session.Click(id)
        Next
        ' Both ids in click order show that each entry opened the form once.
        Assert.Equal({"MICEmailToProjectManagementByMask", "MICCrmByMailAddress"}, shown)
    End Sub

End Class
