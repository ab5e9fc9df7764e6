Imports System.IO
Imports System.Threading
Imports OfficeHost
Imports Xunit

''' <summary>
''' Startet TellaLia einmal je Prozess im Word-Host, auf einem eigenen UI-Thread mit Nachrichtenschleife
''' (der Timer des Menübands und die modalen Dialoge laufen dort). %AppData% zeigt auf einen Temp-Ordner,
''' der DRARODOR-Ordner ist eine Kopie von build/DRARODOR mit einer Rechte-Datei des Tests.
''' </summary>
Public Class TellaLiaHost
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "TellaLiaTests_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly DrarodorPath As String = Path.Combine(Root, "DRARODOR")
    Public ReadOnly ConfigFolder As String = Path.Combine(Root, "config", "DRARODOR GmbH", "TellaLia", "DRARODOR")
    Public Session As WordSession
    Private m_ui As Form

    Public Sub New()
        ' Unter Mono ist ApplicationData = XDG_CONFIG_HOME; gesetzt, bevor DRARODORGlobals es liest.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"))
        CopyFolder(Path.Combine(RepoRoot(), "build", "DRARODOR"), DrarodorPath)
        File.WriteAllLines(Path.Combine(DrarodorPath, "StandInData", "rights.txt"), {"AddInAllowed=1"})
        ' Ein Brief ohne Art: sein Textbaustein ist unvollständig und wird beim Import übersprungen.
        Dim master As String = Path.Combine(DrarodorPath, "StandInData", "Stammdaten.xml")
        File.WriteAllText(master, File.ReadAllText(master).Replace("</Stammdaten>",
            "<Brief Nr=""4713"" Art="""" Name=""Ohne Art"" Kunde=""10003""><Textbaustein Position=""1"" Name=""Ohne Art"" Datei=""Textbausteine/zahlungserinnerung.doc"" /></Brief></Stammdaten>"))
        ' Stand nach der ersten Auswahl des DRARODOR-Ordners (der Ordner-Dialog kommt so nicht).
        Directory.CreateDirectory(ConfigFolder)
        File.WriteAllText(Path.Combine(ConfigFolder, "TellaLia.xml"),
            "<TellaLia version=""1.0""><drarodor_settings state=""1"" drarodor_local_path=""" & DrarodorPath & """ /></TellaLia>")
        File.WriteAllText(Path.Combine(Root, "Brief.txt"), "")

        Dim ready As New ManualResetEvent(False)
        Dim uiThread As New Thread(Sub()
                                       m_ui = New Form()
                                       m_ui.CreateControl()
                                       Dim h = m_ui.Handle
                                       ready.Set()
                                       Application.Run()
                                   End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        ready.WaitOne()

        OnUi(Sub() Session = WordSession.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TellaLia.dll"), Path.Combine(Root, "Brief.txt")))
        ' Der Timer von RibbonMain führt DRARODOR.Initialize aus (Konfiguration, Sprache, Rechteprüfung).
        WaitFor(Function() DRARODORGlobalsHelper.DRARODOR.IsInitalized AndAlso Ribbon.Tabs(0).Visible)
    End Sub

    Public ReadOnly Property Ribbon As Microsoft.Office.Tools.Ribbon.RibbonBase
        Get
            Return Session.DesignerRibbon("RibbonMain")
        End Get
    End Property

    Public Sub OnUi(ByVal action As Action)
        m_ui.Invoke(action)
    End Sub

    Public Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim limit As Date = Now.AddSeconds(60)
        Do Until CBool(m_ui.Invoke(condition))
            If Now > limit Then Throw New TimeoutException()
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>
    ''' Klickt einen Knopf von RibbonMain und beantwortet dabei jeden modalen Dialog mit answer, wie ein
    ''' Benutzer es täte. Gibt die Dialoge in ihrer Reihenfolge zurück.
    ''' </summary>
    Public Function Click(ByVal buttonName As String, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim run As IAsyncResult = m_ui.BeginInvoke(Sub() Session.ClickRibbonButton("RibbonMain", buttonName))
        Dim limit As Date = Now.AddSeconds(60)
        Do Until run.IsCompleted
            If Now > limit Then Throw New TimeoutException(buttonName)
            m_ui.Invoke(Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.Visible).ToList()
                                seen.Add(f.GetType().Name)
                                answer(f)
                            Next
                        End Sub)
            Thread.Sleep(50)
        Loop
        m_ui.EndInvoke(run)
        Return seen
    End Function

    Public Shared Function RepoRoot() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "DRARODOR.slnx"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return dir
    End Function

    Private Shared Sub CopyFolder(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyFolder(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        OnUi(Sub() Session.Shutdown())
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", Nothing)
        Directory.Delete(Root, True)
    End Sub
End Class

<CollectionDefinition("TellaLia")>
Public Class TellaLiaCollection
    Implements ICollectionFixture(Of TellaLiaHost)
End Class
