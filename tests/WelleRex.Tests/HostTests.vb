Imports System.IO

''' <summary>
''' WelleRex im Office-Host-Programm, wie ein Benutzer es startet (OfficeHost.exe --outlook App.dll
''' --script …): eigener Temp-Ordner mit DRARODOR-Kopie samt Rechtedatei, Konfiguration und Postfach.
''' Der Host muss nach Dialogen bedienbar bleiben und sich beenden lassen; das Add-in läuft mit
''' seinem eigenen Ordner.
''' </summary>
Public Class HostTests
    Private ReadOnly m_root As String = Path.Combine(Path.GetTempPath(), "WelleRexHostTests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_config As String = Path.Combine(m_root, "config", "DRARODOR GmbH", "WelleRex", "DRARODOR")
    ' App.dll liegt wie im README im Build-Ordner des Add-ins, nicht neben OfficeHost.exe.
    Private ReadOnly m_appDll As String = Path.Combine(AddInFixture.RepoRoot(), "WelleRex",
        AppDomain.CurrentDomain.BaseDirectory.Substring(Path.Combine(AddInFixture.RepoRoot(), "tests", "WelleRex.Tests").Length).Trim(Path.DirectorySeparatorChar), "App.dll")

    ''' <summary>
    ''' Startet den Host mit den Schritten (nach der Initialisierung des Add-ins) und gibt zurück, ob er
    ''' sich binnen 60 s beendet hat, mit seiner Ausgabe.
    ''' </summary>
    Private Function RunHost(ParamArray steps() As String) As (Ended As Boolean, Output As String)
        Dim drarodor = Path.Combine(m_root, "DRARODOR")
        AddInFixture.CopyFolder(Path.Combine(AddInFixture.RepoRoot(), "build", "DRARODOR"), drarodor)
        File.WriteAllText(Path.Combine(drarodor, "StandInData", "rights.txt"), AddInFixture.AllRights.Replace("|", vbLf))
        Directory.CreateDirectory(m_config)
        File.WriteAllText(Path.Combine(m_config, "WelleRex.xml"), "<WelleRex version=""2.3""><drarodor_settings state=""1"" drarodor_local_path=""" & drarodor & """ />" &
                          "<translation url=""http://127.0.0.1:9/"" /></WelleRex>")
        Directory.CreateDirectory(Path.Combine(m_root, "Store", "Inbox"))
        Dim script = Path.Combine(m_root, "script.txt")
        File.WriteAllLines(script, {"wait 10000"}.Concat(steps))

        Dim start As New ProcessStartInfo("mono", String.Format("""{0}"" --outlook ""{1}"" --store ""{2}"" --script ""{3}""",
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OfficeHost.exe"), m_appDll, Path.Combine(m_root, "Store"), script)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        start.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(m_root, "config")
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using host = Process.Start(start)
            Dim errors = host.StandardError.ReadToEndAsync()
            Dim output = host.StandardOutput.ReadToEndAsync()
            Dim ended = host.WaitForExit(60000)
            If Not ended Then host.Kill()
            Return (ended, output.Result & errors.Result)
        End Using
    End Function

    <Fact>
    Public Sub About_ClosedByItsButton_HostTakesQuit_ShowsTheAddInsOwnDate()
        Dim run = RunHost("click COIExplorerButtonInfo", "press CmdOk", "quit")

        Assert.True(run.Ended, run.Output)
        Assert.Contains("script: press CmdOk", run.Output)
        Assert.DoesNotContain("script step", run.Output)
        ' AddInDate ist die Schreibzeit von App.dll in AppDomain.BaseDirectory, nicht die einer Datei neben dem Host.
        Dim cache = XDocument.Load(Path.Combine(m_config, "WelleRexLanguageResources.xml"))
        Assert.Equal(File.GetLastWriteTime(m_appDll), Xml.XmlConvert.ToDateTime(cache.Root.Element("AddInDate").Value, Xml.XmlDateTimeSerializationMode.Local))
    End Sub

    <Fact>
    Public Sub SettingsReset_EndsTheHostOnceTheDialogIsClosed()
        Dim run = RunHost("click COIExplorerButtonSettings", "press Einstellungen zurücksetzen und DRARODOR-Verzeichnis trennen", "press Yes")

        Assert.True(run.Ended, run.Output)
        Assert.DoesNotContain("script step", run.Output)
        Assert.False(File.Exists(Path.Combine(m_config, "WelleRex.xml")))
    End Sub
End Class

''' <summary>
''' Was in Office nicht zu sehen oder gesperrt ist, lässt sich auch über den Host nicht klicken.
''' </summary>
<Collection("DRARODORGlob")>
Public Class HostClickTests
    Private ReadOnly m_fixture As AddInFixture

    Public Sub New(fixture As AddInFixture)
        m_fixture = fixture
    End Sub

    <Fact>
    Public Sub Click_SetBackOnAMailThatIsNoReminder_IsHidden_DoesNothing()
        Dim mail = ArchiveJobTests.ReceivedMail(m_fixture, "Lieferschein 5512", "info@muster-maschinenbau.test")
        Assert.False(m_fixture.Session.IsVisible("MICEmailReminderSetBack", m_fixture.Session.Explorer.Selection))

        m_fixture.Session.Click("MICEmailReminderSetBack15Min", m_fixture.Session.Explorer.Selection)

        Assert.Contains(ArchiveJobTests.MailsIn(m_fixture, "Inbox"), Function(m) m.Subject = "Lieferschein 5512")
        Assert.DoesNotContain(ArchiveJobTests.MailsIn(m_fixture, "Deleted Items"), Function(m) m.Subject = "Lieferschein 5512")
    End Sub
End Class
