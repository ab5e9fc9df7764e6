Imports System.Threading
Imports OfficeHost

''' <summary>
''' Startet das Add-in einmal je Prozess im Outlook-Host auf einem eigenen UI-Thread: eigener AppData-Ordner,
''' Kopie des Stand-in-DRARODOR-Ordners mit einer Rechtedatei, Konfiguration mit gewähltem DRARODOR-Ordner und
''' ein Postfach mit einer Kundenmail. Initialize läuft über den Timer der Ribbons; die eigene Adresse wird
''' dabei im InputBox-Dialog eingegeben.
''' </summary>
Public Class TorveTraFixture
    Implements IDisposable

    ''' <summary>
    ''' Entered in the address dialog during startup and listed as the only account in accounts.txt;
    ''' mail m4 comes from the same domain.
    ''' </summary>
    Public Const OwnAddress As String = "k.weber@beispiel-werke.test"
    ''' <summary>
    ''' A new GUID per fixture keeps parallel or leftover runs apart; Dispose deletes the whole
    ''' tree.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "TorveTraTests_" & Guid.NewGuid.ToString("N"))
    Public ReadOnly DrarodorPath As String = Path.Combine(Root, "DRARODOR")
    Public ReadOnly Session As OutlookSession
    ''' <summary>
    ''' A control owned by the UI thread; its Invoke and BeginInvoke carry work over to that thread.
    ''' </summary>
    Private ReadOnly m_Invoker As Control

    Public Sub New()
        ' Must be set before the add-in starts, so that its configuration lands under
        ' Root/AppData, which is the layout configDir mirrors below.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "AppData"))
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_NOUI", "1")
        ' CopyFolder skips log.txt and rights.txt, so each run starts with an empty log and the
        ' rights written below.
        CopyFolder(Path.Combine(RepoRoot, "build", "DRARODOR"), DrarodorPath)
        ' Removes the top-level ini files and everything in Temp, so that startup has to write
        ' them again, as StartTests checks.
        For Each f In Directory.GetFiles(DrarodorPath, "*.ini").Concat(Directory.GetFiles(Path.Combine(DrarodorPath, "Temp")))
            File.Delete(f)
        Next
        File.WriteAllLines(Path.Combine(DrarodorPath, "StandInData", "rights.txt"),
                           {"AddInAllowed=1", "InquiryAllowed=1", "NewsletterAllowed=1", "ArchiveAllowed=1"})
        ' Stand nach dem ersten Start: DRARODOR-Ordner gewählt (state 1), Rechteprüfung noch offen.
        Dim configDir = Path.Combine(Root, "AppData", "DRARODOR GmbH", "WelleRex", "DRARODOR")
        Directory.CreateDirectory(configDir)
        ' State 1 with the local folder set and an empty server path; startup then has to run the
        ' rights check itself.
        File.WriteAllText(Path.Combine(configDir, "WelleRex.xml"),
                          "<WelleRex version=""2.2""><drarodor_settings state=""1"" drarodor_local_path=""" & DrarodorPath & """ drarodor_server_path="""" /></WelleRex>")
        Dim store = Path.Combine(Root, "Store")
        Directory.CreateDirectory(Path.Combine(store, "Inbox"))
        File.WriteAllText(Path.Combine(store, "accounts.txt"), "Katrin Weber <" & OwnAddress & ">")
        WriteMail(store, "m1", "t.berger@muster-maschinenbau.test", "Bestellung zu A-2026-1001")
        WriteMail(store, "m2", "info@unbekannt-firma.test", "Werbung")
        WriteMail(store, "m3", "j.petersen@stahlhandel-nord.test", "Preisliste")
        WriteMail(store, "m4", "kollege@beispiel-werke.test", "Intern")

        ' The constructor blocks until the control exists on the UI thread, because BeginInvoke
        ' needs a created handle.
        Dim ready As New ManualResetEvent(False)
        Dim invoker As Control = Nothing
        ' Creates the control, signals, then runs a message loop with no form, which serves every
        ' later Invoke until the process ends.
        Dim ui As New Thread(Sub()
                                 invoker = New Control()
                                 invoker.CreateControl()
                                 ready.Set()
                                 Application.Run()
                             End Sub)
        ' WinForms dialogs need a single-threaded apartment; as a background thread, it does not
        ' keep the test process alive.
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        ready.WaitOne()
        m_Invoker = invoker

        Dim dll = GetType(ThisAddIn).Assembly.Location
        Dim s As OutlookSession = Nothing
        ' Runs on the UI thread with no answers, so any dialog during Start fails the assertion in
        ' Run.
        Run(Sub() s = OutlookSession.Start(dll, store))
        ' s is assigned inside the lambda on the UI thread; Run returns only after EndInvoke, so
        ' the value is set by the time it is read here.
        Session = s
        ' Der Timer der Ribbons ruft Initialize: erst der Hinweis, dann die Frage nach der eigenen Adresse.
        Assert.Equal(2, RunUntil(Function() DRARODORGlobalsHelper.DRARODOR.IsInitalized, AddressOf Ok, Input(OwnAddress)))
    End Sub

    ''' <summary>
    ''' Walks up from the test binaries until a folder holds DRARODOR.slnx; the marker must exist
    ''' somewhere above, or Parent runs out at the root.
    ''' </summary>
    Public Shared ReadOnly Property RepoRoot As String
        Get
            Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            Do Until File.Exists(Path.Combine(d.FullName, "DRARODOR.slnx"))
                d = d.Parent
            Loop
            Return d.FullName
        End Get
    End Property

    Public ReadOnly Property App As Outlook.Application
        Get
            Return Session.Application
        End Get
    End Property

    ''' <summary>
    ''' The text of log.txt, or an empty string before any call has written it; since CopyFolder
    ''' skips log.txt, only this run's entries appear.
    ''' </summary>
    Public ReadOnly Property StandInLog As String
        Get
            Dim f = Path.Combine(DrarodorPath, "StandInData", "log.txt")
            Return If(File.Exists(f), File.ReadAllText(f), "")
        End Get
    End Property

    ''' <summary>Klickt einen Knopf eines Designer-Ribbons und beantwortet die Dialoge, die dabei aufgehen, der Reihe nach.</summary>
    Public Sub Click(ribbon As String, button As String, context As Object, ParamArray answers() As Action(Of Form))
        Run(Sub() Session.ClickRibbonButton(ribbon, button, context), answers)
    End Sub

    ''' <summary>Führt action auf dem UI-Thread aus; jeder modale Dialog bekommt die nächste Antwort.</summary>
    Public Sub Run(action As Action, ParamArray answers() As Action(Of Form))
        ' BeginInvoke leaves this thread free to poll; a modal dialog runs its own message loop,
        ' so RunUntil's Invoke calls are still served while action is blocked.
        Dim done As IAsyncResult = m_Invoker.BeginInvoke(action)
        Dim given = RunUntil(Function() done.IsCompleted, answers)
        ' EndInvoke rethrows any exception raised by action on the UI thread.
        m_Invoker.EndInvoke(done)
        ' Fails when fewer dialogs appeared than answers were given; surplus dialogs are already
        ' caught inside RunUntil.
        Assert.Equal(answers.Length, given)
    End Sub

    ''' <summary>Wartet (höchstens 90 s), bis eine externe Aktion fertig ist, z.B. ein Aufruf des Stand-ins.</summary>
    Public Shared Sub WaitFor(condition As Func(Of Boolean))
        ' Polls every 100 ms and throws TimeoutException once 90 seconds have passed.
        Dim limit = Now.AddSeconds(90)
        Do Until condition()
            If Now > limit Then Throw New TimeoutException()
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' Answers the topmost modal dialog each 50 ms until finished holds, and returns how many
    ''' answers were used. Example: settings gets answer 1, archive settings over it gets answer 2;
    ''' when settings is on top again, 1 &lt; 2, so it gets answer 3.
    ''' </summary>
    Private Function RunUntil(finished As Func(Of Boolean), ParamArray answers() As Action(Of Form)) As Integer
        ' Je Dialog die Nummer der Antwort, die er zuletzt bekam; ein Dialog, über dem inzwischen ein anderer
        ' beantwortet wurde, ist wieder dran (z.B. Einstellungen nach den Archiveinstellungen).
        Dim answered As New Dictionary(Of Form, Integer)
        Dim given = 0
        Dim limit = Now.AddSeconds(90)
        Do Until finished()
            If Now > limit Then Throw New TimeoutException("nach " & given & " Antworten")
            ' OpenForms is read on the UI thread; the last visible modal form is the most recently
            ' opened one, i.e. the one on top.
            Dim dlg As Form = DirectCast(m_Invoker.Invoke(New Func(Of Form)(
                Function() Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.Modal))), Form)
            ' Without this check, a dialog that is still closing after its answer would be
            ' answered again on the next poll.
            If dlg IsNot Nothing AndAlso (Not answered.ContainsKey(dlg) OrElse answered(dlg) < given) Then
                given += 1
                answered(dlg) = given
                ' A surplus dialog is simply closed, so that the action can end before the
                ' assertion below reports it.
                Dim answer As Action(Of Form) = If(given <= answers.Length, answers(given - 1), Sub(f) f.Close())
                ' Posted rather than invoked, because an answer may open a further modal dialog
                ' that would block an Invoke call.
                m_Invoker.BeginInvoke(New Action(Sub() answer(dlg)))
                Assert.True(given <= answers.Length, "unerwarteter Dialog: " & dlg.Text)
            End If
            Thread.Sleep(50)
        Loop
        Return given
    End Function

    ' Antworten auf Dialoge
    Public Shared Sub Ok(f As Form)
        ' Setting DialogResult on a modal form closes it and returns that value to ShowDialog.
        f.DialogResult = DialogResult.OK
    End Sub

    Public Shared Sub Yes(f As Form)
        f.DialogResult = DialogResult.Yes
    End Sub

    Public Shared Function Input(text As String) As Action(Of Form)
        Return Sub(f)
                   ' Takes the first TextBox in the depth-first order of Controls.
                   Controls(f).OfType(Of TextBox)().First().Text = text
                   f.DialogResult = DialogResult.OK
               End Sub
    End Function

    ''' <summary>Klickt den Knopf mit diesem Namen (z.B. CmdOk) im Dialog.</summary>
    Public Shared Function Press(buttonName As String) As Action(Of Form)
        ' First throws when no button has this Name, which shows up as an error on the UI thread.
        Return Sub(f) Controls(f).OfType(Of Button)().First(Function(b) b.Name = buttonName).PerformClick()
    End Function

    ''' <summary>Wählt im Dateidialog die Datei aus.</summary>
    Public Shared Function ChooseFile(filePath As String) As Action(Of Form)
        Return Sub(f)
                   ' The editable combo box in DropDown style is taken as the file name field, and
                   ' Open is matched with "&" removed, since mnemonics mark the button text.
                   Controls(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = filePath
                   Controls(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
               End Sub
    End Function

    Public Shared Function Controls(c As Control) As IEnumerable(Of Control)
        ' Depth-first, each control followed by all of its descendants; the control passed in is
        ' not included.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function

    Private Shared Sub WriteMail(store As String, id As String, fromAddress As String, subject As String)
        ' The XML is joined from strings without escaping, so subjects and addresses must not
        ' contain "<", "&" or quotes.
        File.WriteAllText(Path.Combine(store, "Inbox", id & ".mail.xml"),
            "<mail><from address=""" & fromAddress & """ /><to name=""Katrin Weber"" address=""" & OwnAddress & """ />" &
            "<subject>" & subject & "</subject><sent>2026-12-01T10:15:00</sent><received>2026-12-01T10:16:00</received><body>Hallo</body></mail>")
    End Sub

    Private Shared Sub CopyFolder(source As String, target As String)
        Directory.CreateDirectory(target)
        For Each f In Directory.GetFiles(source)
            If Path.GetFileName(f) <> "log.txt" AndAlso Path.GetFileName(f) <> "rights.txt" Then File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d In Directory.GetDirectories(source)
            CopyFolder(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Shuts the session down on the UI thread and then removes Root; any failure is swallowed
        ' so that cleanup never fails the run.
        Try
            Run(Sub() Session.Shutdown())
            Directory.Delete(Root, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' Every class marked Collection("TorveTra") shares one fixture, and xUnit runs the tests in a
''' collection one after another.
''' </summary>
<CollectionDefinition("TorveTra")>
Public Class TorveTraCollection
    Implements ICollectionFixture(Of TorveTraFixture)
End Class
