Imports System.IO
Imports Xunit

''' <summary>
''' Die Aufgaben des Menübands, so wie der Word-Host sie auslöst; die Auswahl im DRARODOR-Programm
''' kommt über DRARODOR_STANDIN_CHOICE.
''' </summary>
<Collection("TellaLia")>
Public Class RibbonJobTests
    ''' <summary>
    ''' The TellaLiaHost instance is one per collection, so every test here shares the same Word
    ''' session, document and ribbon, and state left by one test is seen by the next.
    ''' </summary>
    Private ReadOnly m_host As TellaLiaHost

    Public Sub New(ByVal host As TellaLiaHost)
        m_host = host
        ' xUnit builds a new instance of the class for each fact, so this runs before every test
        ' and empties the shared document; the exact equality checks on DocumentText rely on that
        ' empty start. It goes through OnUi because the session belongs to the host's UI thread.
        m_host.OnUi(Sub() m_host.Session.Document.SetText(""))
    End Sub

    Private ReadOnly Property DocumentText As String
        Get
            Dim text As String = Nothing
            ' OnUi waits for the delegate to finish on the UI thread, so text is filled in before
            ' it is returned.
            m_host.OnUi(Sub() text = m_host.Session.Document.Text)
            Return text
        End Get
    End Property

    <Fact>
    Public Sub Start_LiestKonfigurationUndRechte()
        ' Nach der Rechteprüfung: Tab und Textbaustein-Gruppe sichtbar, Konfiguration neu geschrieben.
        Dim groups = m_host.Ribbon.Tabs(0).Groups
        ' First throws if the first tab has no group of this name, so a renamed group fails here
        ' rather than at the Visible check.
        Assert.True(groups.First(Function(g) g.Name = "GroupBoilerPlateTexts").Visible)
        Dim config = XDocument.Load(Path.Combine(m_host.ConfigFolder, "TellaLia.xml"))
        Assert.Equal("True", config.Root.Element("drarodor_version").Attribute("inst_complete").Value)
        Assert.True(File.Exists(Path.Combine(m_host.DrarodorPath, "Resources", "TellaLiaLanguage.xml")))
    End Sub

    <Fact>
    Public Sub Textbaustein_WirdAmCursorEingefuegt()
        ' The variable stays set after this test; the host clears it only when it is disposed.
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", "Zahlungsbedingungen")
        m_host.Click("CmdInsertTextBlock")
        ' The document reports line ends as LF, so the CRLF line ends of the source file are
        ' turned into LF before comparing.
        Assert.Equal(File.ReadAllText(Path.Combine(m_host.DrarodorPath, "StandInData", "Textbausteine", "zahlungsbedingungen.doc")).Replace(vbCrLf, vbLf), DocumentText)
    End Sub

    <Fact>
    Public Sub Kundenadresse_MitPostfach()
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", "10002")
        m_host.Click("CmdInsertCustomerAddress")
        ' With a post box, the post-box line sits between the name and the street, and the address
        ' ends with two LF: one closing the city line and one empty line.
        Assert.Equal("Bäckerei Korn & Söhne KG" & vbLf & "Postfach 1120" & vbLf & "Marktplatz 3" & vbLf & "79098 Freiburg" & vbLf & vbLf, DocumentText)
    End Sub

    <Fact>
    Public Sub Lieferantenadresse_OhnePostfach()
        Environment.SetEnvironmentVariable("DRARODOR_STANDIN_CHOICE", "70002")
        m_host.Click("CmdInsertSupplierAddress")
        ' Without a post box the second name line takes that place, so there are still four lines
        ' before the empty one.
        Assert.Equal("Schrauben Weiss AG" & vbLf & "Verkauf" & vbLf & "Gewerbering 5" & vbLf & "90411 Nürnberg" & vbLf & vbLf, DocumentText)
    End Sub

    <Fact>
    Public Sub Import_LegtSchnellbausteineAn()
        ' The answer sets Yes on every modal dialog, which closes it; Click returns the dialog
        ' type names in the order they appeared.
        Dim dialogs = m_host.Click("CmdImportTextBlocks", Sub(f) f.DialogResult = DialogResult.Yes)
        ' Frage, dann Zusammenfassung; der Baustein ohne Briefart fehlt, das Dokument bleibt leer.
        Assert.Equal(2, dialogs.Count)
        Dim template As Microsoft.Office.Interop.Word.Template = m_host.Session.Document.AttachedTemplate
        Dim blocks = template.BuildingBlockEntries.Cast(Of Microsoft.Office.Interop.Word.BuildingBlock)().ToList()
        ' Each name is the three-digit position, an underscore and the customer name; the letter
        ' the host adds without a type yields no entry.
        Assert.Equal({"001_Muster Maschinenbau GmbH", "002_Muster Maschinenbau GmbH", "001_Bäckerei Korn & Söhne KG"}, blocks.Select(Function(b) b.Name))
        Assert.All(blocks, Sub(b) Assert.Equal("DRARODOR", b.Category))
        ' blocks(2) is the third entry; its value is the reminder file's text with LF line ends.
        Assert.Equal(File.ReadAllText(Path.Combine(m_host.DrarodorPath, "StandInData", "Textbausteine", "zahlungserinnerung.doc")).Replace(vbCrLf, vbLf), blocks(2).Value)
        Assert.Equal("", DocumentText)
    End Sub

    <Fact>
    Public Sub Info_ZeigtPfade()
        Dim rows As New List(Of String)
        ' The callback must close the dialog itself, because Click keeps polling until the ribbon
        ' click returns, which an open modal form blocks until the 60-second TimeoutException.
        m_host.Click("CmdAbout", Sub(f)
                                     For Each r As DataGridViewRow In CType(f.Controls.Find("DgInfo", True)(0), DataGridView).Rows
                                         rows.Add(r.Cells(0).Value & "=" & r.Cells(1).Value)
                                     Next
                                     CType(f.Controls.Find("CmdOk", True)(0), Button).PerformClick()
                                 End Sub)
        ' Each row is compared as the whole "first cell=second cell" string.
        Assert.Contains("Instanz=DRARODOR", rows)
        Assert.Contains("DRARODOR-Pfad=" & m_host.DrarodorPath, rows)
    End Sub
End Class
