' Archives one Outlook mail item, gathering user, sender, recipients, subject, send time,
' attachment size and folder. It saves the item as .msg and .html under a shared base name in the
' local temp path and describes everything in an XML file. That file's path goes to
' StartDRARODOROutlookArchiv, whose returned number becomes DoArchive's result and, for the normal
' and files-only options, selects a category added to the item. The MailItem property must be set
' before DoArchive, which fills the fields that WriteEmailData and SetCategorie read afterwards.
' Option Compare Text makes the InStr category check below case-insensitive.
Option Compare Text

Namespace TorveTra

Public Class COAMailArchiver

    ''' <summary>
    ''' The numeric value is written to the XML as archive_option. aoNormal and aoOnlyFiles also let
    ''' DoArchive set a category afterwards, while aoOnlyData does not.
    ''' </summary>
    Public Enum COAArchiveOption
        aoNormal = 1
        aoOnlyData = 2
        aoOnlyFiles = 3
    End Enum

    Private m_MailItem As Microsoft.Office.Interop.Outlook.MailItem = Nothing
    Private m_UserAddress As String
    Private m_Sender As COAMailAddressData
    Private m_Recipients As Collection
    Private m_Subject As String
    Private m_FilePathMsg As String
    Private m_FilePathHtml As String
    Private m_FilePathData As String
    Private m_MailDateTime As DateTime
    Private m_AttachmentSize As Int64
    Private m_Foldername As String
    Private m_ArchiveOption As COAArchiveOption
    Private m_EmailId As String = ""
    Private m_EmailBody As String

    Private PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"

    Public Sub New()
    End Sub

    Public Property MailItem() As Microsoft.Office.Interop.Outlook.MailItem
        Get
            Return m_MailItem
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Outlook.MailItem)
            m_MailItem = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 without writing anything when no mail item is set or the sender lookup throws;
    ''' otherwise it returns the archive call's result. Only the sender step is wrapped in Try, so
    ''' exceptions from saving files, writing XML or the archive call reach the caller.
    ''' </summary>
    Public Function DoArchive(ByVal SetFolderName As Boolean, ByVal ArchiveOption As COAArchiveOption, ByVal EmailId As String, Optional Sender As COAMailAddressData = Nothing) As Long
        Dim eah As COAEmailAddressHelper
        Dim FilenameKind As String
        Dim AssignedId As Long = 0
        Dim NumberOfFiles As Long
        Dim iFileNumber As Long

        eah = New COAEmailAddressHelper()
        NumberOfFiles = 0
        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive Start", 2100)

        If (m_MailItem Is Nothing) Then
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive Kein Mail Item", 2101)
            Return AssignedId
        End If

        Try
            ' A caller-supplied Sender provides both the user address and the sender, so the
            ' helper is asked for neither.
            If Not IsNothing(Sender) Then
                DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive Nach If Not IsNothing(Sender) Then", 21022)
                m_UserAddress = Sender.Address
                DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive Nach m_UserAddress = Sender.Address", 21023)
                m_Sender = Sender
                DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive Nach m_Sender = Sender", 21024)
            Else
                m_UserAddress = eah.GetUserAddress.Address
                DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive Nach m_UserAddress = eah.GetUserAddress.Address", 21025)
                m_Sender = eah.GetSenderAddress(m_MailItem)
                DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive Nach m_Sender = eah.GetSenderAddress(m_MailItem)", 21026)
            End If
        Catch ex As System.Exception
            ' The error is logged and archiving stops without calling the archive, returning 0.
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive Fehler beim Ermitteln der Absender Adresse: " & m_UserAddress, 21021)
            Return AssignedId
        End Try

        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive Benutzeradresse: " & m_UserAddress, 2102)

        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive Sender: " & m_Sender.Address, 2103)

        ' Each element of the returned Collection is later converted to COAMailAddressData by the
        ' For Each loop in WriteEmailData.
        m_Recipients = eah.GetRecipientAddresses(m_MailItem, NumberOfFiles)

        m_Subject = m_MailItem.Subject

        m_MailDateTime = m_MailItem.SentOn
        ' Send times before 1990 or more than one year after now are replaced by the current time.
        ' For example, a SentOn two years in the future is written as the moment of archiving.
        If m_MailDateTime < DateSerial(1990, 1, 1) Or m_MailDateTime > DateAdd(DateInterval.Year, 1, Now) Then
            m_MailDateTime = Now
        End If

        ' The sum is capped at Int32.MaxValue, so a total of 3,000,000,000 bytes is stored as
        ' 2,147,483,647.
        m_AttachmentSize = Math.Min(GetTotalAttachmentSize(), Int32.MaxValue)

        ' The name comes from the folder shown in the active Explorer, not from the item's own
        ' folder, so it depends on what the user is viewing.
        If SetFolderName Then
            m_Foldername = m_MailItem.Application.ActiveExplorer().CurrentFolder().Name
        Else
            m_Foldername = ""
        End If

        m_ArchiveOption = ArchiveOption
        m_EmailId = EmailId
        m_EmailBody = CStr(m_MailItem.Body)

        ' Builds a millisecond-timestamp base name and repeats while a .msg with that name already
        ' exists, adding _1, _2 and so on. The timestamp is taken again on each pass, and the
        ' .html and .xml paths share whatever base the .msg check accepted.
        iFileNumber = 0
        Do
            FilenameKind = "EMail_" & Now.ToString("yyyyMMdd_HHmmssfff")
            If iFileNumber > 0 Then
                FilenameKind &= "_" & iFileNumber
            End If

            m_FilePathMsg = DRARODORGlobalsHelper.DRARODOR.LocalTempPath & "\" & FilenameKind & ".msg"

            m_FilePathHtml = DRARODORGlobalsHelper.DRARODOR.LocalTempPath & "\" & FilenameKind & ".html"

            m_FilePathData = DRARODORGlobalsHelper.DRARODOR.LocalTempPath & "\" & FilenameKind & ".xml"

            iFileNumber = iFileNumber + 1
        Loop While System.IO.File.Exists(m_FilePathMsg)

        ' Both saves must finish before CallArchive, because the XML written next lists these two
        ' paths for the archive.
        m_MailItem.SaveAs(m_FilePathMsg, Microsoft.Office.Interop.Outlook.OlSaveAsType.olMSG)

        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive E-Mail gespeichert: " & m_FilePathMsg, 2104)

        m_MailItem.SaveAs(m_FilePathHtml, Microsoft.Office.Interop.Outlook.OlSaveAsType.olHTML)

        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive E-Mail gespeichert: " & m_FilePathHtml, 2105)

        ' Writes the XML describing the mail to m_FilePathData, so every field set above,
        ' including m_Sender and m_Recipients, must already be filled.
        WriteEmailData()

        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive E-Mail Daten geschrieben", 2106)

        ' The archive is started with the XML path, and its Integer result is widened to Long
        ' here.
        AssignedId = CallArchive()

        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive E-Mail Daten archiviert: " & AssignedId.ToString, 2107)
        ' Or evaluates both sides here; with aoOnlyData the item gets no category. CInt cannot
        ' overflow because the value came from an Integer.
        If m_ArchiveOption = COAArchiveOption.aoNormal Or m_ArchiveOption = COAArchiveOption.aoOnlyFiles Then
            SetCategorie(CInt(AssignedId))
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive E-Mail Kategorie gesetzt", 2108)
        End If

        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.DoArchive Ende: " & AssignedId.ToString, 2109)

        Return AssignedId

    End Function

    ''' <summary>
    ''' The order of WriteStartElement and WriteEndElement calls fixes the XML layout. The root
    ''' holds version data, user, sender and a recipients list, followed by the mail fields as flat
    ''' elements, with dates written as dd.MM.yyyy text.
    ''' </summary>
    Private Sub WriteEmailData()
        Dim Utf8 As New System.Text.UTF8Encoding()
        Dim aMailData As COAMailAddressData
        ' Creating the writer opens m_FilePathData, overwriting any existing file, and Close below
        ' flushes and releases it before the archive reads it.
        Dim xtw As New System.Xml.XmlTextWriter(m_FilePathData, Utf8)
        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.WriteEmailData Start", 2200)
        xtw.Formatting = System.Xml.Formatting.Indented
        xtw.Indentation = 4
        xtw.WriteStartDocument()
        xtw.WriteStartElement("DRARODORSimpleEmailArchiving")
        xtw.WriteElementString("dll-version", My.Application.Info.Version.ToString())
        ' Neu 04.05.2016: Statt dem Erstellungszeitpunkt der dll wird jetzt das Änderungsdatum ausgelesen.
        xtw.WriteElementString("dll-date", System.IO.File.GetLastWriteTime(DRARODORGlobalsHelper.DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString("dd.MM.yyyy"))

        'Benutzer-Daten eintragen
        xtw.WriteStartElement("user")
        xtw.WriteElementString("address", m_UserAddress)
        xtw.WriteEndElement()

        'Absender
        xtw.WriteStartElement("sender")
        m_Sender.WriteAsElementsToXmlWriter(xtw)
        xtw.WriteEndElement()

        'Empfänger
        xtw.WriteStartElement("recipients")
        ' An empty collection yields an empty recipients element; an element that is not a
        ' COAMailAddressData throws an InvalidCastException here.
        For Each aMailData In m_Recipients
            xtw.WriteStartElement("recipient")
            aMailData.WriteAsElementsToXmlWriter(xtw)
            xtw.WriteEndElement()
        Next
        xtw.WriteEndElement()

        xtw.WriteElementString("subject", m_Subject)
        xtw.WriteElementString("send_datetime", m_MailDateTime.ToString("dd.MM.yyyy HH:mm:ss"))
        xtw.WriteElementString("attachment_size", m_AttachmentSize.ToString)
        xtw.WriteElementString("folder_name", m_Foldername)
        xtw.WriteElementString("msg_file", m_FilePathMsg)
        xtw.WriteElementString("html_file", m_FilePathHtml)
        ' The enum is written as its number, for example aoOnlyFiles as 3.
        xtw.WriteElementString("archive_option", CLng(m_ArchiveOption).ToString())
        xtw.WriteElementString("email_id", m_EmailId)
        xtw.WriteElementString("body", m_EmailBody)
        xtw.WriteEndElement()
        xtw.Close()
        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.WriteEmailData Ende: " & xtw.ToString, 2200)
    End Sub

    ''' <summary>
    ''' Hands over only the data file path; the .msg and .html paths reach the archive through that
    ''' file.
    ''' </summary>
    Private Function CallArchive() As Integer
        Return DRARODORGlobalsHelper.DRARODOR.StartDRARODOROutlookArchiv(m_FilePathData, True)
    End Function

    ''' <summary>
    ''' Only the values 2, 1 and 5 have an effect: 2 adds the archived category, 1 and 5 add the
    ''' ignored category, and any other value changes nothing. Each branch closes the item with
    ''' save, then reopens it by EntryID up to five times until the category is present and saved.
    ''' </summary>
    Private Sub SetCategorie(ByVal ar As Integer)

        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie Start", 2300)

        Select Case ar
            Case 2
                ' EntryID and Application are captured before Close because each attempt replaces
                ' m_MailItem with a fresh object fetched from the MAPI namespace.
                Dim EntryId As String = m_MailItem.EntryID
                Dim myOlApp = MailItem.Application
                m_MailItem.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olSave)
                ' Setting i to 5 ends the loop after the Next increment. A failed attempt closes
                ' the item, waits 50 ms and retries, so at most five fetches happen.
                For i As Int64 = 0 To 4 Step 1
                    Try
                        m_MailItem = DirectCast(myOlApp.GetNamespace("MAPI").GetItemFromID(EntryId), Microsoft.Office.Interop.Outlook.MailItem)
                        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie: Vor setze Kategorie archiviert", 2311)
                        ' InStr returns 0 when the category text is absent, so an existing
                        ' category is not added twice. A new category is appended after a
                        ' semicolon.
                        If InStr(m_MailItem.Categories, DRARODORGlobalsHelper.DRARODOR.GetResourceString("ui.email.category.archived")) < 1 Then
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie: Kategorie archiviert muss gesetzt werden", 2312)
                            m_MailItem.Categories = m_MailItem.Categories & ";" & DRARODORGlobalsHelper.DRARODOR.GetResourceString("ui.email.category.archived")
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie: Kategorie archiviert hinzugefügt", 2313)
                            m_MailItem.Save()
                            i = 5
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie: E-Mail gespeichert", 2314)
                        Else
                            i = 5
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie: Kategorie archiviert bereits vorhanden", 2315)
                        End If
                    Catch exc As System.Exception
                        m_MailItem.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olSave)
                        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie Fehler beim Setzen der Kategorie: " & exc.Message, 2316)
                        Threading.Thread.Sleep(50)
                    End Try
                Next
            ' Same close, reopen and retry sequence as Case 2, but with the ignored category.
            Case 1, 5
                Dim EntryId As String = m_MailItem.EntryID
                Dim myOlApp = MailItem.Application
                m_MailItem.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olSave)
                For i As Int64 = 0 To 4 Step 1
                    Try
                        m_MailItem = DirectCast(myOlApp.GetNamespace("MAPI").GetItemFromID(EntryId), Microsoft.Office.Interop.Outlook.MailItem)
                        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie: Vor setze Kategorie zum Archivieren ignoriert", 2321)
                        If InStr(m_MailItem.Categories, DRARODORGlobalsHelper.DRARODOR.GetResourceString("ui.email.category.ignored")) < 1 Then
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie: Kategorie zum Archivieren ignoriert muss gesetzt werden", 2322)
                            m_MailItem.Categories = m_MailItem.Categories & ";" & DRARODORGlobalsHelper.DRARODOR.GetResourceString("ui.email.category.ignored")
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie: Kategorie zum Archivieren ignoriert hinzugefügt", 2323)
                            m_MailItem.Save()
                            i = 5
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie: E-Mail gespeichert", 2324)
                        Else
                            i = 5
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie: Kategorie zum Archivieren ignoriert bereits vorhanden", 2325)
                        End If
                    Catch exc As System.Exception
                        m_MailItem.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olSave)
                        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie Fehler beim Setzen der Kategorie: " & exc.Message, 2326)
                        Threading.Thread.Sleep(50)
                    End Try
                Next
        End Select

        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.SetCategorie Ende", 2399)
    End Sub

    ''' <summary>
    ''' Looks for a subfolder named Archiviert, case-insensitive, under the folder shown in the
    ''' active Explorer, creates it if absent, and moves the item there. Nothing happens when
    ''' MoveEmail is False or the shown folder already has that name. If creating the folder fails,
    ''' the error is logged and the item stays where it is.
    ''' </summary>
    Private Sub MoveEMailToArchive(ByVal MoveEmail As Boolean)
        Dim ArchivFolder As Microsoft.Office.Interop.Outlook.MAPIFolder = Nothing
        Dim CurentFolder As Microsoft.Office.Interop.Outlook.MAPIFolder

        If MoveEmail Then
            If Not String.Equals(m_MailItem.Application.ActiveExplorer.CurrentFolder.Name, "Archiviert", StringComparison.OrdinalIgnoreCase) Then
                For Each CurentFolder In m_MailItem.Application.ActiveExplorer.CurrentFolder.Folders
                    If String.Equals(CurentFolder.Name, "Archiviert", StringComparison.OrdinalIgnoreCase) Then
                        ArchivFolder = CurentFolder
                        Exit For
                    End If
                Next
                If ArchivFolder Is Nothing Then
                    Try
                        ArchivFolder = m_MailItem.Application.ActiveExplorer.CurrentFolder.Folders.Add("Archiviert")
                    Catch exc As System.Exception
                        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailArchiver.MoveEMailToArchive Fehler: " & exc.Message(), 1004)
                    End Try
                End If

                If Not ArchivFolder Is Nothing Then
                    m_MailItem.Move(ArchivFolder)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds up Attachment.Size over all attachments; a mail without attachments gives 0.
    ''' </summary>
    Private Function GetTotalAttachmentSize() As Int64
        Dim ol As Microsoft.Office.Interop.Outlook.Attachment
        Dim FileLength As Int64 = 0

        For Each ol In m_MailItem.Attachments
            FileLength = FileLength + ol.Size
        Next ol

        GetTotalAttachmentSize = FileLength
    End Function

End Class
End Namespace
