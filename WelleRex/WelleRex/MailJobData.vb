' Turns one mail job, read from an XML element or filled through its properties, into an Outlook
' mail item and sends it. Send chooses between two paths: a status mail whose .msg template exists
' goes to SendStatusMailMsg, and any other job is built from a template and the job's own body.
' The status path loads placeholder values through MailJobXmlImporter from EmailDataXmlFilePath.
' It then runs three text passes in a fixed order: strip spell-check markup, fill single-value
' placeholders, then expand the position block once per position. Both paths set the shared
' MultiSendOn flag of the archive handling data before sending and clear it afterwards.
Imports System.IO
Imports DRARODOR.UI.Globals
Imports DRARODOR.UI.WindowsFormsElements
Imports OLOutlook = Microsoft.Office.Interop.Outlook

Namespace WelleRex
Public Class MailJobData
  ' ReSharper disable UnusedAutoPropertyAccessor.Global

  Public Property Id As Integer
  Public Property Receiver As String
  Public Property Cc As String
  Public Property Bcc As String
  Public Property Sender As String
  Public Property Subject As String
  Public Property Body As String
  Public Property HtmlFile As String
  Public Property MailJobType As String

  ''' <summary>
  ''' Path of the XML file that MailJobXmlImporter reads the status-mail placeholder values from;
  ''' only the status path uses it.
  ''' </summary>
  Public Property EmailDataXmlFilePath As String

  Public ReadOnly Property IsHtml
    Get
      ' In VB a string compared with "" treats Nothing as equal to the empty string, so an unset
      ' HtmlFile also yields False.
      Return HtmlFile <> ""
    End Get
  End Property

  Public Sub New()
    ' Default-Konstruktor
  End Sub

  ''' <summary>
  ''' Each child element whose name matches one of the listed tags fills the matching property, and
  ''' other children are skipped. If a tag occurs twice, the value of the last one is kept. Sender
  ''' has no tag and stays Nothing.
  ''' </summary>
  Public Sub New(mail As Xml.XmlElement)

    Dim mailChildList As Xml.XmlNodeList = mail.ChildNodes
    For Each mailChild As Xml.XmlNode In mailChildList
      Select Case mailChild.Name
        Case "ID"
          ' CInt throws if the ID text is not a number, so a malformed ID aborts the whole
          ' constructor.
          Id = CInt(mailChild.InnerText)
        Case "RECEIVER"
          Receiver = mailChild.InnerText
        Case "CC"
          Cc = mailChild.InnerText
        Case "BCC"
          Bcc = mailChild.InnerText
        Case "SUBJECT"
          Subject = mailChild.InnerText
        Case "BODY"
          Body = mailChild.InnerText
        Case "HTMLFILE"
          HtmlFile = mailChild.InnerText
        Case "MAILJOBTYPE"
          MailJobType = mailChild.InnerText
        Case "EMAILDATAXMLFILEPATH"
          EmailDataXmlFilePath = mailChild.InnerText
      End Select
    Next

  End Sub

  ''' <summary>
  ''' Sends through the Outlook application held by the global helper. A qualifying status mail
  ''' takes the early return, and everything else falls through to the generic template path below.
  ''' </summary>
  Public Sub Send()


    DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.Send: Start", 20300)

    ' All four conditions must hold: type "StatusEmail" in any case, a non-empty HtmlFile, a
    ' ".msg" extension in any case (e.g. "Status.MSG" passes), and an existing file. A status job
    ' missing any of them is sent as an ordinary mail instead. MailJobType must not be Nothing,
    ' since Equals is called on it directly.
    If (MailJobType.Equals("StatusEmail", StringComparison.CurrentCultureIgnoreCase)) AndAlso
       (IsHtml AndAlso Path.GetExtension(HtmlFile).Equals(".msg", StringComparison.CurrentCultureIgnoreCase) AndAlso File.Exists(HtmlFile)) Then
      DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.Send: Status E-Mail mit MSG-Datei", 20301)
      SendStatusMailMsg()
      DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.Send: E-Mail gesendet", 20302)
      Return
    End If

    ' The template with signature is preferred; only if it is absent is the plain template path
    ' used, and that second path is not checked for existence.
    Dim mailJobTemplatePath As String = Path.Combine(DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.DrarodorLocalPath, "sys_dats", "MailJobTemplateWithSignature.msg")
    If File.Exists(mailJobTemplatePath) = False Then
      mailJobTemplatePath = Path.Combine(DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.DrarodorLocalPath, "sys_dats", "MailJobTemplate.msg")
    End If


    Dim outlApp As OLOutlook.Application = DRARODORGlobalsHelper.DRARODORGlob.Application
    Dim mailItem As OLOutlook.MailItem
    Dim mailItemHtml As OLOutlook.MailItem

    ' Create email item from template
    If IsHtml Then
      ' With an HTML file set, that file itself serves as the Outlook template, so it must be
      ' something CreateItemFromTemplate can open.
      mailItemHtml = outlApp.CreateItemFromTemplate(HtmlFile)
      mailItem = outlApp.CreateItem(OLOutlook.OlItemType.olMailItem)
    Else
      mailItem = outlApp.CreateItemFromTemplate(mailJobTemplatePath)
    End If

    If IsHtml Then
      ' The item that gets sent is a copy of the one loaded from HtmlFile, so the job's Body is
      ' not used on this path.
      mailItem = mailItemHtml.Copy()
    Else
      ' Body is inserted at index 0 of the template's HTMLBody, so it comes before all template
      ' content, such as a signature.
      mailItem.HTMLBody = mailItem.HTMLBody.Insert(0, Body)
    End If

    ' Recipients and subject come from the job and override whatever the template held.
    mailItem.To = Receiver
    mailItem.CC = Cc
    mailItem.BCC = Bcc
    mailItem.Subject = Subject

    ' The flag is raised only around Send, and it is lowered again even when Send throws.
    DRARODORGlobalsHelper.DRARODORGlob.ArchivHandlingData.MultiSendOn = True
    Try
      mailItem.Send()
    Finally
      DRARODORGlobalsHelper.DRARODORGlob.ArchivHandlingData.MultiSendOn = False
    End Try

  End Sub

#Region "Send StatusMail"

  ''' <summary>
  ''' Fills a .msg template with values from the job's data XML and sends it. Pass order matters:
  ''' spell markup must be gone before placeholders can match, and single values are filled before
  ''' the position block is repeated.
  ''' </summary>
  Private Sub SendStatusMailMsg()

    DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.SendStatusMailMsg: Start", 20310)

    ' Recipients are set from the job. Unlike the generic path, the subject is kept from the
    ' template and only has its placeholders filled.
    Dim mailItemHtml As OLOutlook.MailItem = DRARODORGlobalsHelper.DRARODORGlob.Application.CreateItemFromTemplate(HtmlFile)

    DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.SendStatusMailMsg: Vorlage geladen.", 20311)

    mailItemHtml.To = Receiver
    mailItemHtml.CC = Cc
    mailItemHtml.BCC = Bcc

    Dim htmlBody As String = mailItemHtml.HTMLBody
    Dim bodyText As String = mailItemHtml.Body

    Dim xmlImporter As New MailJobXmlImporter(EmailDataXmlFilePath)
    Dim emailContentData As MailJobStatusMailContentData = xmlImporter.ReadStatusMailContentData

    DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.SendStatusMailMsg: Inhaltsdatei geladen.", 20312)

    ' A missing content object or position list is replaced by empty ones, so the passes below
    ' never dereference Nothing; with no positions, each position block collapses to nothing.
    If emailContentData Is Nothing Then emailContentData = New MailJobStatusMailContentData
    If emailContentData.Positions Is Nothing Then emailContentData.Positions = New List(Of MailJobStatusMailContentPosData)

    mailItemHtml.Subject = SendStatusMailMsgReplaceOneTimePlaceholders(mailItemHtml.Subject, emailContentData)

    ' A non-blank HTML body wins, and the plain Body is processed only when HTMLBody is blank. The
    ' plain path skips the spell-markup pass because plain text carries no spans.
    If Not String.IsNullOrWhiteSpace(mailItemHtml.HTMLBody) Then
      DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.SendStatusMailMsg: Ist Html.", 20313)

      mailItemHtml.HTMLBody = SendStatusMailMsgRemoveSpellClassFromPlaceholders(mailItemHtml.HTMLBody)
      mailItemHtml.HTMLBody = SendStatusMailMsgReplaceOneTimePlaceholders(mailItemHtml.HTMLBody, emailContentData)
      mailItemHtml.HTMLBody = SendStatusMailMsgReplaceRepeatedPlaceholders(mailItemHtml.HTMLBody, emailContentData)
      DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.SendStatusMailMsg: Platzhalter ersetzt.", 20314)
    ElseIf Not String.IsNullOrWhiteSpace(mailItemHtml.Body) Then
      mailItemHtml.Body = SendStatusMailMsgReplaceOneTimePlaceholders(mailItemHtml.Body, emailContentData)
      mailItemHtml.Body = SendStatusMailMsgReplaceRepeatedPlaceholders(mailItemHtml.Body, emailContentData)
      DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.SendStatusMailMsg: Platzhalter ersetzt Text.", 20315)
    End If

    Try
      ' Adds an integer user property with value 1 that marks the item as not archivable; if
      ' adding it fails, the error is only logged and the mail is still sent.
      mailItemHtml.ItemProperties.Add("DRARODORNotArchivable", OLOutlook.OlUserPropertyType.olInteger).Value = 1

      DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.SendStatusMailMsg Archivierbarkeit deaktiviert", 1511)
    Catch ex As Exception
      DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.SendStatusMailMsg Fehler bei Archivierbarkeit deaktivieren: " & ex.Message, 1512)
    End Try

    ' The shared flags are set just before Send, and MultiSendOn is cleared again once Send
    ' returns.
    DRARODORGlobalsHelper.DRARODORGlob.ArchivHandlingData.MultiSendOn = True
    DRARODORGlobalsHelper.DRARODORGlob.ArchivHandlingData.MultiSendFirstEMail = False
    mailItemHtml.Send()

    DRARODORGlobalsHelper.DRARODORGlob.WriteLog("MailJobData.SendStatusMailMsg: E-Mail wurde versendet.", 20316)

    DRARODORGlobalsHelper.DRARODORGlob.ArchivHandlingData.MultiSendOn = False

  End Sub

  ''' <summary>
  ''' The template's HTML can wrap a placeholder name in a span of class SpellE, e.g. "{&lt;span
  ''' class=SpellE&gt;BestellNr&lt;/span&gt;}". This pass turns each listed form back into the bare
  ''' "{BestellNr}" so the later passes find it. Matching is case-insensitive, and only this exact
  ''' markup is undone.
  ''' </summary>
  Private Function SendStatusMailMsgRemoveSpellClassFromPlaceholders(emailText As String) As String

    SendStatusMailMsgRemoveSpellClassFromPlaceholders =
      Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(emailText,
            "{<span class=SpellE>Anrede</span>}", "{Anrede}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>StatusCode</span>}", "{StatusCode}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>StatusText</span>}", "{StatusText}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>AuftragsNr</span>}", "{AuftragsNr}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>JobName</span>}", "{JobName}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>BestellNr</span>}", "{BestellNr}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>BestellDatum</span>}", "{BestellDatum}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>Heute</span>}", "{Heute}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>SBName</span>}", "{SBName}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>SBTelefon</span>}", "{SBTelefon}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>SBEmail</span>}", "{SBEmail}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>Liefertermin</span>}", "{Liefertermin}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>Versandadresse</span>}", "{Versandadresse}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>ErinnerungsStufe</span>}", "{ErinnerungsStufe}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>KontaktpersonName1</span>}", "{KontaktpersonName1}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>KontaktpersonName2</span>}", "{KontaktpersonName2}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>KontaktpersonEmail</span>}", "{KontaktpersonEmail}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>Positionen</span>}", "{Positionen}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>/Positionen</span>}", "{/Positionen}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>Menge</span>}", "{Menge}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>Liefermenge</span>}", "{Liefermenge}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>ArtikelNr</span>}", "{ArtikelNr}", Compare:=CompareMethod.Text),
            "{<span class=SpellE>ArtikelName</span>}", "{ArtikelName}", Compare:=CompareMethod.Text)

  End Function

  Private Function SendStatusMailMsgReplaceOneTimePlaceholders(emailText As String, emailContentData As MailJobStatusMailContentData) As String

    ' Each placeholder is replaced case-insensitively, so "{anrede}" also matches. {BestellDatum}
    ' and {Heute} use the current culture's short date format, taken from CustomerOrderDate and
    ' today's date. ReminderStep is written as its number text. Position placeholders are left for
    ' the next pass.
    SendStatusMailMsgReplaceOneTimePlaceholders =
      Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(emailText,
        "{Anrede}", emailContentData.Salutation, Compare:=CompareMethod.Text),
        "{StatusCode}", emailContentData.StatusCode, Compare:=CompareMethod.Text),
        "{StatusText}", emailContentData.StatusDescription, Compare:=CompareMethod.Text),
        "{AuftragsNr}", emailContentData.OrderNoRep, Compare:=CompareMethod.Text),
        "{JobName}", emailContentData.JobDescription, Compare:=CompareMethod.Text),
        "{BestellNr}", emailContentData.CustomerOrderNo, Compare:=CompareMethod.Text),
        "{BestellDatum}", emailContentData.CustomerOrderDate.ToShortDateString, Compare:=CompareMethod.Text),
        "{Heute}", Date.Today.ToShortDateString, Compare:=CompareMethod.Text),
        "{SBName}", emailContentData.UserName, Compare:=CompareMethod.Text),
        "{SBTelefon}", emailContentData.UserPhone, Compare:=CompareMethod.Text),
        "{SBEmail}", emailContentData.UserEmail, Compare:=CompareMethod.Text),
        "{Liefertermin}", emailContentData.DeadlineDescription, Compare:=CompareMethod.Text),
        "{Versandadresse}", emailContentData.DeliveryAddressFull, Compare:=CompareMethod.Text),
        "{ErinnerungsStufe}", emailContentData.ReminderStep.ToString, Compare:=CompareMethod.Text),
        "{KontaktpersonName1}", emailContentData.CPName1, Compare:=CompareMethod.Text),
        "{KontaktpersonName2}", emailContentData.CPName2, Compare:=CompareMethod.Text),
        "{KontaktpersonEmail}", emailContentData.CPEmail, Compare:=CompareMethod.Text)

  End Function

  ''' <summary>
  ''' Expands each block between "{Positionen}" and "{/Positionen}" once per position. Example:
  ''' "A{Positionen}Nr {ArtikelNr};{/Positionen}B" with articles X1 and X2 first splits into "A" and
  ''' "Nr {ArtikelNr};{/Positionen}B". The second piece splits into "Nr {ArtikelNr};" and "B",
  ''' giving "ANr X1;Nr X2;B".
  ''' </summary>
  Private Function SendStatusMailMsgReplaceRepeatedPlaceholders(emailText As String, emailContentData As MailJobStatusMailContentData) As String

    ' If no opening marker is found, this initial value is returned and the text passes through
    ' unchanged.
    SendStatusMailMsgReplaceRepeatedPlaceholders = emailText
    Dim outputText As String = emailText

#Region "Positionen"

    ' Replacing a marker with itself under CompareMethod.Text rewrites any case variant, e.g.
    ' "{POSITIONEN}", into the exact spelling, because the String.Split calls below match
    ' case-sensitively.
    outputText = Replace(outputText, "{Positionen}", "{Positionen}", Compare:=CompareMethod.Text)
    outputText = Replace(outputText, "{/Positionen}", "{/Positionen}", Compare:=CompareMethod.Text)

    Dim firstSplitterPositionen As String() = {"{Positionen}"}
    Dim secondSplitterPositionen As String() = {"{/Positionen}"}
    Dim textSplitTmp() As String = outputText.Split(firstSplitterPositionen, StringSplitOptions.None)
    ' Splitting on the opening marker puts the text before the first block at index 0, followed by
    ' one piece per block, each still holding its closing marker.
    If textSplitTmp.Count > 1 Then
      outputText = textSplitTmp(0)
      For i As Long = 1 To textSplitTmp.Count - 1
        ' Without a closing marker the piece stays whole, so the entire rest of the text after the
        ' opening marker is repeated as the row template.
        Dim textSplit() As String = textSplitTmp(i).Split(secondSplitterPositionen, StringSplitOptions.None)
        If textSplit.Count >= 1 Then
          ' Each position starts from a fresh copy of the row template, so values of one row never
          ' carry into the next; rows are appended in list order.
          For Each posData As MailJobStatusMailContentPosData In emailContentData.Positions
            Dim posText As String = textSplit(0)
            posText = Replace(posText, "{Menge}", posData.Quantity.ToString, Compare:=CompareMethod.Text)
            posText = Replace(posText, "{Liefermenge}", posData.DeliveryNoteQuantity.ToString, Compare:=CompareMethod.Text)
            posText = Replace(posText, "{ArtikelNr}", posData.ArticleCode, Compare:=CompareMethod.Text)
            posText = Replace(posText, "{ArtikelName}", posData.ArticleName, Compare:=CompareMethod.Text)
            outputText &= posText
          Next
          ' Whatever follows the closing marker is appended once. If a piece holds more than one
          ' closing marker, those markers are dropped and the text between them is joined.
          For j As Long = 1 To textSplit.Count - 1
            outputText &= textSplit(j)
          Next
        Else
          outputText &= textSplitTmp(i)
        End If
      Next

      ' Reached only when at least one opening marker existed; the rebuilt text replaces the
      ' input.
      SendStatusMailMsgReplaceRepeatedPlaceholders = outputText
    End If

#End Region

  End Function

#End Region

End Class
End Namespace
