Imports System.IO
Imports WelleRexServers

''' <summary>
''' Sprachtexte des alten Systems: GetResourceString über die Sprach-XML, fehlende Vorgaben über den
''' Übersetzungs-Stand-in des Add-ins.
''' </summary>
<Collection("DRARODORGlob")>
Public Class LanguageTests
    Implements IDisposable

    ''' <summary>
    ''' Eigene Sprachdatei, einmal aus den Vorgaben geladen: alle Texte fehlen, also wird jeder
    ''' Vorgabetext in fünf Sprachen übersetzt.
    ''' </summary>
    Private Shared s_languageFile As String

    ''' <summary>
    ''' Translation server shared through the fixture; each test reads its RequestCount before
    ''' reloading and compares afterwards to count how many texts were sent for translation.
    ''' </summary>
    Private ReadOnly m_translation As TranslationServer
    ''' <summary>
    ''' Captured when the instance is built, before any test changes LanguageId, so Dispose can put
    ''' the original language back.
    ''' </summary>
    Private ReadOnly m_languageId As String = DRARODORGlob.DrarodorApp.LanguageId

    Public Sub New(fixture As AddInFixture)
        m_translation = fixture.Translation
        ' Kein Aufruf des Übersetzungsdienstes außerhalb dieses Rechners.
        Assert.Equal(m_translation.BaseUrl, DRARODORGlob.LanguageResourceHandling.TranslationBaseUrl)
        ' xUnit builds a new instance for every test, so the shared field limits setup to the
        ' first constructor. The terms must be registered before the first LoadLanguageStrings,
        ' because that load is where missing texts are sent to the server.
        If s_languageFile Is Nothing Then
            m_translation.AddTerm("en", "Aktionen", "Actions")
            m_translation.AddTerm("en", "Einstellungen", "Settings")
            m_translation.AddTerm("fr", "Einstellungen", "Paramètres")
            s_languageFile = Path.Combine(fixture.Folder, "Language", "WelleRexLanguage.xml")
            DRARODORGlob.LoadLanguageStrings(s_languageFile)
        End If
    End Sub

    ''' <summary>
    ''' Returns the one language_resource element whose id attribute matches; Single throws when the
    ''' id is absent or appears twice, so a broken file fails the test at once.
    ''' </summary>
    Private Shared Function Entry(doc As XDocument, id As String) As XElement
        Return doc.Root.Elements("language_resource").Single(Function(e) e.Attribute("id").Value = id)
    End Function

    <Fact>
    Public Sub GetResourceString_ShowsTextOfLanguageId()
        ' Reloads the shared file first, because Dispose of an earlier test loads the language
        ' file from the resource folder instead.
        DRARODORGlob.LoadLanguageStrings(s_languageFile)
        DRARODORGlob.DrarodorApp.LanguageId = "en"
        Assert.Equal("Actions", DRARODORGlob.GetResourceString("ui.ribbon.action.pl"))
        DRARODORGlob.DrarodorApp.LanguageId = "de"
        Assert.Equal("Aktionen", DRARODORGlob.GetResourceString("ui.ribbon.action.pl"))
        ' Checks the file on disk as well, so the English text was written back after translation
        ' and is not only held in memory.
        Assert.Equal("Actions", Entry(XDocument.Load(s_languageFile), "ui.ribbon.action.pl").Element("en").Value)
    End Sub

    <Fact>
    Public Sub GetResourceString_EmptyTextOrUnknownLanguage_FallsBackToGerman()
        Dim doc = XDocument.Load(s_languageFile)
        ' An empty English text counts as present but unusable: both English and the unknown
        ' language "pl" fall back to the German text.
        Entry(doc, "ui.ribbon.settings").Element("en").Value = ""
        doc.Save(s_languageFile)
        Dim requests = m_translation.RequestCount

        DRARODORGlob.LoadLanguageStrings(s_languageFile)

        DRARODORGlob.DrarodorApp.LanguageId = "en"
        Assert.Equal("Einstellungen", DRARODORGlob.GetResourceString("ui.ribbon.settings"))
        DRARODORGlob.DrarodorApp.LanguageId = "pl"
        Assert.Equal("Einstellungen", DRARODORGlob.GetResourceString("ui.ribbon.settings"))
        ' An unchanged request count shows the empty text was not sent for translation.
        Assert.Equal(requests, m_translation.RequestCount)
    End Sub

    <Fact>
    Public Sub LoadLanguageStrings_MissingId_IsTranslatedAndWrittenAgain()
        Dim doc = XDocument.Load(s_languageFile)
        Dim count = doc.Root.Elements("language_resource").Count()
        ' A wholly removed entry is missing, not empty, so the reload has to rebuild it from the
        ' default text.
        Entry(doc, "ui.frmSettings.header").Remove()
        doc.Save(s_languageFile)
        Dim requests = m_translation.RequestCount

        DRARODORGlob.LoadLanguageStrings(s_languageFile)

        ' One request per target language: five for the single removed entry.
        Assert.Equal(requests + 5, m_translation.RequestCount)
        doc = XDocument.Load(s_languageFile)
        Assert.Equal(count, doc.Root.Elements("language_resource").Count())
        ' The only French term registered in the constructor maps "Einstellungen" to "Paramètres",
        ' so this value can only come from the server reply stored in the rewritten entry.
        Assert.Equal("Paramètres", Entry(doc, "ui.frmSettings.header").Element("fr").Value)
        DRARODORGlob.DrarodorApp.LanguageId = "fr"
        Assert.Equal("Paramètres", DRARODORGlob.GetResourceString("ui.frmSettings.header"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DRARODORGlob.DrarodorApp.LanguageId = m_languageId
        ' Loads the normal language file from the resource folder, so later tests in the
        ' collection see the usual texts again.
        DRARODORGlob.LoadLanguageStrings(DRARODORGlob.DrarodorApp.DRARODORLocalResourcePath & "\WelleRexLanguage.xml")
    End Sub

End Class
