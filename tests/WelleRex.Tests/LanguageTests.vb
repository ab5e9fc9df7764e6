Imports System.IO
Imports WelleRexServers

''' <summary>
''' Startet den Übersetzungs-Stand-in und lädt die Sprachdatei einmal aus den Vorgaben (alle Texte
''' fehlen, also wird jeder Vorgabetext in fünf Sprachen übersetzt).
''' </summary>
Public Class LanguageFixture
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "WelleRexLanguageTests_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Translation As New TranslationServer()
    Public ReadOnly LanguageFile As String = Path.Combine(Folder, "WelleRexLanguage.xml")

    Public Sub New()
        Translation.AddTerm("en", "Aktionen", "Actions")
        Translation.AddTerm("en", "Einstellungen", "Settings")
        Translation.AddTerm("fr", "Einstellungen", "Paramètres")
        Translation.Start()
        DRARODORGlob.LanguageResourceHandling.TranslationBaseUrl = Translation.BaseUrl
        DRARODORGlob.LoadLanguageStrings(LanguageFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Translation.Dispose()
    End Sub
End Class

''' <summary>
''' Sprachtexte: altes System (GetResourceString über die Sprach-XML) und neues (Resource_Description).
''' </summary>
<Collection("DRARODORGlob")>
Public Class LanguageTests
    Implements IClassFixture(Of LanguageFixture), IDisposable

    Private ReadOnly m_fixture As LanguageFixture
    Private ReadOnly m_languageId As String = DRARODORGlob.DrarodorApp.LanguageId

    Public Sub New(fixture As LanguageFixture)
        m_fixture = fixture
    End Sub

    Private Function Entry(doc As XDocument, id As String) As XElement
        Return doc.Root.Elements("language_resource").Single(Function(e) e.Attribute("id").Value = id)
    End Function

    <Fact>
    Public Sub GetResourceString_ShowsTextOfLanguageId()
        DRARODORGlob.DrarodorApp.LanguageId = "en"
        Assert.Equal("Actions", DRARODORGlob.GetResourceString("ui.ribbon.action.pl"))
        DRARODORGlob.DrarodorApp.LanguageId = "de"
        Assert.Equal("Aktionen", DRARODORGlob.GetResourceString("ui.ribbon.action.pl"))
        Assert.Equal("Actions", Entry(XDocument.Load(m_fixture.LanguageFile), "ui.ribbon.action.pl").Element("en").Value)
    End Sub

    <Fact>
    Public Sub GetResourceString_EmptyTextOrUnknownLanguage_FallsBackToGerman()
        Dim doc = XDocument.Load(m_fixture.LanguageFile)
        Entry(doc, "ui.ribbon.settings").Element("en").Value = ""
        doc.Save(m_fixture.LanguageFile)
        Dim requests = m_fixture.Translation.RequestCount

        DRARODORGlob.LoadLanguageStrings(m_fixture.LanguageFile)

        DRARODORGlob.DrarodorApp.LanguageId = "en"
        Assert.Equal("Einstellungen", DRARODORGlob.GetResourceString("ui.ribbon.settings"))
        DRARODORGlob.DrarodorApp.LanguageId = "pl"
        Assert.Equal("Einstellungen", DRARODORGlob.GetResourceString("ui.ribbon.settings"))
        Assert.Equal(requests, m_fixture.Translation.RequestCount)
    End Sub

    <Fact>
    Public Sub LoadLanguageStrings_MissingId_IsTranslatedAndWrittenAgain()
        Dim doc = XDocument.Load(m_fixture.LanguageFile)
        Dim count = doc.Root.Elements("language_resource").Count()
        Entry(doc, "ui.frmSettings.header").Remove()
        doc.Save(m_fixture.LanguageFile)
        Dim requests = m_fixture.Translation.RequestCount

        DRARODORGlob.LoadLanguageStrings(m_fixture.LanguageFile)

        Assert.Equal(requests + 5, m_fixture.Translation.RequestCount)
        doc = XDocument.Load(m_fixture.LanguageFile)
        Assert.Equal(count, doc.Root.Elements("language_resource").Count())
        Assert.Equal("Paramètres", Entry(doc, "ui.frmSettings.header").Element("fr").Value)
        DRARODORGlob.DrarodorApp.LanguageId = "fr"
        Assert.Equal("Paramètres", DRARODORGlob.GetResourceString("ui.frmSettings.header"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DRARODORGlob.DrarodorApp.LanguageId = m_languageId
    End Sub

End Class
