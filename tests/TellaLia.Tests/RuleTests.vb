Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' Regeln beim Lesen der Austauschdateien und der Konfiguration.
''' </summary>
<Collection("TellaLia")>
Public Class RuleTests
    ''' <summary>
    ''' Shared host from the TellaLia collection; the tests write their input files into its Root
    ''' folder.
    ''' </summary>
    Private ReadOnly m_host As TellaLiaHost

    Public Sub New(ByVal host As TellaLiaHost)
        m_host = host
    End Sub

    <Theory>
    <InlineData("customer")>
    <InlineData("supplier")>
    Public Sub AdressXml_OhneLeerraumUndOhnePostfach(ByVal kind As String)
        ' Geschwister-Elemente direkt hintereinander: keines darf übersprungen werden.
        Dim file As String = Path.Combine(m_host.Root, kind & "_address.xml")
        ' Elements follow each other with no whitespace between them, and there is no post-box
        ' element; only the two name elements carry the kind prefix.
        IO.File.WriteAllText(file, "<" & kind & "_address><" & kind & "_name1>Muster GmbH</" & kind & "_name1><" & kind & "_name2>Einkauf</" & kind & "_name2>" &
                             "<street>Hauptstr. 1</street><city_code1>12345</city_code1><city_code2>Musterstadt</city_code2></" & kind & "_address>")
        Dim data As New CWAAddressData
        ' The kind decides which reader runs; either must report success with True.
        Assert.True(If(kind = "customer", data.ReadFromCustomerAddressXml(file), data.ReadFromSupplierAddressXml(file)))
        ' PostCode2 must stay Nothing because the XML has no post-box element; the arrays are
        ' compared element by element, so a value read into the wrong property also fails.
        Assert.Equal({"Muster GmbH", "Einkauf", Nothing, "Hauptstr. 1", "12345", "Musterstadt"},
                     {data.Name1, data.Name2, data.PostCode2, data.Street, data.CityCode1, data.CityCode2})
    End Sub

    <Fact>
    Public Sub TextbausteinXml_NurVollstaendigeBloecke()
        ' Der erste Block hat keinen letter_path, der letzte (nach der Schleife übernommen) ist vollständig.
        Dim file As String = Path.Combine(m_host.Root, "import.xml")
        ' A text block template: {0} is the position, {1} is where the optional letter_path
        ' element goes.
        Dim block As String = "<text_block><letter_no>1</letter_no><letter_text_block_position>{0}</letter_text_block_position><name_of_letter>A</name_of_letter>" &
                              "<letter_name>B</letter_name>{1}<letter_name_doc>x.doc</letter_name_doc><customer_name1>Kunde</customer_name1></text_block>"
        ' Block one (position 1) has no letter_path, block two (position 2) has one and is the
        ' last block in the file.
        IO.File.WriteAllText(file, "<text_blocks>" & String.Format(block, 1, "") & String.Format(block, 2, "<letter_path>/p/</letter_path>") & "</text_blocks>")
        ' The reader is a private instance method, reached by reflection; GetMethod returns
        ' Nothing if the name or binding flags no longer match, and Invoke then fails.
        Dim read As MethodInfo = GetType(RibbonMain).GetMethod("ReadTextBlocksFromXml", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim blocks As IEnumerable(Of Object) = read.Invoke(m_host.Ribbon, {file})
        ' Only "002_Kunde" is expected: position 2 padded to three digits, an underscore and
        ' customer_name1, while the block without letter_path is dropped. CStr(b.Name) is
        ' late-bound, so any returned type with a Name works.
        Assert.Equal({"002_Kunde"}, blocks.Select(Function(b) CStr(b.Name)))
    End Sub

    <Fact>
    Public Sub Konfiguration_Rundreise()
        ' Die beim Start geschriebene Konfiguration trägt Pfad, Rechte und Prüfdatum: ein neuer Lauf liest sie
        ' und ruft das DRARODOR-Programm nicht erneut auf.
        Dim log As String = Path.Combine(m_host.DrarodorPath, "StandInData", "log.txt")
        ' Line count of the log before initializing; an unchanged count afterwards shows the
        ' DRARODOR program was not started again.
        Dim calls As Integer = IO.File.ReadAllLines(log).Length
        Dim globals As New DRARODORGlobals
        ' A fresh DRARODORGlobals reads the configuration written at the host's start, on the UI
        ' thread like the ribbon's own initialization.
        m_host.OnUi(Sub() globals.Initialize())
        Assert.Equal(m_host.DrarodorPath, globals.LocalPath)
        Assert.True(globals.AddInAllowed)
        Assert.True(globals.InstallationComplete)
        Assert.Equal(calls, IO.File.ReadAllLines(log).Length)
    End Sub

    <Fact>
    Public Sub Rechte_NurEinsZaehlt()
        ' Das DRARODOR-Programm wird kurz durch ein Skript ersetzt, das eine feste Prüfdatei schreibt.
        Dim exe As String = Path.Combine(m_host.DrarodorPath, "DRARODORMessageVonEmail.exe")
        Dim result As String = Path.Combine(m_host.DrarodorPath, "Temp", "DRARODOROutlookPlugInDRARODORCheck.xml")
        Dim answer As String = Path.Combine(m_host.Root, "check.xml")
        ' Only the exact text 1 counts as true: InstallationComplete 1 and NewsletterAllowed 1
        ' give True, while AddInAllowed true, InquiryAllowed with a leading space and the empty
        ' ArchiveAllowed give False, hence {True, False, False, True, False}.
        IO.File.WriteAllText(answer, "<CheckDrarodorResults><InstallationComplete>1</InstallationComplete><AddInAllowed>true</AddInAllowed>" &
                             "<InquiryAllowed> 1</InquiryAllowed><NewsletterAllowed>1</NewsletterAllowed><ArchiveAllowed/><LanguageId>en</LanguageId></CheckDrarodorResults>")
        ' The real program is moved aside and put back in Finally, so later tests get it back even
        ' if an assertion here fails.
        IO.File.Move(exe, exe & ".bak")
        Try
            ' A shell script that copies the prepared answer to the result path, where
            ' CheckInstallation reads it after starting the program.
            IO.File.WriteAllText(exe, "#!/bin/sh" & vbLf & "cp '" & answer & "' '" & result & "'" & vbLf)
            ' Waiting for chmod makes sure the script is executable before the checker starts it.
            Process.Start("chmod", "+x """ & exe & """").WaitForExit()
            Dim installed, addIn, inquiry, newsletter, archive As Boolean
            ' language is passed ByRef; its starting value de is expected to be replaced by the
            ' LanguageId en.
            Dim language As String = "de"
            Call New DRARODORInstallationChecker().CheckInstallation(installed, addIn, inquiry, newsletter, archive, language, "/word_layout")
            Assert.Equal({True, False, False, True, False}, {installed, addIn, inquiry, newsletter, archive})
            Assert.Equal("en", language)
        Finally
            ' The script is deleted first because File.Move throws when the target file already
            ' exists.
            IO.File.Delete(exe)
            IO.File.Move(exe & ".bak", exe)
        End Try
    End Sub

    <Fact>
    Public Sub Sprachressource_WieVonAddToXmlGeschrieben_WirdGelesen()
        ' Vor jedem Sprachelement steht ein Einrückungstext, das erste Kind ist also kein Element.
        Dim doc As New Xml.XmlDocument
        Dim root As Xml.XmlElement = doc.AppendChild(doc.CreateElement("language_resources"))
        Dim written As New COALanguageResource("ui.test", "Textbausteine")
        written.SetLanguageString("en", "Text blocks")
        ' The element to read is produced by AddToXml itself rather than written by hand.
        written.AddToXml(doc, root, 2)
        Dim read As New COALanguageResource("ui.test", "")
        ' Item returns the first child element named language_resource; the test expects 0 from
        ' the read and the English string afterwards.
        Assert.Equal(0, read.ReadLanguageStrings(root.Item("language_resource")))
        Assert.Equal("Text blocks", read.GetLanguageString("en"))
    End Sub
End Class
