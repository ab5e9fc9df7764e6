Imports System.IO
Imports OfficeHost
Imports WelleRexServers

''' <summary>
''' Startet WelleRex einmal je Testprozess im Outlook-Host (VSTO-Globals lassen sich nur einmal
''' setzen). %AppData% (unter Mono XDG_CONFIG_HOME), der Mail-Store und das DRARODOR-Verzeichnis
''' (Kopie von build/DRARODOR mit einer Rechtedatei) liegen in einem Temp-Ordner. WelleRex.xml wird
''' vorab mit dem DRARODOR-Verzeichnis geschrieben, damit beim Start kein Ordnerdialog kommt.
''' </summary>
Public Class AddInFixture
    Implements IDisposable

    Public Const AllRights As String = "AddInAllowed=1|InquiryAllowed=1|NewsletterAllowed=1|ArchiveAllowed=1|Edition=2|ActiveGlobals=1116"

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "WelleRexTests_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly DrarodorFolder As String = Path.Combine(Folder, "DRARODOR")
    Public ReadOnly ConfigFile As String
    Public ReadOnly Translation As New TranslationServer()
    Public ReadOnly Session As OutlookSession

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Folder, "config"))
        CopyFolder(Path.Combine(RepoRoot(), "build", "DRARODOR"), DrarodorFolder)
        WriteRights(AllRights)
        Translation.Start()

        Dim configFolder = Path.Combine(Folder, "config", "DRARODOR GmbH", "WelleRex", "DRARODOR")
        Directory.CreateDirectory(configFolder)
        ConfigFile = Path.Combine(configFolder, "WelleRex.xml")
        File.WriteAllText(ConfigFile, "<WelleRex version=""2.3""><drarodor_settings state=""1"" drarodor_local_path=""" & DrarodorFolder & """ />" &
                          "<email_archiv archiv_on=""False"" /><translation url=""" & Translation.BaseUrl & """ /></WelleRex>")

        Dim store = Path.Combine(Folder, "Store")
        Directory.CreateDirectory(Path.Combine(store, "Inbox"))
        File.WriteAllText(Path.Combine(store, "accounts.txt"), "Max Muster <max.muster@firma.example>" & vbLf)
        File.WriteAllText(Path.Combine(store, "Inbox", "m1.mail.xml"),
            "<mail><from name=""Anna Berg"" address=""anna.berg@kunde.example"" /><to name=""Max Muster"" address=""max.muster@firma.example"" />" &
            "<subject>Anfrage Schrauben</subject><sent>2026-12-01T10:15:00</sent><received>2026-12-01T10:16:00</received><body>2 Stk. Art. 4711</body></mail>")

        Session = OutlookSession.Start(GetType(ThisAddIn).Assembly.Location, store)
        ' Der Start-Timer setzt refreshFromTimer und ruft Invalidate; der Host fragt dann getVisible
        ' der Tabs ab, und erst das initialisiert DRARODORGlob.
        AddHandler Session.RibbonUI.Invalidated, AddressOf RibbonInvalidated
        WaitForInitialization()
    End Sub

    ''' <summary>
    ''' Eigene Methode: Mono führt den Typinitialisierer von DRARODORGlobalsHelper schon beim
    ''' Übersetzen einer Methode aus, die DRARODORGlob nennt, und der Konstruktor muss vorher
    ''' XDG_CONFIG_HOME setzen.
    ''' </summary>
    Private Shared Sub WaitForInitialization()
        Dim until = Date.Now.AddSeconds(90)
        Do Until DRARODORGlob.IsInitalized OrElse Date.Now > until
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Private Sub RibbonInvalidated(controlId As String)
        SyncLock Me
            Session.IsVisible("COIExplorerTabDRARODOR")
        End SyncLock
    End Sub

    ''' <summary>
    ''' Schreibt StandInData/rights.txt (Zeilen durch | getrennt) und lässt die Rechte neu prüfen.
    ''' </summary>
    Public Sub WriteRights(rights As String)
        File.WriteAllText(Path.Combine(DrarodorFolder, "StandInData", "rights.txt"), rights.Replace("|", vbLf) & vbLf)
        If DRARODORGlob.IsInitalized Then Call New DRARODORInstallationChecker().CheckInstallation()
    End Sub

    ''' <summary>
    ''' Die Zeilen von StandInData/log.txt: jeder Aufruf des DRARODOR-Stand-ins mit seinem Ergebnis.
    ''' </summary>
    Public Function LogLines() As List(Of String)
        Dim log = Path.Combine(DrarodorFolder, "StandInData", "log.txt")
        Return If(File.Exists(log), File.ReadAllLines(log).ToList(), New List(Of String))
    End Function

    Public Shared Function RepoRoot() As String
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "DRARODOR.slnx"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return dir
    End Function

    Friend Shared Sub CopyFolder(source As String, target As String)
        Directory.CreateDirectory(target)
        For Each f In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)), True)
        Next
        For Each d In Directory.GetDirectories(source)
            CopyFolder(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Session.Shutdown()
        Translation.Dispose()
    End Sub
End Class

<CollectionDefinition("DRARODORGlob")>
Public Class DRARODORGlobCollection
    Implements ICollectionFixture(Of AddInFixture)
End Class
