' Hands Outlook mails to an external archiving step through XML files in a temp folder and applies
' the returned results back to the mails. DoArchiveFromList saves each mail as .msg, .html and
' body text, and for one option also as an attachment-stripped copy, via WriteDataOfOneEmailToXml,
' which also writes one XML element per mail into a request file. It then passes the request path
' to DRARODORGlob.StartDRARODOROutlookArchivForMultiEmails, parses the result file named inside
' the request with ReadResults, and copies the results onto the mail objects. Mails whose result
' code has bit 16 set get a follow-up flag, the others get an archived or ignored category, and
' all temp files are then deleted. A flag or category change that throws is queued in
' DRARODORGlob.ArchivHandlingData through AddEmailChangeDataToList and saved at once; the shared
' SetEmailFlagged and SetEmailCategory apply the same changes from only an entry id.
Imports DRARODORGlobalsHelper
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace WelleRex
    ''' <summary>
    ''' Instances keep no state between calls, so each DoArchiveFromList run stands alone; the
    ''' shared methods reach Outlook through DRARODORGlob.Application rather than a passed-in
    ''' Application.
    ''' </summary>
    Public Class COAMailArchiver

#Region "Private Member"
        ''' <summary>
        ''' DASL property name in Outlook's MAPI proptag schema, the string form that Outlook's
        ''' PropertyAccessor takes for reading a raw MAPI property.
        ''' </summary>
        Private PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"
        Private m_pendingEntryRepository As DRARODOR.GarnoDor.WebApi.Models.Archive.PendingEntryRepository
#End Region

#Region "Private Methoden"
        ''' <summary>
        ''' Turns an archive result code into a queued change entry. With bit 16 set, the remainder
        ''' 1, 2 or 5 asks only for a save (the flag path): 18 gives 18 - 16 = 2 and needToSave =
        ''' True. Without bit 16, 2 maps to Archived and 1 or 5 to Ignored. Other codes leave both
        ''' defaults untouched.
        ''' </summary>
        Private Sub AddEmailChangeDataToList(ByVal emailIdSet As String, ByVal archiveResultSet As Long)
            Dim needToSave As Boolean = False
            Dim archiveCategory As COAArchiveCategory = COAArchiveCategory.Unknown

            If (archiveResultSet And 16) = 16 Then
                Select Case archiveResultSet - 16
                    Case 1
                        needToSave = True
                    Case 5
                        needToSave = True
                    Case 2
                        needToSave = True
                End Select
            Else
                Select Case archiveResultSet
                    Case 2
                        archiveCategory = COAArchiveCategory.Archived
                    Case 1
                        archiveCategory = COAArchiveCategory.Ignored
                    Case 5
                        archiveCategory = COAArchiveCategory.Ignored
                End Select
            End If

            ' An entry is queued only for a non-blank id and when there is something to do. Or is
            ' used here rather than OrElse, so both sides are evaluated, which is harmless because
            ' both are plain values.
            If Not String.IsNullOrWhiteSpace(emailIdSet) AndAlso (needToSave Or CInt(archiveCategory) <> 0) Then
                ' Every single addition persists the whole list at once, so a queued change is on
                ' disk before the caller goes on.
                DRARODORGlob.ArchivHandlingData.EmailArchivingNeededChangings.Add(New COAArchiveEmailChangeData(emailIdSet, archiveCategory, needToSave))
                DRARODORGlob.SaveEmailArchivingNeededChangings()
            End If
        End Sub

        ''' <summary>
        ''' Streams the result XML and builds one COAArchiveResult per mail_archive_result element.
        ''' A missing file returns an empty COAArchiveResults, so callers get the default BreakAll
        ''' and no per-mail results rather than an exception.
        ''' </summary>
        Private Function ReadResults(ByVal FilePathResult As String) As COAArchiveResults
            Dim results As New COAArchiveResults
            Dim res As COAArchiveResult
            Dim nodetype As XmlNodeType

            DRARODORGlob.WriteLog("COAMailArchiver.ReadResults Start", 1120)
            If Not File.Exists(FilePathResult) Then
                Return results
            End If
            Dim myreader As XmlTextReader = New XmlTextReader(FilePathResult)
            ' With no resolver, external DTDs or entities referenced by the result file are not
            ' fetched while it is read.
            myreader.XmlResolver = Nothing

            ' res stays Nothing until the first mail_archive_result tag, so per-mail elements such
            ' as email_id must come after one, or the assignment on Nothing throws.
            res = Nothing
            ' German culture reads dates in day.month.year order, the same dd.MM.yyyy format
            ' WriteDataOfOneEmailToXml uses for user task dates.
            Dim deDeCulture As Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
            Dim dateTimeStyle As Globalization.DateTimeStyles = Globalization.DateTimeStyles.None
            Dim parsedDate As Date
            ' Only element nodes are handled. Each ReadElementContentAs call consumes the
            ' element's text and end tag. Element names that are not listed are ignored.
            Do While myreader.Read()

                nodetype = myreader.NodeType
                If (nodetype = XmlNodeType.Element) Then
                    Select Case myreader.Name
                        Case "break_all"
                            ' The flag is True only for the exact value 1, so 0, 2 or -1 all give
                            ' False. Non-numeric content makes ReadElementContentAsLong throw, and
                            ' nothing here catches it.
                            results.BreakAll = myreader.ReadElementContentAsLong = 1
                        Case "use_data_of_first_email"
                            results.UseDataOfFirstEmail = myreader.ReadElementContentAsLong = 1
                        Case "use_user_task_of_first_email"
                            results.UseUserTaskOfFirstEmail = myreader.ReadElementContentAsLong = 1
                        ' A new mail_archive_result start tag commits the result built so far and
                        ' starts a fresh one. The last result has no following tag and is
                        ' committed after the loop.
                        Case "mail_archive_result"
                            If Not res Is Nothing Then
                                results.AddArchiveResult(res)
                            End If
                            res = New COAArchiveResult
                        Case "email_id"
                            res.EmailId = myreader.ReadElementContentAsString
                        Case "result_value"
                            res.ArchiveResult = myreader.ReadElementContentAsLong
                        Case "order_no_rep"
                            res.OrderNoRep = myreader.ReadElementContentAsString
                        Case "order_offer_type"
                            res.OrderOfferType = myreader.ReadElementContentAsString
                        Case "order_serial_no"
                            res.OrderSerialNo = myreader.ReadElementContentAsLong
                        Case "order_year"
                            res.OrderYear = myreader.ReadElementContentAsLong
                        Case "customer_code"
                            res.CustomerCode = myreader.ReadElementContentAsLong
                        Case "customer_name"
                            res.CustomerName = myreader.ReadElementContentAsString
                        Case "supplier_serial_no"
                            res.SupplierSerialNo = myreader.ReadElementContentAsLong
                        Case "supplier_name"
                            res.SupplierName = myreader.ReadElementContentAsString
                        Case "cus_sup_type"
                            res.CusSupType = myreader.ReadElementContentAsString
                        Case "create_user_task"
                            res.CreateUserTask = myreader.ReadElementContentAsLong = 1
                        Case "user_task_user_code"
                            res.UserTask.UserCode = myreader.ReadElementContentAsString
                        Case "user_task_job_name"
                            res.UserTask.JobName = myreader.ReadElementContentAsString
                        Case "user_task_category"
                            res.UserTask.Category = myreader.ReadElementContentAsString
                        Case "user_task_status"
                            res.UserTask.Status = myreader.ReadElementContentAsString
                        Case "user_task_priority"
                            res.UserTask.Priority = myreader.ReadElementContentAsString
                        Case "user_task_start_date"
                            ' A date that does not parse leaves the field unchanged instead of
                            ' failing the whole read; parsedDate is reused, but it is only
                            ' assigned on success.
                            If DateTime.TryParse(myreader.ReadElementContentAsString, deDeCulture, dateTimeStyle, parsedDate) Then
                                res.UserTask.StartDate = parsedDate
                            End If
                        Case "user_task_due_date"
                            If DateTime.TryParse(myreader.ReadElementContentAsString, deDeCulture, dateTimeStyle, parsedDate) Then
                                res.UserTask.DueDate = parsedDate
                            End If
                        Case "user_task_percent_done"
                            ' XML double parsing expects a '.' decimal point, which is why the
                            ' writer replaces ',' with '.' when it writes this value.
                            res.UserTask.PercentDone = myreader.ReadElementContentAsDouble
                        Case "user_task_finished"
                            res.UserTask.Finished = myreader.ReadElementContentAsLong
                        Case "user_task_order_no_rep"
                            res.UserTask.OrderNoRep = myreader.ReadElementContentAsString
                        Case "user_task_order_id"
                            res.UserTask.OrderId = myreader.ReadElementContentAsLong
                        Case "user_task_color1"
                            res.UserTask.Color1 = myreader.ReadElementContentAsLong
                        Case "user_task_color2"
                            res.UserTask.Color2 = myreader.ReadElementContentAsLong
                        Case "user_task_flag1"
                            res.UserTask.Flag1 = myreader.ReadElementContentAsLong
                        Case "user_task_flag2"
                            res.UserTask.Flag2 = myreader.ReadElementContentAsLong
                        Case "user_task_flag3"
                            res.UserTask.Flag3 = myreader.ReadElementContentAsLong
                        Case "user_task_flag4"
                            res.UserTask.Flag4 = myreader.ReadElementContentAsLong
                        Case "user_task_flag5"
                            res.UserTask.Flag5 = myreader.ReadElementContentAsString
                        Case "user_task_flag6"
                            res.UserTask.Flag6 = myreader.ReadElementContentAsString
                        Case "user_task_flag7"
                            res.UserTask.Flag7 = myreader.ReadElementContentAsString
                        Case "user_task_flag8"
                            res.UserTask.Flag8 = myreader.ReadElementContentAsString
                    End Select
                End If
            Loop
            ' Commits the final result, since no later mail_archive_result tag will trigger it.
            If Not res Is Nothing Then
                results.AddArchiveResult(res)
            End If
            myreader.Close()
            Return results
        End Function

        ''' <summary>
        ''' Saves one mail to disk and appends its data_of_email element to the open writer. It
        ''' returns True only when every step up to the closing tag succeeds. Any exception is
        ''' logged along its inner-exception chain and gives False, and the writer is left wherever
        ''' it stopped.
        ''' </summary>
        Private Function WriteDataOfOneEmailToXml(ByVal OutlookApp As Application, ByVal xtw As XmlTextWriter, ByVal edfa As COAEmailDataForArchiving, ByVal FilePathOneMailBase As String, ByVal ArchiveOption As COAArchiveOption, ByVal IdCounter As Long, ByVal UseUserTaskOfFirstEmail As Boolean, ByVal EmailDestPath As String) As Boolean
            WriteDataOfOneEmailToXml = False
            ' All five file names share the run's base name plus the per-mail counter. For base B
            ' and counter 3 they are B_3.msg, B_3.html, B_3_body.txt, B_3_less_att.msg and
            ' B_3_less_att.html.
            Dim FilePathOneMail As String = FilePathOneMailBase & "_" & IdCounter.ToString & ".msg"
            Dim FilePathHtml As String = FilePathOneMailBase & "_" & IdCounter.ToString & ".html"
            Dim FilePathBody As String = FilePathOneMailBase & "_" & IdCounter.ToString & "_body.txt"
            Dim FilePathOneMailCopyLessAtt As String = FilePathOneMailBase & "_" & IdCounter.ToString & "_less_att.msg"
            Dim FilePathHtmlCopyLessAtt As String = FilePathOneMailBase & "_" & IdCounter.ToString & "_less_att.html"

            Dim copy As MailItem
            Dim outFolder As MAPIFolder
            Dim lgIndex As Long
            Try
                ' The paths are stored on the mail data before anything is written, so
                ' DoArchiveFromList can delete whatever was created even for a mail that failed
                ' part-way.
                edfa.FilePathMsg = FilePathOneMail
                edfa.FilePathHtml = FilePathHtml
                edfa.FilePathBody = FilePathBody
                edfa.FilePathMsgLessAtt = FilePathOneMailCopyLessAtt
                edfa.FilePathHtmlLessAtt = FilePathHtmlCopyLessAtt
                ' Leftover files from an earlier run with the same name are removed first, so an
                ' existence check later on reflects this run only.
                If File.Exists(FilePathOneMail) Then
                    File.Delete(FilePathOneMail)
                End If
                If File.Exists(FilePathHtml) Then
                    File.Delete(FilePathHtml)
                End If
                If File.Exists(FilePathBody) Then
                    File.Delete(FilePathBody)
                End If
                If File.Exists(FilePathOneMailCopyLessAtt) Then
                    File.Delete(FilePathOneMailCopyLessAtt)
                End If
                If File.Exists(FilePathHtmlCopyLessAtt) Then
                    File.Delete(FilePathHtmlCopyLessAtt)
                End If
                ' Files are written only for aoNormal and aoOnlyFiles. With any other option the
                ' XML gets metadata only, and the html lookups below find no file.
                If ArchiveOption = COAArchiveOption.aoNormal Or ArchiveOption = COAArchiveOption.aoOnlyFiles Then
                    If edfa.MailItem Is Nothing Then
                        ' Without a live item, the mail is fetched by entry id. It is closed with
                        ' olDiscard after saving and its COM reference is released, so no handle
                        ' to it stays open.
                        Dim mi As MailItem = CType(OutlookApp.GetNamespace("MAPI").GetItemFromID(edfa.EmailIdOutlook), MailItem)
                        mi.SaveAs(FilePathOneMail, OlSaveAsType.olMSG)
                        DRARODORGlob.WriteLog("COAMailArchiver.WriteDataOfOneEmailToXml E-Mail gespeichert: " & FilePathOneMail, 2104)
                        mi.SaveAs(FilePathHtml, OlSaveAsType.olHTML)
                        DRARODORGlob.WriteLog("COAMailArchiver.WriteDataOfOneEmailToXml E-Mail gespeichert: " & FilePathHtml, 2105)
                        ' The body file holds edfa.EmailBody as already captured, not text read
                        ' back from the Outlook item.
                        File.WriteAllText(FilePathBody, edfa.EmailBody)
                        DRARODORGlob.WriteLog("COAMailArchiver.WriteDataOfOneEmailToXml E-Mail-Body gespeichert: " & FilePathBody, 2105)
                        mi.Close(OlInspectorClose.olDiscard)
                        If Runtime.InteropServices.Marshal.IsComObject(mi) Then Runtime.InteropServices.Marshal.ReleaseComObject(mi)
                    Else
                        ' A live item passed in is saved but not closed or released here, because
                        ' its owner is elsewhere.
                        edfa.MailItem.SaveAs(FilePathOneMail, OlSaveAsType.olMSG)
                        DRARODORGlob.WriteLog("COAMailArchiver.WriteDataOfOneEmailToXml E-Mail gespeichert: " & FilePathOneMail, 2104)
                        edfa.MailItem.SaveAs(FilePathHtml, OlSaveAsType.olHTML)
                        DRARODORGlob.WriteLog("COAMailArchiver.WriteDataOfOneEmailToXml E-Mail gespeichert: " & FilePathHtml, 2105)
                        File.WriteAllText(FilePathBody, edfa.EmailBody)
                        DRARODORGlob.WriteLog("COAMailArchiver.WriteDataOfOneEmailToXml E-Mail-Body gespeichert: " & FilePathBody, 2105)
                    End If
                    ' The attachment-free copy is made only for aoNormal and only when the mail
                    ' was fetched by id. In every other case the _less_att files are never
                    ' created, although their paths are still written to the XML below.
                    If ArchiveOption = COAArchiveOption.aoNormal AndAlso edfa.MailItem Is Nothing Then
                        Try
                            ' Copy creates a second item, and moving it into Deleted Items keeps
                            ' it out of the mail's own folder while attachments are stripped and
                            ' it is saved. Once released, the copy stays in Deleted Items.
                            Dim miLless As MailItem = CType(OutlookApp.GetNamespace("MAPI").GetItemFromID(edfa.EmailIdOutlook), MailItem)
                            copy = CType(miLless.Copy(), MailItem)
                            miLless.Close(OlInspectorClose.olDiscard)
                            If Runtime.InteropServices.Marshal.IsComObject(miLless) Then Runtime.InteropServices.Marshal.ReleaseComObject(miLless)
                            outFolder = OutlookApp.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems)
                            copy.Move(outFolder)

                            ' Attachments are indexed from 1, and Remove shifts later ones down,
                            ' so the index only advances when an attachment is kept. For [file,
                            ' embedded, file]: at 1 the file is removed, at 1 the embedded one is
                            ' kept, at 2 the last file is removed, and the loop ends with Count 1.
                            lgIndex = 1
                            While lgIndex <= copy.Attachments.Count
                                If COAEmailDataForArchiving.IsEmbedded(copy.Attachments(lgIndex)) = False Then
                                    copy.Attachments.Remove(lgIndex)
                                Else
                                    lgIndex = lgIndex + 1
                                End If
                            End While

                            copy.SaveAs(FilePathOneMailCopyLessAtt, OlSaveAsType.olMSG)
                            DRARODORGlob.WriteLog("COAMailArchiver.WriteDataOfOneEmailToXml E-Mail gespeichert: " & FilePathOneMailCopyLessAtt, 2104)
                            copy.SaveAs(FilePathHtmlCopyLessAtt, OlSaveAsType.olHTML)
                            DRARODORGlob.WriteLog("COAMailArchiver.WriteDataOfOneEmailToXml E-Mail gespeichert: " & FilePathHtmlCopyLessAtt, 2104)

                            copy.Close(OlInspectorClose.olDiscard)
                            If Runtime.InteropServices.Marshal.IsComObject(copy) Then Runtime.InteropServices.Marshal.ReleaseComObject(copy)
                            copy = Nothing
                        Catch ex As System.Exception
                            Dim im As System.Exception
                            im = ex
                            While Not im Is Nothing
                                DRARODORGlob.WriteLog(String.Format("COAMailArchviver.WriteDataOfOneEmailToXml (Kopie) Fehler: {0} Source: {1}", im.Message, im.Source), 2110)
                                im = im.InnerException
                            End While
                        End Try
                    End If
                End If

                ' Saving as HTML can produce a resource folder whose name starts with the html
                ' file's base name. The saved HTML is searched for that base name, and the text up
                ' to the next '/' or '\' becomes the folder name. For base B_3 and text containing
                ' B_3_files/image001.png, the result is tempPath\B_3_files.
                edfa.PathHtmlAdditionalData = ""
                If File.Exists(edfa.FilePathHtml) Then
                    Dim helpText As String = File.ReadAllText(edfa.FilePathHtml)
                    Dim iPosStart As Integer = helpText.IndexOf(Path.GetFileNameWithoutExtension(edfa.FilePathHtml))
                    If iPosStart >= 0 Then
                        Dim iPosEnd As Integer = helpText.IndexOf("/", iPosStart)
                        Dim iPosEnd2 As Integer = helpText.IndexOf("\", iPosStart)
                        ' The earlier of the two separators is chosen. An IndexOf result of -1 is
                        ' always below iPosStart, so a missing '/' lets any later '\' win. With
                        ' '/' at 40 and '\' at 25, the cut ends at 25.
                        If iPosEnd2 > iPosStart And (iPosEnd < iPosStart Or iPosEnd2 < iPosEnd) Then
                            iPosEnd = iPosEnd2
                        End If
                        ' With neither separator after the name, the path stays empty, and the
                        ' folder cleanup in DoArchiveFromList then finds nothing to delete.
                        If iPosEnd > iPosStart Then
                            Dim strTmp As String = helpText.Substring(iPosStart, iPosEnd - iPosStart)
                            edfa.PathHtmlAdditionalData = System.IO.Path.Combine(EmailDestPath, strTmp)
                        End If
                    End If
                End If

                ' Same folder detection for the attachment-free HTML copy, which exists only when
                ' the copy was built above.
                edfa.PathHtmlAdditionalDataLessAtt = ""
                If File.Exists(edfa.FilePathHtmlLessAtt) Then
                    Dim helpText As String = File.ReadAllText(edfa.FilePathHtmlLessAtt)
                    Dim iPosStart As Integer = helpText.IndexOf(Path.GetFileNameWithoutExtension(edfa.FilePathHtmlLessAtt))
                    If iPosStart >= 0 Then
                        Dim iPosEnd As Integer = helpText.IndexOf("/", iPosStart)
                        Dim iPosEnd2 As Integer = helpText.IndexOf("\", iPosStart)
                        If iPosEnd2 > iPosStart And (iPosEnd < iPosStart Or iPosEnd2 < iPosEnd) Then
                            iPosEnd = iPosEnd2
                        End If
                        If iPosEnd > iPosStart Then
                            Dim strTmp As String = helpText.Substring(iPosStart, iPosEnd - iPosStart)
                            edfa.PathHtmlAdditionalDataLessAtt = System.IO.Path.Combine(EmailDestPath, strTmp)
                        End If
                    End If
                End If

                xtw.WriteStartElement("data_of_email")
                ' first_email is written as "1" or "0", the same 0/1 convention ReadResults
                ' expects for its boolean elements.
                xtw.WriteElementString("first_email", IIf(edfa.IsFirstEmail, "1", "0"))
                xtw.WriteStartElement("sender")
                edfa.Sender.WriteAsElementsToXmlWriter(xtw)
                xtw.WriteEndElement() ' sender
                xtw.WriteStartElement("recipients")
                For Each mad In edfa.Recipients
                    xtw.WriteStartElement("recipient")
                    mad.WriteAsElementsToXmlWriter(xtw)
                    xtw.WriteEndElement() ' recipient
                Next
                xtw.WriteEndElement() ' recipients
                xtw.WriteElementString("subject", edfa.Subject)
                ' Fixed 24-hour day.month.year format, independent of the current culture.
                xtw.WriteElementString("send_datetime", edfa.MailDateTime.ToString("dd.MM.yyyy HH:mm:ss"))
                xtw.WriteStartElement("attachments")
                For Each att In edfa.Attachments
                    xtw.WriteStartElement("attachment")
                    att.WriteAsElementsToXmlWriter(xtw)
                    xtw.WriteEndElement() ' attachment
                Next
                xtw.WriteEndElement() ' attachments
                xtw.WriteElementString("attachment_size", edfa.AttachmentSize.ToString)
                xtw.WriteElementString("folder_name", edfa.FolderName)
                ' File paths are written under the same option test as the saving, so the external
                ' reader gets paths only when files were meant to exist.
                If ArchiveOption = COAArchiveOption.aoNormal Or ArchiveOption = COAArchiveOption.aoOnlyFiles Then
                    xtw.WriteElementString("msg_file", FilePathOneMail)
                    xtw.WriteElementString("html_file", FilePathHtml)
                    xtw.WriteElementString("body_file", FilePathBody)
                    xtw.WriteElementString("msg_file_less_att", FilePathOneMailCopyLessAtt)
                    xtw.WriteElementString("html_file_less_att", FilePathHtmlCopyLessAtt)
                End If

                ' The option is written as its numeric value, not its name.
                xtw.WriteElementString("archive_option", CInt(ArchiveOption).ToString)
                xtw.WriteElementString("email_id", edfa.EmailIdArchive)
                xtw.WriteElementString("auto_archiv", edfa.AutoArchive.ToString)
                xtw.WriteElementString("order_no_rep", edfa.OrderNoRep)
                xtw.WriteElementString("order_offer_type", edfa.OrderOfferType)
                xtw.WriteElementString("order_serial_no", edfa.OrderSerialNo.ToString)
                xtw.WriteElementString("order_year", edfa.OrderYear.ToString)
                xtw.WriteElementString("customer_code", edfa.CustomerCode.ToString)
                xtw.WriteElementString("customer_name", edfa.CustomerName)
                xtw.WriteElementString("supplier_serial_no", edfa.SupplierSerialNo.ToString)
                xtw.WriteElementString("supplier_name", edfa.SupplierName)
                xtw.WriteElementString("cus_sup_type", edfa.CusSupType)
                xtw.WriteElementString("create_user_task", IIf(edfa.CreateUserTask, "1", "0"))
                ' User task fields are written only when the caller asks for the first email's
                ' task and this mail has one. Dates use dd.MM.yyyy, matching the de-DE parsing in
                ' ReadResults.
                If UseUserTaskOfFirstEmail And Not edfa.UserTask Is Nothing Then
                    xtw.WriteElementString("user_task_user_code", edfa.UserTask.UserCode)
                    xtw.WriteElementString("user_task_job_name", edfa.UserTask.JobName)
                    xtw.WriteElementString("user_task_category", edfa.UserTask.Category)
                    xtw.WriteElementString("user_task_status", edfa.UserTask.Status)
                    xtw.WriteElementString("user_task_priority", edfa.UserTask.Priority)
                    xtw.WriteElementString("user_task_start_date", edfa.UserTask.StartDate.ToString("dd.MM.yyyy"))
                    xtw.WriteElementString("user_task_due_date", edfa.UserTask.DueDate.ToString("dd.MM.yyyy"))
                    ' PercentDone is formatted in the current culture, so under German settings
                    ' 12,5 becomes 12.5, the form XML double parsing accepts.
                    xtw.WriteElementString("user_task_percent_done", edfa.UserTask.PercentDone.ToString.Replace(",", "."))
                    xtw.WriteElementString("user_task_finished", edfa.UserTask.Finished)
                    xtw.WriteElementString("user_task_order_no_rep", edfa.UserTask.OrderNoRep)
                    xtw.WriteElementString("user_task_order_id", edfa.UserTask.OrderId)
                    xtw.WriteElementString("user_task_color1", edfa.UserTask.Color1)
                    xtw.WriteElementString("user_task_color2", edfa.UserTask.Color2)
                    xtw.WriteElementString("user_task_flag1", edfa.UserTask.Flag1)
                    xtw.WriteElementString("user_task_flag2", edfa.UserTask.Flag2)
                    xtw.WriteElementString("user_task_flag3", edfa.UserTask.Flag3)
                    xtw.WriteElementString("user_task_flag4", edfa.UserTask.Flag4)
                    xtw.WriteElementString("user_task_flag5", edfa.UserTask.Flag5)
                    xtw.WriteElementString("user_task_flag6", edfa.UserTask.Flag6)
                    xtw.WriteElementString("user_task_flag7", edfa.UserTask.Flag7)
                    xtw.WriteElementString("user_task_flag8", edfa.UserTask.Flag8)
                End If
                xtw.WriteEndElement() ' data_of_email
                WriteDataOfOneEmailToXml = True
            Catch ex As System.Exception
                Dim im As System.Exception
                im = ex
                While Not im Is Nothing
                    DRARODORGlob.WriteLog(String.Format("COAMailArchviver.WriteDataOfOneEmailToXml Fehler: {0} Source: {1}", im.Message, im.Source), 2110)
                    im = im.InnerException
                End While
            End Try
            Return WriteDataOfOneEmailToXml
        End Function
#End Region

#Region "Public Methoden"
        ''' <summary>
        ''' Runs one archiving round for a list of mails and returns the parsed results. A null or
        ''' empty list returns an empty result set without creating any file. Any exception is
        ''' logged and ends the run early, skipping the remaining steps including temp-file
        ''' deletion, and whatever results were read so far are returned.
        ''' </summary>
        Public Function DoArchiveFromList(OutlookApp As Application, MailItemDataList As List(Of COAEmailDataForArchiving), archiveOption As COAArchiveOption, UserAddressSet As String, UseDataOfFirstEmail As Boolean, UseUserTaskOfFirstEmail As Boolean, ByVal MultiEmailArchivingType As COAMultiEmailArchivingType) As COAArchiveResults
            Dim results As New COAArchiveResults
            DRARODORGlob.WriteLog("COAMailArchiver.DoArchiveFromList Start", 2100)

            If MailItemDataList Is Nothing OrElse MailItemDataList.Count = 0 Then
                DRARODORGlob.WriteLog("COAMailArchiver.DoArchiveFromList: Keine E-Mails", 2101)
                Return results
            End If

            Try
                ' All files of a run go into a WelleRexEmails subfolder of the local temp path,
                ' which is created when missing.
                Dim tempPath As String = Path.Combine(DRARODORGlob.DrarodorApp.DRARODORLocalTempPath, "WelleRexEmails")
                If Not Directory.Exists(tempPath) Then
                    Directory.CreateDirectory(tempPath)
                End If
                Dim FilePath As String
                Dim FilePathResult As String
                Dim FilePathOneMailBase As String
                Dim counter As Long = 0
                Dim adh As New COAEmailAddressHelper
                Dim UserAddress As String = UserAddressSet
                ' A blank address passed in falls back to the address COAEmailAddressHelper
                ' reports for the current user.
                If String.IsNullOrWhiteSpace(UserAddress) Then
                    UserAddress = COAEmailAddressHelper.GetUserAddress.Address
                End If
                ' Builds a name from the current time down to milliseconds and, after a clash with
                ' an existing request file, appends a counter. Now is re-read on each pass, so a
                ' retry can also get a new timestamp, e.g. EMail_T.xml exists and the next try is
                ' EMail_T2_1.xml. Only the request file is checked; the result and per-mail names
                ' simply share the chosen stem.
                Do
                    Dim fileName As String = "EMail_" & Now.ToString("yyyyMMdd_HHmmssfff")
                    If counter > 0 Then
                        fileName = fileName & "_" & counter
                    End If
                    FilePath = Path.Combine(tempPath, fileName & ".xml")
                    FilePathResult = Path.Combine(tempPath, fileName & "_result.xml")
                    FilePathOneMailBase = Path.Combine(tempPath, fileName)
                    counter = counter + 1
                Loop While File.Exists(FilePath)

                'Temp-Datei schreiben: MailItemData
                Dim Utf8NoBomEncoding As New UTF8Encoding()
                Dim xtw As New XmlTextWriter(FilePath, Utf8NoBomEncoding)
                xtw.Formatting = Formatting.Indented
                xtw.Indentation = 4
                xtw.WriteStartDocument()
                xtw.WriteStartElement("DRARODORSimpleEmailArchiving")
                xtw.WriteElementString("dll-version", My.Application.Info.Version.ToString)
                xtw.WriteElementString("dll-date", File.GetLastWriteTime(DRARODORGlob.AddInData.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString("dd.MM.yyyy"))
                ' result_file tells the external step where to write its answer. ReadResults later
                ' reads exactly this path.
                xtw.WriteElementString("result_file", FilePathResult)
                xtw.WriteElementString("use_data_of_first_email", IIf(UseDataOfFirstEmail, "1", "0"))
                xtw.WriteElementString("use_user_task_of_first_email", IIf(UseUserTaskOfFirstEmail, "1", "0"))
                ' Format "d" writes the enum's numeric value, like archive_option.
                xtw.WriteElementString("multi_email_archiving_type", MultiEmailArchivingType.ToString("d"))
                xtw.WriteStartElement("user") 'user
                xtw.WriteElementString("address", UserAddress)
                xtw.WriteEndElement() ' user
                xtw.WriteStartElement("data_of_emails")
                Dim ic As Long = 0
                ' ic starts at 1 and increases per mail, so all mails share FilePathOneMailBase
                ' but get distinct file names. The Boolean each call returns is not checked, and a
                ' failing mail does not stop the loop.
                For Each mid As COAEmailDataForArchiving In MailItemDataList
                    ic = ic + 1
                    DRARODORGlob.WriteLog(String.Format("COAMailArchiver.DoArchiveFromList E-Mail Daten schreiben, EntryId: {0}", mid.EmailIdOutlook), 2106)
                    WriteDataOfOneEmailToXml(OutlookApp, xtw, mid, FilePathOneMailBase, archiveOption, ic, UseUserTaskOfFirstEmail, tempPath)
                Next
                xtw.WriteEndElement() ' data_of_emails
                xtw.WriteEndElement() ' DRARODORSimpleEmailArchiving
                ' Closing flushes the document and releases the file before the external step is
                ' started with its path.
                xtw.Close()

                'DRARODOR-passende ArchivierungsXML starten
                Dim retVal As Long = DRARODORGlob.StartDRARODOROutlookArchivForMultiEmails(FilePath, archiveOption)
                DRARODORGlob.WriteLog("COAMailArchiver.DoArchiveFromList E-Mail Daten archiviert: " & retVal.ToString, 2107)

                'Resultat einlesen und in Resultat-Objekt schreiben
                results = ReadResults(FilePathResult)
                ' A break-all answer switches off multi-send archiving in the global handling
                ' data.
                If results.BreakAll Then
                    DRARODORGlob.ArchivHandlingData.MultiSendArchiv = False
                End If
                ' Each mail data object is passed to the results so its archive outcome can be
                ' filled in. The flag or category loop below relies on mid.ArchiveResult set this
                ' way.
                For Each mid As COAEmailDataForArchiving In MailItemDataList
                    results.SetResultValuesToEmailData(mid)
                Next

                ' The first mail's data is kept globally only during a multi-send of a supplier
                ' inquiry while the first email is being handled, and only if the answer asks to
                ' reuse its data or user task. The previous entry is cleared first, so it stays
                ' Nothing when no mail in the list is marked first.
                If DRARODORGlob.ArchivHandlingData.MultiSendOn And DRARODORGlob.ArchivHandlingData.MultiSendFirstEMail And DRARODORGlob.ArchivHandlingData.MultiEmailType = MultiEmailTypes.metSupplierInquiry Then
                    If results.UseDataOfFirstEmail Or results.UseUserTaskOfFirstEmail Then
                        DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving = Nothing
                        For Each mid As COAEmailDataForArchiving In MailItemDataList
                            If mid.IsFirstEmail Then
                                DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving = mid
                                DRARODORGlob.ArchivHandlingData.UseDataOfFirstEmail = results.UseDataOfFirstEmail
                                DRARODORGlob.ArchivHandlingData.UseUserTaskOfFirstEmail = results.UseUserTaskOfFirstEmail
                                Exit For
                            End If
                        Next
                    End If
                End If

                For Each mid As COAEmailDataForArchiving In MailItemDataList
                    ' Bit 16 selects flagging and its absence selects a category. 18 leads to
                    ' SetFlagged, which strips it to 2, while 2 leads to SetCategorie with
                    ' "archived". A code of 0 goes to the category branch, where SetCategorie
                    ' ignores it.
                    If mid.ArchiveResult > 0 AndAlso (mid.ArchiveResult And 16) = 16 Then
                        ' Outlook items are changed only for the options that also saved files,
                        ' matching the saving rule in WriteDataOfOneEmailToXml.
                        If archiveOption = COAArchiveOption.aoNormal Or archiveOption = COAArchiveOption.aoOnlyFiles Then
                            ' The id-based overloads fetch and release their own item. The
                            ' MailItem overloads work on the caller's live item and leave it open.
                            If mid.MailItem Is Nothing Then
                                SetFlagged(OutlookApp, mid.EmailIdOutlook, mid.ArchiveResult)
                            Else
                                SetFlagged(mid.MailItem, mid.ArchiveResult)
                            End If
                        End If
                    Else
                        If archiveOption = COAArchiveOption.aoNormal Or archiveOption = COAArchiveOption.aoOnlyFiles Then
                            If mid.MailItem Is Nothing Then
                                SetCategorie(OutlookApp, mid.EmailIdOutlook, mid.ArchiveResult)
                            Else
                                SetCategorie(mid.MailItem, mid.ArchiveResult)
                            End If
                            DRARODORGlob.WriteLog("COAMailArchiver.DoArchive E-Mail Kategorie gesetzt", 2108)
                        End If
                    End If
                    ' Cleanup runs for every mail whatever the option. File.Exists and
                    ' Directory.Exists return False for empty or null paths, so mails without
                    ' files or resource folders pass through.
                    If File.Exists(mid.FilePathMsg) Then File.Delete(mid.FilePathMsg)
                    If File.Exists(mid.FilePathHtml) Then File.Delete(mid.FilePathHtml)
                    If File.Exists(mid.FilePathBody) Then
                        File.Delete(mid.FilePathBody)
                    End If
                    If Directory.Exists(mid.PathHtmlAdditionalData) Then Directory.Delete(mid.PathHtmlAdditionalData, True)
                    If File.Exists(mid.FilePathMsgLessAtt) Then File.Delete(mid.FilePathMsgLessAtt)
                    If File.Exists(mid.FilePathHtmlLessAtt) Then File.Delete(mid.FilePathHtmlLessAtt)
                    If Directory.Exists(mid.PathHtmlAdditionalDataLessAtt) Then Directory.Delete(mid.PathHtmlAdditionalDataLessAtt, True)
                Next

                ' The request and result files are removed last, only after every mail's files are
                ' gone.
                If File.Exists(FilePath) Then File.Delete(FilePath)
                If File.Exists(FilePathResult) Then File.Delete(FilePathResult)

            Catch ex As System.Exception
                Dim im As System.Exception
                im = ex
                While Not im Is Nothing
                    DRARODORGlob.WriteLog(String.Format("COAMailArchviver.DoArchiveFromList (Kopie) Fehler: {0} Source: {1}", im.Message, im.Source), 2102)
                    im = im.InnerException
                End While

            End Try
            DRARODORGlob.WriteLog("COAMailArchiver.DoArchiveFromList Ende", 2109)
            Return results
        End Function

        ''' <summary>
        ''' Adds the category for a result code to a mail fetched by entry id: 2 gives the archived
        ''' text, 1 or 5 the ignored text, and any other code, including ones with bit 16, does
        ''' nothing. The text comes from resources, so the stored category follows the UI language.
        ''' </summary>
        Public Sub SetCategorie(ByVal OutlApp As Application, ByVal EmailIdOutlook As String, ByVal ar As Integer)
            DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie Start", 2300)
            Dim categorieText As String = ""
            Select Case ar
                Case 2
                    categorieText = DRARODORGlob.GetResourceString("ui.email.category.archived")
                Case 1, 5
                    categorieText = DRARODORGlob.GetResourceString("ui.email.category.ignored")
            End Select
            Dim mi As MailItem
            If Not String.IsNullOrWhiteSpace(categorieText) Then
                Dim success As Boolean = True
                Try
                    mi = CType(OutlApp.GetNamespace("MAPI").GetItemFromID(EmailIdOutlook), MailItem)
                    DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie: Vor setze Kategorie", 2311)
                    ' InStr compares without case and matches substrings, so a category already
                    ' present is not added twice and the item is not saved.
                    If InStr(mi.Categories, categorieText, CompareMethod.Text) < 1 Then
                        ' success turns False only once a change is needed. An exception while
                        ' fetching the item is logged but not queued, while one during the
                        ' assignment or Save queues the change through AddEmailChangeDataToList.
                        success = False
                        DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie: Kategorie muss gesetzt werden", 2312)
                        mi.Categories = mi.Categories & ";" & categorieText
                        DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie: Kategorie hinzugefügt", 2313)
                        mi.Save()
                        success = True
                    End If
                    mi.Close(OlInspectorClose.olDiscard)
                    If Runtime.InteropServices.Marshal.IsComObject(mi) Then Runtime.InteropServices.Marshal.ReleaseComObject(mi)
                    mi = Nothing
                Catch ex As System.Exception
                    If Not mi Is Nothing Then
                        mi.Close(OlInspectorClose.olDiscard)
                        If Runtime.InteropServices.Marshal.IsComObject(mi) Then Runtime.InteropServices.Marshal.ReleaseComObject(mi)
                    End If
                    mi = Nothing
                    DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie Fehler beim Setzen der Kategorie: " & ex.Message, 2316)
                    ' Pauses 50 ms after logging, on the calling thread.
                    Threading.Thread.Sleep(50)
                End Try
                If Not success Then
                    AddEmailChangeDataToList(EmailIdOutlook, ar)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Same category logic for an item the caller already holds. It neither closes nor releases
        ''' the item, and a failed change is queued under the item's own EntryID.
        ''' </summary>
        Private Sub SetCategorie(ByVal mi As MailItem, ByVal ar As Integer)
            DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie Start", 2300)
            Dim categorieText As String = ""
            Select Case ar
                Case 2
                    categorieText = DRARODORGlob.GetResourceString("ui.email.category.archived")
                Case 1, 5
                    categorieText = DRARODORGlob.GetResourceString("ui.email.category.ignored")
            End Select
            If Not String.IsNullOrWhiteSpace(categorieText) Then
                Dim success As Boolean = True
                Try
                    DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie: Vor setze Kategorie", 2311)
                    If InStr(mi.Categories, categorieText, CompareMethod.Text) < 1 Then
                        success = False
                        DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie: Kategorie muss gesetzt werden", 2312)
                        mi.Categories = mi.Categories & ";" & categorieText
                        DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie: Kategorie hinzugefügt", 2313)
                        mi.Save()
                        success = True
                    End If
                Catch ex As System.Exception
                    DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie Fehler beim Setzen der Kategorie: " & ex.Message, 2316)
                    Threading.Thread.Sleep(50)
                End Try
                If Not success Then
                    AddEmailChangeDataToList(mi.EntryID, ar)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Flags a mail fetched by entry id when the result code, with bit 16 removed, is 1, 2 or
        ''' 5, for example 21 giving 5. A failure is queued with the original code, so 21 reaches
        ''' AddEmailChangeDataToList's bit-16 branch and is queued as a save request.
        ''' </summary>
        Public Sub SetFlagged(ByVal OutlApp As Application, ByVal EmailIdOutlook As String, ByVal ArchivResult As Integer)
            DRARODORGlob.WriteLog("COAMailArchiver.SetFlagged Start", 2300)
            Dim ar As Integer = ArchivResult
            If (ar And 16) = 16 Then
                ar = ar - 16
            End If
            Dim mi As MailItem
            Select Case ar
                Case 1, 2, 5
                    Dim success As Boolean = True
                    Try
                        mi = CType(OutlApp.GetNamespace("MAPI").GetItemFromID(EmailIdOutlook), MailItem)
                        ' A lookup that returns Nothing leaves success True, so nothing is queued;
                        ' only an exception after the change starts leads to a queue entry.
                        If Not mi Is Nothing Then
                            success = False
                            DRARODORGlob.WriteLog("COAMailArchiver.SetFlagged: Vor setze Flag", 2311)
                            mi.FlagRequest = "Follow up"
                            mi.Save()
                            mi.Close(OlInspectorClose.olDiscard)
                            If Runtime.InteropServices.Marshal.IsComObject(mi) Then Runtime.InteropServices.Marshal.ReleaseComObject(mi)
                            mi = Nothing
                            success = True
                            DRARODORGlob.WriteLog("COAMailArchiver.SetFlagged: E-Mail gespeichert", 2314)
                        End If
                    Catch ex As System.Exception
                        If Not mi Is Nothing Then
                            mi.Close(OlInspectorClose.olDiscard)
                            If Runtime.InteropServices.Marshal.IsComObject(mi) Then Runtime.InteropServices.Marshal.ReleaseComObject(mi)
                        End If
                        mi = Nothing
                        DRARODORGlob.WriteLog("COAMailArchiver.SetFlagged Fehler beim Setzen der Kategorie: " & ex.Message, 2316)
                        Threading.Thread.Sleep(50)
                    End Try
                    If Not success Then
                        AddEmailChangeDataToList(EmailIdOutlook, ArchivResult)
                    End If
                Case Else
                    'nichts tun
            End Select
            DRARODORGlob.WriteLog("COAMailArchiver.SetFlagged Ende", 2399)
        End Sub
        ''' <summary>
        ''' Flagging for a live item. The caller keeps ownership, so the item is saved but not
        ''' closed or released, and a failure is queued under mi.EntryID with the unstripped code.
        ''' </summary>
        Private Sub SetFlagged(ByVal mi As MailItem, ByVal ArchivResult As Integer)
            DRARODORGlob.WriteLog("COAMailArchiver.SetFlagged Start", 2300)
            Dim ar As Integer = ArchivResult
            If (ar And 16) = 16 Then
                ar = ar - 16
            End If
            Select Case ar
                Case 1, 2, 5
                    Dim success As Boolean = True
                    Try
                        success = False
                        DRARODORGlob.WriteLog("COAMailArchiver.SetFlagged: Vor setze Flag", 2311)
                        mi.FlagRequest = "Follow up"
                        mi.Save()
                        success = True
                        DRARODORGlob.WriteLog("COAMailArchiver.SetFlagged: E-Mail gespeichert", 2314)
                    Catch ex As System.Exception
                        DRARODORGlob.WriteLog("COAMailArchiver.SetFlagged Fehler beim Setzen der Kategorie: " & ex.Message, 2316)
                        Threading.Thread.Sleep(50)
                    End Try
                    If Not success Then
                        AddEmailChangeDataToList(mi.EntryID, ArchivResult)
                    End If
                Case Else
                    'nichts tun
            End Select
            DRARODORGlob.WriteLog("COAMailArchiver.SetFlagged Ende", 2399)
        End Sub

        ''' <summary>
        ''' Sets the follow-up flag on a mail found by entry id through the global Application. A
        ''' lookup failure is logged and leaves mi Nothing, and the method still returns True. It
        ''' returns False only when setting the flag, saving or closing throws.
        ''' </summary>
        Public Shared Function SetEmailFlagged(ByVal emailId As String) As Boolean
            Dim mi As MailItem
            Try
                Try
                    mi = CType(DRARODORGlob.Application.GetNamespace("MAPI").GetItemFromID(emailId), MailItem)
                Catch ex As System.Exception
                    Dim im As System.Exception
                    im = ex
                    While Not im Is Nothing
                        DRARODORGlob.WriteLog("COAMailArchiver.SetEmailFlagged: Fehler beim lesen der E-Mail: " & ex.Message, 2316)
                        im = im.InnerException
                    End While
                End Try

                If Not mi Is Nothing Then
                    DRARODORGlob.WriteLog("COAMailArchiver.SetEmailFlagged: Vor setze Flag", 2311)
                    mi.FlagRequest = "Follow up"
                    mi.Save()
                    mi.Close(OlInspectorClose.olDiscard)
                    If Runtime.InteropServices.Marshal.IsComObject(mi) Then Runtime.InteropServices.Marshal.ReleaseComObject(mi)
                    mi = Nothing
                    DRARODORGlob.WriteLog("COAMailArchiver.SetEmailFlagged: E-Mail gespeichert", 2314)
                End If
                Return True
            Catch ex As System.Exception
                mi.Close(OlInspectorClose.olDiscard)
                If Runtime.InteropServices.Marshal.IsComObject(mi) Then Runtime.InteropServices.Marshal.ReleaseComObject(mi)
                mi = Nothing
                Dim im As System.Exception
                im = ex
                While Not im Is Nothing
                    DRARODORGlob.WriteLog("COAMailArchiver.SetEmailFlagged: Fehler beim Setzen des Flags: " & ex.Message, 2316)
                    im = im.InnerException
                End While
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Applies the archived or ignored category text to a mail found by entry id. Unknown or
        ''' any other category value does nothing and returns True. When the category is already
        ''' present, the item is still saved.
        ''' </summary>
        Public Shared Function SetEmailCategory(ByVal emailId As String, ByVal category As COAArchiveCategory) As Boolean
            Dim mi As MailItem
            Try
                Dim categorieText As String = ""
                If category = COAArchiveCategory.Archived Then
                    categorieText = DRARODORGlob.GetResourceString("ui.email.category.archived")
                ElseIf category = COAArchiveCategory.Ignored Then
                    categorieText = DRARODORGlob.GetResourceString("ui.email.category.ignored")
                End If
                ' As in SetEmailFlagged, a failed lookup is only logged, and a missing item skips
                ' the change and still leads to True.
                If Not String.IsNullOrWhiteSpace(categorieText) Then
                    Try
                        mi = CType(DRARODORGlob.Application.GetNamespace("MAPI").GetItemFromID(emailId), MailItem)
                    Catch ex As System.Exception
                        Dim im As System.Exception
                        im = ex
                        While Not im Is Nothing
                            DRARODORGlob.WriteLog("COAMailArchiver.SetEmailCategory: Fehler beim lesen der E-Mail: " & ex.Message, 2316)
                            im = im.InnerException
                        End While
                    End Try

                    If Not mi Is Nothing Then
                        If InStr(mi.Categories, categorieText, CompareMethod.Text) < 1 Then
                            DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie: Kategorie archiviert muss gesetzt werden", 2312)
                            mi.Categories = mi.Categories & ";" & categorieText
                            DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie: Kategorie archiviert hinzugefügt", 2313)
                            mi.Save()
                            DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie: E-Mail gespeichert", 2314)
                        Else
                            DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie: Kategorie archiviert bereits vorhanden, trotzdem speichern", 2315)
                            mi.Save()
                            DRARODORGlob.WriteLog("COAMailArchiver.SetCategorie: E-Mail gespeichert", 2317)
                        End If

                    End If
                End If
                Return True
            Catch ex As System.Exception
                mi.Close(OlInspectorClose.olDiscard)
                If Runtime.InteropServices.Marshal.IsComObject(mi) Then Runtime.InteropServices.Marshal.ReleaseComObject(mi)
                mi = Nothing
                Dim im As System.Exception
                im = ex
                While Not im Is Nothing
                    DRARODORGlob.WriteLog("COAMailArchiver.SetEmailCategory: Fehler beim Setzen der Kategorie: " & ex.Message, 2318)
                    im = im.InnerException
                End While
                Return False
            End Try
        End Function

#End Region

    End Class
End Namespace
