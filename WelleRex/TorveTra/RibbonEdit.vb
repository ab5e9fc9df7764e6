' Adds commands to the ribbon of an Outlook mail window that send the open mail as separate
' copies, either to suppliers read from an XML list or to customers read from an Excel sheet, and
' that insert salutations and Word text blocks into the mail body. Most commands talk to external
' DRARODOR programs through files in DRARODOR.LocalTempPath: the handler deletes any old result
' file, starts the program, and then reads the file only if it exists. The progress helpers share
' the m_frmProgress form and the m_* rate fields, so ShowProgressBar has to run first and
' HideProgressBar last. InitProgressHandling, IncrementProgress and ProgressMustExit are only used
' between those two calls. Until DRARODOR reports it is initialized, a timer polls for that and
' then sets captions and group visibility.
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Office.Tools.Outlook
Imports TorveTra.DRARODORGlobals
Imports DRARODORGlobalsHelper
Imports System.Windows.Forms
Imports System.Xml
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

Namespace TorveTra
Public Class RibbonEdit

    ''' <summary>
    ''' Set only by CmdSelectSupplier_Click and read by CmdSendInquiry_Click and ReadRecipients, so
    ''' sending an inquiry fails with a message until a supplier selection has been started in this
    ''' ribbon instance.
    ''' </summary>
    Dim RecipientFilePath As String
    ''' <summary>
    ''' Rebuilt from scratch by each ReadRecipients call, so it never holds suppliers from an
    ''' earlier selection.
    ''' </summary>
    Dim SupplierRecipients As New Collection
    ''' <summary>
    ''' Replaced by a new collection at the start of each newsletter run and filled from the Excel
    ''' rows that pass the e-mail checks.
    ''' </summary>
    Dim CustomerRecipients As New Collection
    ''' <summary>
    ''' Gets each customer whose copy threw while it was saved or sent, so those customers can be
    ''' listed in a dialog after the run.
    ''' </summary>
    Dim ErrorRecipients As New Collection

    ''' <summary>
    ''' Remembers the last Excel file chosen for a newsletter so the open dialog can start in its
    ''' folder with that file preselected; RibbonEdit_Load clears it.
    ''' </summary>
    Private m_CustNewletterReciversFilePath As String
    ''' <summary>
    ''' m_okCount and m_errorCount are reset when a text block import starts, raised by
    ''' ImportTextBlock, and read afterwards to build the summary message.
    ''' </summary>
    Private m_okCount As Int64
    Private m_errorCount As Int64

    ''' <summary>
    ''' Created by ShowProgressBar and set to Nothing by HideProgressBar; the other progress methods
    ''' use it without a check, so they work only while a bar is shown.
    ''' </summary>
    Private m_frmProgress As FrmProgress

    Private m_actionDescription As String
    Private m_countMask As String
    Private m_speedMask As String
    Private m_maxCount As Int32
    ''' <summary>
    ''' m_dataDoneShown is the count at the last display update, so the difference to m_dataDone is
    ''' the work done in the current timing window.
    ''' </summary>
    Private m_dataDoneShown As Int32
    Private m_dataDone As Int32
    ''' <summary>
    ''' Smoothed rate shown on the form, m_timeStepStart is when the current timing window began,
    ''' and m_alpha is the weight given to the previous rate.
    ''' </summary>
    Private m_currentSpeed As Double
    Private m_timeStepStart As DateTime
    Private m_alpha As Double

    ''' <summary>
    ''' If DRARODOR is already initialized, the captions and groups are set at once; otherwise the
    ''' groups are hidden and the TmInitialize timer keeps checking until initialization finishes.
    ''' </summary>
    Private Sub RibbonEdit_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load
        Try
            DRARODOR.WriteLog("RibbonEdit.RibbonEdit_Load", 300)
            If DRARODOR.IsInitalized Then
                SetCaptions()
                EnableGroups(DRARODOR.InstallationComplete)
            Else
                EnableGroups(False)
                TmInitialize.Enabled = True
            End If
            ' The newsletter file dialog therefore opens in DRARODOR.LocalPath the first time
            ' after each load.
            m_CustNewletterReciversFilePath = ""
        Catch ex As Exception
            DRARODOR.WriteLog("RibbonEdit.RibbonEdit_Load Fehler: " & ex.Message, 310)
        End Try
    End Sub

    Private Sub CmdSelectSupplier_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdSelectSupplier.Click
        DRARODOR.WriteLog("RibbonEdit.CmdSelectSupplier_Click", 301)
        If DRARODOR.CheckFunctionAvailible(COAAction.COA_FT_SelectSupplier, False) Then
            ' The path is stored before the external program runs, so CmdSendInquiry_Click knows
            ' where to look even if the program writes the file later.
            RecipientFilePath = DRARODOR.LocalTempPath & "\DRARODORAnfrageEmailRecipients.xml"
            ' An old recipient list is deleted first, so a file that exists after the call can
            ' only come from this selection run and never from an earlier one.
            If IO.File.Exists(RecipientFilePath) Then
                IO.File.Delete(RecipientFilePath)
            End If
            DRARODOR.StartDRARODORAnfrageEmail("/selectRecipients")
        End If
    End Sub

    ''' <summary>
    ''' Checks that a supplier list exists and can be read, lets the user confirm it, and adds the
    ''' $Anrede$ placeholder if asked. It then clears archive properties and sends one copy of the
    ''' open mail to each supplier before discarding the window.
    ''' </summary>
    Private Sub CmdSendInquiry_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdSendInquiry.Click

        DRARODOR.WriteLog("RibbonEdit.CmdSendInquiry_Click", 302)
        If DRARODOR.CheckFunctionAvailible(COAAction.COA_FT_SelectSupplier, False) Then
            ' An empty path means CmdSelectSupplier_Click has not run yet; a missing file means
            ' the selection program wrote no list; an empty list means no entry passed
            ' CheckAndSetData. All three cases show the same message.
            If Len(RecipientFilePath) = 0 Then
                MsgBox(DRARODOR.GetResourceString("ui.message.selectRecipientsFirst"))
                Exit Sub
            End If
            If Not IO.File.Exists(RecipientFilePath) Then
                MsgBox(DRARODOR.GetResourceString("ui.message.selectRecipientsFirst"))
                Exit Sub
            End If
            If Not ReadRecipients() Then
                MsgBox(DRARODOR.GetResourceString("ui.message.selectRecipientsFirst"))
                Exit Sub
            End If
            Dim frmRecipients As New FrmEmailRecipients
            frmRecipients.RecipientsShowType = COARecipientsShowType.RST_Supplier
            frmRecipients.EmailRecipients = SupplierRecipients
            frmRecipients.ShowDialog()
            ' A ResultValue below 1 is taken as cancel, and nothing in the mail has been changed
            ' yet at this point.
            If frmRecipients.ResultValue < 1 Then
                Exit Sub
            End If
            Dim AddSalutation As Boolean = frmRecipients.AddSalutation
            Dim Outitem As Outlook.MailItem
            Dim MailItem As Outlook.MailItem
            Dim HTMLBody As String
            MailItem = Globals.ThisAddIn.Application.ActiveInspector.CurrentItem
            If MailItem IsNot Nothing Then
                If AddSalutation Then
                    If MailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                        HTMLBody = MailItem.HTMLBody
                        ' The placeholder is added only if the body does not already contain it,
                        ' so clicking Send again after a cancel does not insert a second
                        ' salutation line.
                        If InStr(HTMLBody, "$Anrede$") <= 0 Then
                            Dim Ptr As Integer
                            Dim Ptr2 As Integer
                            ' Finds the end of the opening body tag, then skips tags that follow
                            ' each other with no text between them. For "<body><div><p>Hello" the
                            ' pointer moves from the ">" of body to the ">" of div and then of p,
                            ' because each is followed directly by "<". It stops before "Hello",
                            ' where "$Anrede$<br><br>" is inserted.
                            Ptr2 = InStr(HTMLBody, "<body")
                            If Ptr2 > 0 Then
                                Ptr = InStr(Ptr2, HTMLBody, ">")
                                Do While Ptr > 0 And InStr(Ptr, HTMLBody, "<") = (Ptr + 1)
                                    Ptr = InStr(Ptr + 1, HTMLBody, ">")
                                Loop
                                If Ptr > 0 Then
                                    HTMLBody = Left(HTMLBody, Ptr) & "$Anrede$<br><br>" & Mid(HTMLBody, Ptr + 1)
                                Else
                                    ' If no ">" remains after the run of tags, the insertion point
                                    ' falls back to the end of the body tag itself.
                                    Ptr = InStr(Ptr2, HTMLBody, ">")
                                    HTMLBody = Left(HTMLBody, Ptr) & "$Anrede$<br><br>" & Mid(HTMLBody, Ptr + 1)
                                End If
                            End If
                            ' A copy of the changed HTML is written to t1.html in the temp folder
                            ' before it is put back into the mail.
                            IO.File.WriteAllText(DRARODOR.LocalTempPath & "\t1.html", HTMLBody)

                            MailItem.HTMLBody = HTMLBody
                        End If
                    Else
                        ' For plain-text and other non-HTML formats the placeholder and two line
                        ' breaks are put at the very start of the text.
                        HTMLBody = MailItem.Body
                        If InStr(HTMLBody, "$Anrede$") <= 0 Then
                            HTMLBody = "$Anrede$" & vbCrLf & vbCrLf & HTMLBody
                            MailItem.Body = HTMLBody
                        End If

                    End If
                    HTMLBody = MailItem.HTMLBody
                End If
                Dim Recipient As COARecipientData

                'Prüfung, ob Mailitem archivierbar ist und Property löschen
                Dim prop As Outlook.ItemProperty
                Dim PropPtr As Integer

                Try
' Removing an entry shifts the positions of the ones behind it, so after each removal the scan
' restarts at index 0. The loop ends only after one full pass finds no property whose name starts
' with "DRARODORArchivable". This runs before any MailItem.Copy below, so the copies are made from
' the item after these properties have been removed.
PropLoop:           While (True)
                        For PropPtr = 0 To MailItem.ItemProperties.Count - 1
                            prop = MailItem.ItemProperties.Item(PropPtr)
                            If InStr(prop.Name, "DRARODORArchivable") = 1 Then
                                DRARODOR.WriteLog("RobbonEdit.CmdSendInquiry_Click Property gefunden", 511)
                                prop.Value = 0
                                MailItem.ItemProperties.Remove(PropPtr)
                                GoTo PropLoop
                            End If
                        Next
                        Exit While
                    End While

                Catch ex As Exception
                    ' An error while removing the archive properties is only logged, and the
                    ' copies are still sent.
                    DRARODOR.WriteLog("RibbonEdit.CmdSendInquiry_Click: Fehler bei Archivierbarkeit zurücksetzen: " & ex.Message, 350)
                End Try

                ' Each supplier gets its own copy of the open mail, with one recipient and
                ' $Anrede$ replaced by that supplier's salutation. The recipients of the open mail
                ' are removed from each copy, as for the newsletter. The open mail itself is never
                ' sent. An exception here ends the loop, and copies already sent stay sent.
                For Each Recipient In SupplierRecipients
                    Outitem = MailItem.Copy
                    ' Outlook recipient collections start at 1 and close up after each removal, so
                    ' removing item 1 until the count is 0 empties the collection.
                    While Outitem.Recipients.Count <> 0
                        Outitem.Recipients.Remove(1)
                    End While
                    Outitem.Recipients.Add(Recipient.Email)
                    HTMLBody = Outitem.HTMLBody
                    ' String.Replace changes every occurrence, so a placeholder used more than
                    ' once gets the salutation in each place.
                    HTMLBody = HTMLBody.Replace("$Anrede$", Recipient.Salutation)
                    Outitem.HTMLBody = HTMLBody
                    Outitem.Save()
                    Outitem.Send()
                Next

                ' The open mail holds the inserted placeholder and no longer has its archive
                ' properties, so it is closed without saving once all copies are out.
                Globals.ThisAddIn.Application.ActiveInspector.Close(Outlook.OlInspectorClose.olDiscard)
                MsgBox(DRARODOR.GetResourceString("ui.frmRecipients.emailsAreSent"))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds SupplierRecipients from the file at RecipientFilePath and returns True only if at
    ''' least one entry passed CheckAndSetData. A missing file gives an empty list and False. A
    ''' malformed file makes Load throw, and that exception is not caught in this function.
    ''' </summary>
    Private Function ReadRecipients() As Boolean
        Dim ErgOK As Boolean = False
        Dim Doc As New XmlDocument
        Dim XEleCp As XmlElement
        Dim XEleSup As XmlElement
        Dim RecipientNode As XmlNode
        Dim SupplierNode As XmlNode
        Dim RecipientsNode As XmlNode
        SupplierRecipients = New Collection
        If IO.File.Exists(RecipientFilePath) Then
            ' With no resolver, external DTDs and entities named in the file are not fetched while
            ' it is loaded.
            Doc.XmlResolver = Nothing
            Doc.Load(RecipientFilePath)
            ' Walks the top-level nodes so the XML declaration or comments before the root are
            ' skipped. Only elements named exactly inquiry_recipients are read, because the name
            ' tests are case-sensitive.
            RecipientsNode = Doc.FirstChild
            Do While Not RecipientsNode Is Nothing
                If RecipientsNode.Name = "inquiry_recipients" And RecipientsNode.NodeType = XmlNodeType.Element Then
                    RecipientNode = RecipientsNode.FirstChild
                    Do While Not RecipientNode Is Nothing
                        If RecipientNode.Name = "recipient" And RecipientNode.NodeType = XmlNodeType.Element Then
                            ' Each recipient element gets a new object. If it has several supplier
                            ' or contact_person children, attributes from later ones overwrite
                            ' earlier values.
                            Dim Recipient As New COARecipientData
                            SupplierNode = RecipientNode.FirstChild
                            Do While Not SupplierNode Is Nothing
                                If SupplierNode.Name = "supplier" And SupplierNode.NodeType = XmlNodeType.Element Then
                                    XEleSup = SupplierNode
                                    If XEleSup.Attributes("name") IsNot Nothing Then
                                        Recipient.SupName = XEleSup.Attributes("name").Value
                                    End If
                                    If XEleSup.Attributes("salutation") IsNot Nothing Then
                                        Recipient.SupSalutation = XEleSup.Attributes("salutation").Value
                                    End If
                                    If XEleSup.Attributes("email") IsNot Nothing Then
                                        Recipient.SupEmail = XEleSup.Attributes("email").Value
                                    End If
                                End If
                                If SupplierNode.Name = "contact_person" And SupplierNode.NodeType = XmlNodeType.Element Then
                                    XEleCp = SupplierNode
                                    If XEleCp.Attributes("description") IsNot Nothing Then
                                        Recipient.CpDescription = XEleCp.Attributes("description").Value
                                    End If
                                    If XEleCp.Attributes("salutation") IsNot Nothing Then
                                        Recipient.CpSalutation = XEleCp.Attributes("salutation").Value
                                    End If
                                    If XEleCp.Attributes("name") IsNot Nothing Then
                                        Recipient.CpName = XEleCp.Attributes("name").Value
                                    End If
                                    If XEleCp.Attributes("email") IsNot Nothing Then
                                        Recipient.CpEmail = XEleCp.Attributes("email").Value
                                    End If
                                End If
                                SupplierNode = SupplierNode.NextSibling
                            Loop
                            ' CheckAndSetData decides whether an entry is kept; entries it rejects
                            ' are dropped without any message.
                            If Recipient.CheckAndSetData Then
                                SupplierRecipients.Add(Recipient)
                            End If
                        End If
                        RecipientNode = RecipientNode.NextSibling
                    Loop
                End If
                RecipientsNode = RecipientsNode.NextSibling
            Loop
        End If

        If Me.SupplierRecipients.Count > 0 Then
            ErgOK = True
        End If
        Return ErgOK
    End Function


    ''' <summary>
    ''' Runs the whole newsletter: it reads customers from the first sheet of an Excel file and lets
    ''' the user confirm them. It prepares the open mail, then sends one copy per customer with the
    ''' placeholders filled in. Failed sends are listed at the end.
    ''' </summary>
    Private Sub CmdSendNewsletter_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdSendNewsletter.Click
        DRARODOR.WriteLog("RibbonEdit.CmdSendNewsletter_Click", 303)
        CustomerRecipients = New Collection
        ErrorRecipients = New Collection
        Dim AbortExec As Boolean = False
        If Not DRARODOR.CheckFunctionAvailible(COAAction.COA_FT_SendNewsletter, True) Then Exit Sub

        Dim frmNsInfo As New FrmNewsletterInfo
        frmNsInfo.ShowDialog()
        If frmNsInfo.ReturnValue < 1 Then Exit Sub

        Dim openDlg As New OpenFileDialog
        Dim Fname As String
        Dim Nname As String
        Dim Vname As String
        Dim Adress As String
        Dim EMail As String
        Dim ColStr As String
        Dim Salutation As String
        Dim NameValue As String
        Dim EMailValue As String
        Fname = ""
        Nname = ""
        Adress = ""
        EMail = ""
        Dim HasHeaders As Boolean = False
        ' Row 9 is the data start used when row 8 holds the headers; the row-1 fallback below sets
        ' it to 2.
        Dim startRow As Int64 = 9
        Dim CustomerColumns As New Collection

        openDlg.Filter = DRARODOR.GetResourceString("ui.newsletter.filterExcel")
        openDlg.CheckFileExists = True
        openDlg.Title = DRARODOR.GetResourceString("ui.message.newsletter.fileOpen.header")
        If String.IsNullOrEmpty(Me.m_CustNewletterReciversFilePath) Then
            openDlg.InitialDirectory = DRARODOR.LocalPath
        Else
            openDlg.InitialDirectory = System.IO.Path.GetDirectoryName(m_CustNewletterReciversFilePath)
            openDlg.FileName = System.IO.Path.GetFileName(Me.m_CustNewletterReciversFilePath)
        End If
        Dim dlgResult As DialogResult
        dlgResult = openDlg.ShowDialog()
        If dlgResult = Windows.Forms.DialogResult.OK Then
            Me.m_CustNewletterReciversFilePath = openDlg.FileName

            If IO.File.Exists(Me.m_CustNewletterReciversFilePath) Then
                ' A dummy progress bar is shown while Excel starts and opens the file; it gets a
                ' real range later through InitProgressHandling.
                Me.ShowProgressBar(DRARODOR.GetResourceString("ui.message.newsletter.progress.header"), DRARODOR.GetResourceString("ui.message.newsletter.readRecipients.progress.subHeader"), 0, "", "", ProgressBarShowTypes.pbstDummy)

                Dim ExcelApp As New Microsoft.Office.Interop.Excel.Application
                Dim Workbooks As Microsoft.Office.Interop.Excel.Workbooks
                Dim workbook As Microsoft.Office.Interop.Excel.Workbook
                Dim worksheets As Microsoft.Office.Interop.Excel.Sheets
                Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet
                Dim Rows As Microsoft.Office.Interop.Excel.Range
                Dim usedRng As Microsoft.Office.Interop.Excel.Range
                Dim Columns As Microsoft.Office.Interop.Excel.Range
                Dim Cells As Microsoft.Office.Interop.Excel.Range
                Dim Cell As String
                Dim CellValue As String
                Dim IndColumnNo As Int32


                ' A list that cannot be opened or read still closes Excel and hides the progress
                ' bar in the Finally below; the error goes on to the caller.
                Try
                Workbooks = ExcelApp.Workbooks
                workbook = Workbooks.Open(m_CustNewletterReciversFilePath)
                worksheets = workbook.Worksheets
                worksheet = worksheets.Item(1)
                usedRng = worksheet.UsedRange
                Rows = usedRng.Rows
                ' Row 8 is tried as the header row first, but only when the used range has more
                ' than 8 rows. It counts as the header row only if it has a column named eMail.
                If Rows.Count > 8 Then
                    Columns = usedRng.Columns
                    For IndColumnNo = 1 To Columns.Count
                        ' The column letter is built from the loop index, so this reading assumes
                        ' the used range starts in column A.
                        ColStr = GetExcelColStr(IndColumnNo)

                        Cells = worksheet.Range(ColStr & "8")
                        CellValue = Cells.Value2
                        ' Release object references.
                        If System.Runtime.InteropServices.Marshal.IsComObject(Cells) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Cells)

                        If Not String.IsNullOrEmpty(CellValue) Then
                            ' Both sides are upper-cased, so header names match whatever their
                            ' case, e.g. "EMAIL" or "email" for eMail.
                            Select Case CellValue.ToUpper
                                Case "Name1".ToUpper
                                    Fname = ColStr
                                Case "AnredeBrief".ToUpper
                                    Nname = ColStr
                                Case "Adressfeld".ToUpper
                                    Adress = ColStr
                                Case "eMail".ToUpper
                                    EMail = ColStr
                            End Select
                            ' Every non-empty header, including the four recognised ones, is kept
                            ' with its column letter, so each can later be used as a $header$
                            ' placeholder.
                            Dim ColHData As New RecipientHeaderData
                            ColHData.ColumnHeader = CellValue
                            ColHData.ColumnIndex = ColStr
                            CustomerColumns.Add(ColHData)
                        End If
                    Next
                    ' Release object references.
                    If System.Runtime.InteropServices.Marshal.IsComObject(Columns) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Columns)

                    If Not String.IsNullOrEmpty(EMail) Then
                        startRow = 9
                        HasHeaders = True
                    End If
                End If

                ' Falls back to row 1 as the header row when row 8 was not tried or had no eMail
                ' column. The column letters are cleared first because the row-8 pass may have set
                ' some of them.
                If Rows.Count > 1 And Not HasHeaders Then
                    Fname = ""
                    Nname = ""
                    Adress = ""
                    EMail = ""
                    Columns = usedRng.Columns
                    For IndColumnNo = 1 To Columns.Count
                        ColStr = GetExcelColStr(IndColumnNo)

                        Cells = worksheet.Range(ColStr & "1")
                        CellValue = Cells.Value2
                        ' Release object references.
                        If System.Runtime.InteropServices.Marshal.IsComObject(Cells) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Cells)

                        If Not String.IsNullOrEmpty(CellValue) Then
                            Select Case CellValue.ToUpper
                                Case "Name1".ToUpper
                                    Fname = ColStr
                                Case "AnredeBrief".ToUpper
                                    Nname = ColStr
                                Case "Adressfeld".ToUpper
                                    Adress = ColStr
                                Case "eMail".ToUpper
                                    EMail = ColStr
                            End Select
                            Dim ColHData As New RecipientHeaderData
                            ColHData.ColumnHeader = CellValue
                            ColHData.ColumnIndex = ColStr
                            CustomerColumns.Add(ColHData)
                        End If
                    Next
                    ' Release object references.
                    If System.Runtime.InteropServices.Marshal.IsComObject(Columns) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Columns)

                    If Not String.IsNullOrEmpty(EMail) Then
                        startRow = 2
                        HasHeaders = True
                    End If
                End If

                If HasHeaders Then
                    ' The progress range is the number of data rows: with 120 used rows and
                    ' headers in row 8, rows 9 to 120 give 112.
                    Me.InitProgressHandling(DRARODOR.GetResourceString("ui.message.newsletter.readRecipients.progress.subHeader"), DRARODOR.GetResourceString("ui.message.newsletter.readRecipients.progress.countMask"), DRARODOR.GetResourceString("ui.message.newsletter.readRecipients.progress.speedMask"), Rows.Count - startRow + 1, 0)
                    Dim notUsed As Int64 = 0
                    Dim IndRowNo As Int64
                    Dim CustomerColumnData As NewsletterCustomerData
                    For IndRowNo = startRow To Rows.Count
                        If Me.ProgressMustExit Then
                            AbortExec = True
                            Exit For
                        End If
                        NameValue = ""
                        ' The default salutation from the resources is used only when there is no
                        ' AnredeBrief column. If the column exists, its cell value is used even
                        ' when the cell is empty.
                        Salutation = DRARODOR.GetResourceString("ui.newsletter.salutationDefault")
                        Vname = ""
                        If Not String.IsNullOrEmpty(Fname) Then
                            Cell = Fname & IndRowNo.ToString
                            Cells = worksheet.Range(Cell)
                            NameValue = Cells.Value2
                            ' Release object references.
                            If System.Runtime.InteropServices.Marshal.IsComObject(Cells) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Cells)
                        End If
                        If Not String.IsNullOrEmpty(Nname) Then
                            Cell = Nname & IndRowNo.ToString
                            Cells = worksheet.Range(Cell)
                            Salutation = Cells.Value2
                            ' Release object references.
                            If System.Runtime.InteropServices.Marshal.IsComObject(Cells) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Cells)
                        End If
                        If Not String.IsNullOrEmpty(Adress) Then
                            Cell = Adress & IndRowNo.ToString
                            Cells = worksheet.Range(Cell)
                            Vname = Cells.Value2
                            ' Release object references.
                            If System.Runtime.InteropServices.Marshal.IsComObject(Cells) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Cells)
                        End If
                        Cell = EMail & IndRowNo.ToString
                        Cells = worksheet.Range(Cell)
                        EMailValue = Cells.Value2
                        ' Release object references.
                        If System.Runtime.InteropServices.Marshal.IsComObject(Cells) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Cells)
                        ' A row is used only if its address passes IsValidEmail and the built
                        ' recipient passes CheckAndSetData; all other rows are counted in notUsed.
                        If Me.IsValidEmail(EMailValue) Then
                            Dim LetterSubject As String = ""
                            Dim AllColumnData As New Collection
                            For Each ColHData As RecipientHeaderData In CustomerColumns
                                CustomerColumnData = New NewsletterCustomerData
                                CustomerColumnData.ColumnHeader = ColHData.ColumnHeader
                                Cell = ColHData.ColumnIndex & IndRowNo.ToString
                                Cells = worksheet.Range(Cell)
                                CustomerColumnData.ColumnValue = Cells.Value2
                                ' A column headed Betreff, in any case, supplies a per-customer
                                ' subject; if there are several, the last one wins.
                                If ColHData.ColumnHeader.Equals("Betreff", StringComparison.InvariantCultureIgnoreCase) Then
                                    LetterSubject = Cells.Value2
                                End If
                                ' Release object references.
                                If System.Runtime.InteropServices.Marshal.IsComObject(Cells) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Cells)
                                AllColumnData.Add(CustomerColumnData)
                            Next

                            Dim Recipient As New COARecipientData
                            ' Empty cells come back as Nothing, and IIf turns them into empty
                            ' strings before they are stored.
                            Recipient.SupName = IIf(String.IsNullOrEmpty(NameValue), "", NameValue)
                            Recipient.CpName = IIf(String.IsNullOrEmpty(Vname), "", Vname)
                            Recipient.CpSalutation = IIf(String.IsNullOrEmpty(Salutation), "", Salutation)
                            Recipient.CpEmail = EMailValue
                            Recipient.Subject = LetterSubject
                            Recipient.CustomerData = AllColumnData
                            If Recipient.CheckAndSetData Then
                                CustomerRecipients.Add(Recipient)
                            Else
                                notUsed += 1
                            End If
                        Else
                            notUsed += 1
                        End If
                        Me.IncrementProgress(1, "s")
                    Next
                    ' Skipped rows are reported once with their count, and the run goes on with
                    ' the valid ones.
                    If notUsed > 0 Then
                        DRARODOR.WriteLog("RibbonEdit.CmdSendNewsletter_Click, Ungültige E-Mail Adressen vorhanden.", 304)
                        MsgBox(String.Format(DRARODOR.GetResourceString("ui.message.newsletter.notUsedAddresses"), notUsed.ToString))
                    End If
                Else
                    DRARODOR.WriteLog("RibbonEdit.CmdSendNewsletter_Click, Ungültiges Dateiformat.", 305)
                    MsgBox(DRARODOR.GetResourceString("ui.message.newsletter.invalid.fileFormat"))
                    AbortExec = True
                End If

                Finally
                ' The workbook is closed without saving and Excel is quit, whether the reading
                ' ended normally or threw. The COM references are then released and the progress
                ' bar is hidden.
                If workbook IsNot Nothing Then workbook.Close(SaveChanges:=False)
                ExcelApp.Quit()
                ' Release object references.
                If Rows IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(Rows) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Rows)
                If usedRng IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(usedRng) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(usedRng)
                If worksheet IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(worksheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(worksheet)
                If worksheets IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(worksheets) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(worksheets)
                If workbook IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(workbook) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(workbook)
                If Workbooks IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(Workbooks) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Workbooks)
                If System.Runtime.InteropServices.Marshal.IsComObject(ExcelApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelApp)
                Me.HideProgressBar()
                End Try
            Else
                DRARODOR.WriteLog("RibbonEdit.CmdSendNewsletter_Click, Datei nicht gefunden.", 306)
                MsgBox(DRARODOR.GetResourceString("ui.message.newsletter.no.file"))
                AbortExec = True
            End If
            ' Stops when reading was cancelled from the progress bar, the file was missing, or its
            ' format was rejected, so a partly read list is never sent.
            If AbortExec Then Exit Sub

            If Me.CustomerRecipients.Count > 0 Then
                Dim frmRecipients As New FrmEmailRecipients
                frmRecipients.RecipientsShowType = COARecipientsShowType.RST_Customer
                frmRecipients.EmailRecipients = Me.CustomerRecipients
                frmRecipients.ShowDialog()
                If frmRecipients.ResultValue < 1 Then
                    DRARODOR.WriteLog("RibbonEdit.CmdSendNewsletter_Click, Abbruch durch Benutzer.", 307)
                    Exit Sub
                End If
            Else
                DRARODOR.WriteLog("RibbonEdit.CmdSendNewsletter_Click, Keine E-Mail Empfäner gefunden.", 308)
                MsgBox(DRARODOR.GetResourceString("ui.message.newsletter.noEmailAddresses"))
                Exit Sub
            End If


            Dim AddSalutation As Boolean
            ' The newsletter asks about the salutation with a Yes/No box, while the inquiry takes
            ' it from the recipients dialog.
            If MsgBox(DRARODOR.GetResourceString("ui.message.salutationAddAuto"), MsgBoxStyle.Question + MsgBoxStyle.YesNo) = vbYes Then
                AddSalutation = True
            Else
                AddSalutation = False
            End If
            Dim MailItem As Outlook.MailItem
            Dim HTMLBody As String
            MailItem = Globals.ThisAddIn.Application.ActiveInspector.CurrentItem
            If MailItem IsNot Nothing Then
                If AddSalutation Then
                    If MailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                        HTMLBody = MailItem.HTMLBody
                        If InStr(HTMLBody, "$Anrede$") <= 0 Then
                            Dim Ptr As Integer
                            Dim Ptr2 As Integer
                            Ptr2 = InStr(HTMLBody, "<body")
                            If Ptr2 > 0 Then
                                Ptr = InStr(Ptr2, HTMLBody, ">")
                                ' Same insertion point logic as for inquiries: the placeholder
                                ' goes after the body tag and any tags that follow it directly,
                                ' and falls back to the end of the body tag when no ">" is left.
                                Do While Ptr > 0 And InStr(Ptr, HTMLBody, "<") = (Ptr + 1)
                                    Ptr = InStr(Ptr + 1, HTMLBody, ">")
                                Loop
                                If Ptr > 0 Then
                                    HTMLBody = Left(HTMLBody, Ptr) & "$Anrede$<br><br>" & Mid(HTMLBody, Ptr + 1)
                                Else
                                    Ptr = InStr(Ptr2, HTMLBody, ">")
                                    HTMLBody = Left(HTMLBody, Ptr) & "$Anrede$<br><br>" & Mid(HTMLBody, Ptr + 1)
                                End If
                            End If

                            IO.File.WriteAllText(DRARODOR.LocalTempPath & "\t1.html", HTMLBody)

                            MailItem.HTMLBody = HTMLBody
                        End If
                    Else
                        HTMLBody = MailItem.Body
                        If InStr(HTMLBody, "$Anrede$") <= 0 Then
                            HTMLBody = "$Anrede$" & vbCrLf & vbCrLf & HTMLBody
                            MailItem.Body = HTMLBody
                        End If
                    End If
                    HTMLBody = MailItem.HTMLBody
                End If

                ' All recipients are removed from the open mail, so each copy made from it starts
                ' empty and gets only its own customer's address.
                While MailItem.Recipients.Count <> 0
                    MailItem.Recipients.Remove(1)
                End While

                ' On Cancel the mail stays open with its recipients removed and the placeholder
                ' inserted, and nothing is sent.
                If MsgBox(DRARODOR.GetResourceString("ui.message.emailsWillBeSend"), MsgBoxStyle.OkCancel) = vbOK Then
                    Dim Outitem As Outlook.MailItem
                    Dim SendRecipient As COARecipientData
                    Dim PtrList As Collection
                    Dim ColNdData As NewsletterCustomerData
                    Dim LetterSubject As String
                    Dim PropPtr As Integer
                    Dim prop As Outlook.ItemProperty
                    Try
                        ' The real progress bar covers one step per customer and is created before
                        ' the property cleanup, so a failed cleanup still leaves the bar shown for
                        ' the send loop.
                        Me.ShowProgressBar(DRARODOR.GetResourceString("ui.message.newsletter.progress.header"), DRARODOR.GetResourceString("ui.message.newsletter.send.progress.subHeader"), CustomerRecipients.Count, DRARODOR.GetResourceString("ui.message.newsletter.send.progress.countMask"), DRARODOR.GetResourceString("ui.message.newsletter.send.progress.speedMask"), ProgressBarShowTypes.pbstStep)
                        Me.InitProgressHandling(DRARODOR.GetResourceString("ui.message.newsletter.send.progress.subHeader"), DRARODOR.GetResourceString("ui.message.newsletter.send.progress.countMask"), DRARODOR.GetResourceString("ui.message.newsletter.send.progress.speedMask"), CustomerRecipients.Count, 0)

' Removes the DRARODORArchivable properties from the open mail before any copy is made, in the
' same way as for inquiries.
PropLoop:               While (True)
                            For PropPtr = 0 To MailItem.ItemProperties.Count - 1
                                prop = MailItem.ItemProperties.Item(PropPtr)
                                If InStr(prop.Name, "DRARODORArchivable") = 1 Then
                                    DRARODOR.WriteLog("RibbonEdit.CmdSendNewsletter_Click Property gefunden", 511)
                                    prop.Value = 0
                                    MailItem.ItemProperties.Remove(PropPtr)
                                    GoTo PropLoop
                                End If
                            Next
                            Exit While
                        End While

                    Catch ex As Exception
                        DRARODOR.WriteLog("RibbonEdit.CmdSendInquiry_Click: Fehler bei Archivierbarkeit zurücksetzen: " & ex.Message, 350)
                    End Try

                    ' Each send has its own Try, so one failing address does not stop the others.
                    ' The cancel button on the progress form ends the loop before the next
                    ' customer.
                    For Each SendRecipient In Me.CustomerRecipients
                        If Me.ProgressMustExit Then Exit For
                        Try
                            Dim SubjectFromData As Boolean = False
                            Outitem = MailItem.Copy
                            Outitem.Recipients.Add(SendRecipient.CpEmail)
                            HTMLBody = Outitem.HTMLBody
                            LetterSubject = Outitem.Subject
                            If String.IsNullOrEmpty(LetterSubject) Then LetterSubject = ""
                            ' The body gets $Anrede$ and every $header$ replaced. The subject gets
                            ' $header$ replaced only until a non-blank Betreff column is reached,
                            ' which then becomes the subject as it is. With columns Name1,
                            ' Betreff, Ort and subject "Offer $Name1$ $Ort$", Name1 is filled in,
                            ' Betreff replaces the whole subject, and Ort is no longer applied to
                            ' it.
                            HTMLBody = HTMLBody.Replace("$Anrede$", SendRecipient.Salutation)
                            PtrList = SendRecipient.CustomerData
                            For Each ColNdData In PtrList
                                HTMLBody = HTMLBody.Replace("$" & ColNdData.ColumnHeader & "$", ColNdData.ColumnValue)
                                If Not SubjectFromData Then
                                    LetterSubject = LetterSubject.Replace("$" & ColNdData.ColumnHeader & "$", ColNdData.ColumnValue)
                                End If
                                If ColNdData.ColumnHeader.Equals("Betreff", StringComparison.InvariantCultureIgnoreCase) Then
                                    If Not String.IsNullOrWhiteSpace(ColNdData.ColumnValue) Then
                                        LetterSubject = ColNdData.ColumnValue
                                        SubjectFromData = True
                                    End If
                                End If
                            Next
                            Outitem.Subject = LetterSubject
                            Outitem.HTMLBody = HTMLBody
                            Outitem.Save()
                            Outitem.Send()
                            DRARODOR.WriteLog("RibbonEdit.CmdSendNewsletter_Click, E-Mail verschickt. " & SendRecipient.CpEmail, 309)
                        Catch ex As Exception
                            DRARODOR.WriteLog("RibbonEdit.CmdSendNewsletter_Click, E-Mail konnte nicht verschickt werden. " & SendRecipient.CpEmail, 310)
                            Me.ErrorRecipients.Add(SendRecipient)
                        End Try

                        Me.IncrementProgress(1, "s")
                    Next

                    ' The bar is hidden only after the loop, so it stays visible until the last
                    ' customer has been handled or the run was cancelled.
                    Me.HideProgressBar()

                    ' The template mail with the placeholders is discarded, so only the
                    ' personalised copies remain.
                    Globals.ThisAddIn.Application.ActiveInspector.Close(Outlook.OlInspectorClose.olDiscard)

                    If Me.ErrorRecipients.Count = 0 Then
                        MsgBox(DRARODOR.GetResourceString("ui.frmRecipients.emailsAreSent"))
                    Else
                        Dim frmRecipients As New FrmEmailRecipients
                        frmRecipients.RecipientsShowType = COARecipientsShowType.RST_CustomerSendError
                        frmRecipients.EmailRecipients = Me.ErrorRecipients
                        frmRecipients.ShowDialog()
                    End If
                End If
            End If
        End If

    End Sub

    Private Function IsValidEmail(ByVal EMailAddress As String) As Boolean
        Dim ErgOK As Boolean = False
        Dim Pos1 As Int64
        Dim Pos2 As Int64
        If Not String.IsNullOrEmpty(EMailAddress) Then
            Pos1 = InStr(EMailAddress, "@", CompareMethod.Text)
            If Pos1 > 1 Then
                ' The search starts at the "@" itself, so any dot found lies after it and Pos2 is
                ' then always greater than Pos1.
                Pos2 = InStr(Pos1, EMailAddress, ".", CompareMethod.Text)
                If Pos2 > Pos1 Then
                    ErgOK = True
                End If
            End If
        End If
        Return ErgOK
    End Function

    ''' <summary>
    ''' Turns a 1-based column number into Excel letters, using letters A to Z as digits with no
    ''' zero. For 28, (27 \ 26) = 1 gives "A" and (27 Mod 26) + 1 = 2 gives "B", so the result is
    ''' "AB". 52 gives "AZ" and 703 gives "AAA". Numbers below 1 give "A".
    ''' </summary>
    Private Function GetExcelColStr(ByVal ColNo As Int64) As String
        Dim ErgStr As String
        ErgStr = ""
        If ColNo < 1 Then
            ErgStr = "A"
        ElseIf ColNo > 26 Then
            ErgStr = GetExcelColStr((ColNo - 1) \ 26) & GetExcelColStr((ColNo - 1) Mod 26 + 1)
        Else
            Select Case ColNo
                Case 1
                    ErgStr = "A"
                Case 2
                    ErgStr = "B"
                Case 3
                    ErgStr = "C"
                Case 4
                    ErgStr = "D"
                Case 5
                    ErgStr = "E"
                Case 6
                    ErgStr = "F"
                Case 7
                    ErgStr = "G"
                Case 8
                    ErgStr = "H"
                Case 9
                    ErgStr = "I"
                Case 10
                    ErgStr = "J"
                Case 11
                    ErgStr = "K"
                Case 12
                    ErgStr = "L"
                Case 13
                    ErgStr = "M"
                Case 14
                    ErgStr = "N"
                Case 15
                    ErgStr = "O"
                Case 16
                    ErgStr = "P"
                Case 17
                    ErgStr = "Q"
                Case 18
                    ErgStr = "R"
                Case 19
                    ErgStr = "S"
                Case 20
                    ErgStr = "T"
                Case 21
                    ErgStr = "U"
                Case 22
                    ErgStr = "V"
                Case 23
                    ErgStr = "W"
                Case 24
                    ErgStr = "X"
                Case 25
                    ErgStr = "Y"
                Case 26
                    ErgStr = "Z"
            End Select

        End If
        Return ErgStr
    End Function

    ''' <summary>
    ''' Lets the external messenger pick a text block, reads the document path it writes, and copies
    ''' that document's whole content in at the cursor of the mail editor. A second Word instance
    ''' does the copying, so the mail's own Word session stays untouched.
    ''' </summary>
    Private Sub CmdInsertTextBlock_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdInsertTextBlock.Click
        DRARODOR.WriteLog("RibbonEdit.CmdInsertTextBlock_Click", 311)
        Dim Inspector As Outlook.Inspector
        Dim SrcBPDocPath As String
        Dim SrcCDHBPDocPath As String
        Dim SrcApp As Word.Application = Nothing
        Dim SrcDoc As Word.Document = Nothing
        Dim DocApp As Word.Application
        Dim DocDoc As Word.Document
        Dim Selection As Word.Selection
        Try
            If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_AddBoilerPlateText, False) Then
                SrcBPDocPath = DRARODOR.LocalTempPath & "\DRARODORAddInTextBlocks.xml"
                If IO.File.Exists(SrcBPDocPath) Then
                    IO.File.Delete(SrcBPDocPath)
                End If

                'Start Selection Dialogue aus DRARODORMessenger
                DRARODOR.StartDRARODORMessenger("/select_text_block", "", True)
                ' No file means the user chose nothing in the messenger, and the handler ends
                ' without a message.
                If IO.File.Exists(SrcBPDocPath) Then
                    'Filepath aus Textdatei lesen
                    SrcCDHBPDocPath = ReadBoilerPlateFilePathFromXml(SrcBPDocPath)
                    ' ReadBoilerPlateFilePathFromXml returns "" when it finds no path, and
                    ' File.Exists is False for that, so this case ends silently too.
                    If IO.File.Exists(SrcCDHBPDocPath) Then
                        'Zielposition bestimmen
                        Inspector = Globals.ThisAddIn.Application.ActiveInspector
                        DocDoc = Inspector.WordEditor
                        DocApp = DocDoc.Application
                        Selection = DocApp.Selection

                        'Quelldokument öffnen
                        SrcApp = CreateObject("Word.Application")
                        SrcDoc = SrcApp.Documents.Open(FileName:=SrcCDHBPDocPath, ConfirmConversions:=False, [ReadOnly]:=True)

                        SrcApp.Selection.Start = SrcDoc.Content.Start
                        SrcApp.Selection.End = SrcDoc.Content.End
                        SrcApp.Selection.Copy()
                        Selection.Paste()
                        ' The selection is collapsed to the end of the pasted text, so the cursor
                        ' ends up after the block and the pasted text is not left selected.
                        Selection.Start = Selection.End
                        SrcDoc.Close(SaveChanges:=Word.WdSaveOptions.wdDoNotSaveChanges)
                        ' The references are cleared after the normal close so the Finally block
                        ' does not close or quit them a second time.
                        SrcDoc = Nothing
                        SrcApp.Quit()
                        SrcApp = Nothing
                    End If
                End If

            End If
        Catch ex As Exception
            DRARODOR.WriteLog("RibbonEdit.CmdInsertTextBlock_Click Fehler: " & ex.Message, 312)
            MsgBox(ex.Message)
        Finally
            ' If anything above threw, the source document and the second Word instance are still
            ' closed here, so no hidden Word process stays open.
            If SrcDoc IsNot Nothing Then
                SrcDoc.Close(SaveChanges:=Word.WdSaveOptions.wdDoNotSaveChanges)
                SrcDoc = Nothing
            End If
            If SrcApp IsNot Nothing Then
                SrcApp.Quit()
                SrcApp = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the file_path attribute of the first text_block element that has one, or "" if there
    ''' is none. It also returns "" when reading fails, and that error is only logged.
    ''' </summary>
    Private Function ReadBoilerPlateFilePathFromXml(ByVal BoilerPlateSrcFilePath As String) As String
        Dim ErgStr As String = ""
        Dim reader As XmlTextReader = Nothing
        Try
            reader = New _
            XmlTextReader(BoilerPlateSrcFilePath)
            reader.XmlResolver = Nothing
            While (reader.Read())
                ' get node type
                Select Case reader.NodeType
                    Case XmlNodeType.Element
                        Select Case reader.Name
                            Case "text_block"
                                If (reader.AttributeCount > 0) Then
                                    If reader.MoveToAttribute("file_path") Then
                                        ErgStr = reader.Value
                                        Exit While 'Beim ersten File_Path aufhören
                                    End If
                                End If
                        End Select
                End Select
            End While
            reader.Close()
        Catch ex As Exception
            ' Fehler
            DRARODOR.WriteLog("RibbonEdit.ReadBoilerPlateFilePathFromXml Fehler: " & ex.Message, 360)
            If reader IsNot Nothing Then reader.Close()
        End Try
        Return ErgStr
    End Function

    Private Sub CmdAbout_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdAbout.Click
        Dim frmHD As New FrmInfo
        frmHD.ShowDialog()
    End Sub

    ''' <summary>
    ''' Labels are set from the resources only when the installation is complete; otherwise the
    ''' ribbon keeps the labels it was designed with.
    ''' </summary>
    Private Sub SetCaptions()
        If DRARODOR.InstallationComplete Then
            TabDRARODOR.Label = DRARODOR.ShowName
            GroupInquiry.Label = DRARODOR.GetResourceString("ui.ribbon.inquiry")
            CmdSelectSupplier.Label = DRARODOR.GetResourceString("ui.ribbon.selectSupplier")
            CmdSelectSupplier.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.selectSupplier.toolTip")
            CmdSendInquiry.Label = DRARODOR.GetResourceString("ui.ribbon.sendInquiry")
            CmdSendInquiry.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.sendInquiry.toolTip")
            GroupNewsletter.Label = DRARODOR.GetResourceString("ui.ribbon.newsletter")
            CmdSendNewsletter.Label = DRARODOR.GetResourceString("ui.ribbon.sendNewsletter")
            CmdSendNewsletter.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.sendNewsletter.toolTip")

            GroupInsert.Label = DRARODOR.GetResourceString("ui.ribbon.insert")
            CmdInsertSalutation.Label = DRARODOR.GetResourceString("ui.ribbon.insert.salutation")
            CmdInsertSalutation.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.insert.salutation.toolTip")

            GroupBoilerPlateTexts.Label = DRARODOR.GetResourceString("ui.ribbon.boilerPlateTexts")
            CmdInsertTextBlock.Label = DRARODOR.GetResourceString("ui.ribbon.boilerPlateTextInsert")
            CmdInsertTextBlock.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.boilerPlateTextInsert.toolTip")
            CmdImportTextBlocks.Label = DRARODOR.GetResourceString("ui.ribbon.boilerPlateTextsImport")
            CmdImportTextBlocks.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.boilerPlateTextsImport.toolTip")

            GroupOpen.Label = DRARODOR.GetResourceString("ui.ribbon.openFolder")
            CmdFolderOpenCustomer.Label = DRARODOR.GetResourceString("ui.ribbon.openFolderCustomer")
            CmdFolderOpenCustomer.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.openFolderCustomer.toolTip")
            CmdFolderOpenSupplier.Label = DRARODOR.GetResourceString("ui.ribbon.openFolderSupplier")
            CmdFolderOpenSupplier.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.openFolderSupplier.toolTip")
            CmdFolderOpenOrder.Label = DRARODOR.GetResourceString("ui.ribbon.openFolderOrder")
            CmdFolderOpenOrder.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.openFolderOrder.toolTip")

            GroupHelp.Label = DRARODOR.GetResourceString("ui.ribbon.help")
            CmdAbout.Label = DRARODOR.GetResourceString("ui.ribbon.about")
            CmdAbout.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.about.toolTip")

            GroupInfo.Label = DRARODOR.GetResourceString("ui.ribbon.group.info")
            ' Shows the local path, the add-in version and the last write time of the add-in DLL
            ' in DRARODOR.AppPath.
            LblVersion.Label = DRARODOR.LocalPath & vbCrLf & vbCrLf & DRARODOR.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString & vbCrLf & System.IO.File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString
        End If
    End Sub

    ''' <summary>
    ''' The inquiry, newsletter and insert groups follow DRARODOR's permission flags whatever
    ''' EnableState is, while only the text block and folder groups follow EnableState. The help
    ''' group is always shown.
    ''' </summary>
    Private Sub EnableGroups(ByVal EnableState As Boolean)
        GroupInquiry.Visible = DRARODOR.InquiryAllowed
        GroupNewsletter.Visible = DRARODOR.NewsletterAllowed
        GroupInsert.Visible = DRARODOR.AddInAllowed
        GroupBoilerPlateTexts.Visible = EnableState
        GroupOpen.Visible = EnableState
        GroupHelp.Visible = True
    End Sub

    ''' <summary>
    ''' The timer is stopped while it works and started again only if DRARODOR is still not
    ''' initialized, so it keeps polling until initialization succeeds. Initialize is not started
    ''' again while a run is still in progress.
    ''' </summary>
    Private Sub TmInitialize_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmInitialize.Tick
        TmInitialize.Enabled = False
        If Not DRARODOR.IsInitalized And Not DRARODOR.InitalizeRunning Then
            DRARODOR.Initialize()
        End If
        If DRARODOR.IsInitalized Then
            SetCaptions()
            ' The tab's visibility is set only here, so it changes only when initialization
            ' finished after the ribbon loaded.
            TabDRARODOR.Visible = DRARODOR.AddInAllowed
            EnableGroups(DRARODOR.InstallationComplete)
        Else
            TmInitialize.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Lets the messenger export text blocks to an XML file, stores each block as a Quick Part
    ''' through ImportTextBlock, and then shows how many were imported and how many failed.
    ''' </summary>
    Private Sub CmdImportTextBlocks_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdImportTextBlocks.Click
        Me.m_okCount = 0
        Me.m_errorCount = 0
        If MsgBox(DRARODOR.GetResourceString("ui.message.boilerplates.import.info") & vbCrLf & vbCrLf & DRARODOR.GetResourceString("ui.message.boilerplates.import.askdo"), MsgBoxStyle.Question + MsgBoxStyle.YesNo) = vbYes Then
            If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_AddBoilerPlateText, False) Then
                Me.ShowProgressBar(DRARODOR.GetResourceString("ui.progress.boilerplates.import.header"), DRARODOR.GetResourceString("ui.progress.boilerplates.import.subheader"), 0, "", "", ProgressBarShowTypes.pbstDummy)
                Try
                    Dim SrcBPDocPath As String
                    SrcBPDocPath = DRARODOR.LocalTempPath & "\DRARODORAddInTextBlocksImport.xml"
                    If IO.File.Exists(SrcBPDocPath) Then
                        IO.File.Delete(SrcBPDocPath)
                    End If

                    'Start Selection Dialogue aus DRARODORMessenger
                    DRARODOR.StartDRARODORMessenger("/import_text_blocks", "", True)
                    ' No import file means the messenger exported nothing; the summary then shows
                    ' only its opening text.
                    If IO.File.Exists(SrcBPDocPath) Then
                        'Filepath aus Textdatei lesen
                        Dim TextBlockDataList As List(Of TextBlockData)
                        Dim TextBlockData As TextBlockData
                        TextBlockDataList = ReadTextBlocksFromXml(SrcBPDocPath)
                        InitProgressHandling(DRARODOR.GetResourceString("ui.progress.boilerplates.import.subheader"), DRARODOR.GetResourceString("ui.progress.boilerplates.import.mask.count"), DRARODOR.GetResourceString("ui.progress.boilerplates.import.mask.speed"), TextBlockDataList.Count, 0)
                        For Each TextBlockData In TextBlockDataList
                            If ProgressMustExit() Then Exit For
                            ' Progress is counted before each import and shown as a rate per
                            ' minute, because each import opens and inserts a Word file.
                            IncrementProgress(1, "m")
                            ImportTextBlock(TextBlockData)
                        Next
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

                ' Fertig
                Dim DoneMsg As String = DRARODOR.GetResourceString("ui.massage.boilerplates.import.done.start")
                DoneMsg &= vbCrLf & vbCrLf
                If m_okCount = 1 Then
                    DoneMsg &= vbCrLf
                    DoneMsg &= DRARODOR.GetResourceString("ui.massage.boilerplates.import.done.imported.one")
                ElseIf m_okCount > 1 Then
                    DoneMsg &= vbCrLf
                    DoneMsg &= String.Format(DRARODOR.GetResourceString("ui.massage.boilerplates.import.done.imported.multi"), m_okCount)
                End If
                If m_errorCount = 1 Then
                    DoneMsg &= vbCrLf
                    DoneMsg &= DRARODOR.GetResourceString("ui.massage.boilerplates.import.done.notimported.one")
                ElseIf m_errorCount > 1 Then
                    DoneMsg &= vbCrLf
                    DoneMsg &= String.Format(DRARODOR.GetResourceString("ui.massage.boilerplates.import.done.notimported.multi"), m_errorCount)
                End If
                HideProgressBar()
                MsgBox(DoneMsg, MsgBoxStyle.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the XML as a stream. Each text_block start element begins a new entry and stores the
    ''' previous one if DataComplete is True. Text nodes go to the field named after the last
    ''' element that opened.
    ''' </summary>
    Private Function ReadTextBlocksFromXml(ByVal BoilerPlatesSrcFilePath As String) As List(Of TextBlockData)
        Dim ErgList As New List(Of TextBlockData)
        Dim CurrentElement As String = ""
        Dim TextBlockData As TextBlockData = Nothing
        Dim reader As XmlTextReader = Nothing
        Try
            If IO.File.Exists(BoilerPlatesSrcFilePath) Then
                reader = New XmlTextReader(BoilerPlatesSrcFilePath)
                reader.XmlResolver = Nothing
                While (reader.Read())
                    ' Node type
                    Select Case reader.NodeType
                        Case XmlNodeType.Element
                            CurrentElement = reader.Name
                            Select Case reader.Name
                                Case "text_block"
                                    ' The entry before this one is stored only now, because the
                                    ' reader has no separate end-of-block handling.
                                    If Not IsNothing(TextBlockData) Then
                                        If TextBlockData.DataComplete Then
                                            ErgList.Add(TextBlockData)
                                        End If
                                    End If
                                    TextBlockData = New TextBlockData
                            End Select
                        ' Text that comes before the first text_block has no entry to go to and is
                        ' ignored.
                        Case XmlNodeType.Text
                            Select Case CurrentElement
                                Case "letter_no"
                                    If Not IsNothing(TextBlockData) Then
                                        TextBlockData.LetterNo = reader.Value
                                    End If
                                Case "letter_text_block_position"
                                    If Not IsNothing(TextBlockData) Then
                                        TextBlockData.LetterTextBlockPosition = reader.Value
                                    End If
                                Case "name_of_letter"
                                    If Not IsNothing(TextBlockData) Then
                                        TextBlockData.NameOfLetter = reader.Value
                                    End If
                                Case "letter_name"
                                    If Not IsNothing(TextBlockData) Then
                                        TextBlockData.LetterName = reader.Value
                                    End If
                                Case "letter_path"
                                    If Not IsNothing(TextBlockData) Then
                                        TextBlockData.LetterPath = reader.Value
                                    End If
                                Case "letter_name_doc"
                                    If Not IsNothing(TextBlockData) Then
                                        TextBlockData.LetterNameDoc = reader.Value
                                    End If
                                Case "customer_name1"
                                    If Not IsNothing(TextBlockData) Then
                                        TextBlockData.CustomerName1 = reader.Value
                                    End If
                            End Select
                    End Select
                End While
                ' The last block has no following text_block, so it is checked and stored here
                ' after the loop.
                If Not IsNothing(TextBlockData) Then
                    If TextBlockData.DataComplete Then
                        ErgList.Add(TextBlockData)
                    End If
                End If
                reader.Close()
            End If
        Catch ex As Exception
            ' Fehler
            If reader IsNot Nothing Then reader.Close()
            ' On a read error the blocks already stored are still returned, while the block being
            ' read at that moment is lost.
            MsgBox("RibbonEdit.ReadTextBlocksFromXml Fehler: " & ex.Message)
        End Try
        Return ErgList
    End Function

    ''' <summary>
    ''' Stores one text block as a Quick Part in the mail's attached template. It inserts the
    ''' block's file at the cursor and uses the inserted range as the Quick Part's content. The
    ''' Finally block then deletes that text from the mail again.
    ''' </summary>
    Private Sub ImportTextBlock(ByVal tb As TextBlockData)
        Dim Inspector As Outlook.Inspector
        Dim SrcBpName As String
        Dim DocDoc As Word.Document
        Dim DocApp As Word.Application
        Dim TmplDoc As Word.Template
        Dim Selection As Word.Selection = Nothing
        Dim idx As Int32
        Dim startPos As Int32
        Try
            If IO.File.Exists(tb.DocFilePath) Then
                DRARODOR.WriteLog("RibbonEdit.ImportTextBlock: (" & tb.Name & ")", 350)
                SrcBpName = tb.Name
                ' Names are cut to at most 32 characters, at the last space among the first 33
                ' when there is one. For a 40-character name with a space at position 30, the
                ' first 29 characters are kept. Without a space the name is simply cut to 32.
                idx = InStrRev(SrcBpName, " ", 33)
                If idx >= 2 Then
                    SrcBpName = Left(SrcBpName, idx - 1)
                End If
                SrcBpName = Left(SrcBpName, 32)
                DRARODOR.WriteLog("RibbonEdit.ImportTextBlock: (" & SrcBpName & ")", 354)

                ' Zieldokument bestimmen
                Inspector = Globals.ThisAddIn.Application.ActiveInspector
                DocDoc = Inspector.WordEditor
                DocApp = DocDoc.Application
                Selection = DocApp.Selection
                ' The selection is collapsed to its end so the file is inserted without replacing
                ' selected text. The start position is saved to select the inserted content
                ' afterwards.
                Selection.Start = Selection.End
                startPos = Selection.Start
                Selection.InsertFile(tb.DocFilePath, Attachment:=False)
                Selection.Start = startPos

                TmplDoc = DocDoc.AttachedTemplate

                Dim SelRange As Word.Range = Selection.Range

                ' The inserted range is stored as a Quick Part in category "DRARODOR" in the mail's
                ' attached template.
                TmplDoc.BuildingBlockEntries.Add(SrcBpName, Word.WdBuildingBlockTypes.wdTypeQuickParts, "DRARODOR", SelRange, Word.WdDocPartInsertOptions.wdInsertContent)
                DRARODOR.WriteLog("RibbonEdit.ImportTextBlock: Importiert (" & SrcBpName & ")", 373)
                ' A missing block file counts as neither imported nor failed, so the summary can
                ' total fewer than the number of blocks.
                Me.m_okCount += 1
            End If
        Catch ex As Exception
            DRARODOR.WriteLog("RibbonEdit.ImportTextBlock: " & tb.Name & "; Fehler: " & ex.Message, 349)
            Me.m_errorCount += 1
        Finally
            ' Empties whatever the selection covers at this point, which after a successful insert
            ' is the inserted block, so the mail body is left without it.
            If Not Selection Is Nothing Then
                Selection.Text = ""
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each call creates a new progress form. DoEvents lets it paint before the slow work that
    ''' follows.
    ''' </summary>
    Private Sub ShowProgressBar(ByVal mainAction As String, ByVal subAction As String, ByVal valueMax As Int32, ByVal countMask As String, ByVal speedMask As String, ByVal showType As ProgressBarShowTypes)
        Me.m_frmProgress = New FrmProgress
        Me.m_frmProgress.Init(mainAction, subAction, valueMax, countMask, speedMask, showType)
        Application.DoEvents()
    End Sub

    Private Sub HideProgressBar()
        Me.m_frmProgress.StopAction()
        Me.m_frmProgress = Nothing
    End Sub

    ''' <summary>
    ''' Starts a new counting phase on the current form: the count, the display count and the speed
    ''' are reset and the timing window starts now. The form is switched to step mode with the new
    ''' maximum.
    ''' </summary>
    Protected Sub InitProgressHandling(ByVal actionDescription As String, ByVal countMask As String, ByVal speedMask As String, ByVal maxCount As Int32, ByVal dataDone As Int32)
        Me.m_actionDescription = actionDescription
        Me.m_countMask = countMask
        Me.m_speedMask = speedMask
        Me.m_maxCount = maxCount
        Me.m_dataDone = dataDone
        Me.m_dataDoneShown = dataDone
        Me.m_currentSpeed = 0
        Me.m_timeStepStart = Now
        Me.m_alpha = 0.5
        Me.m_frmProgress.ReInit(Me.m_actionDescription, Me.m_maxCount, Me.m_dataDone, countMask, speedMask, ProgressBarShowTypes.pbstStep)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Counts every call but updates the shown values and speed at most once per second. The speed
    ''' is half the old speed plus half the new rate. After 2 s with 10 items and TimeBase "s" it is
    ''' 0.5*0 + 0.5*5 = 2.5, and 6 more items in the next second give 0.5*2.5 + 0.5*6 = 4.25. Any
    ''' TimeBase other than "s" measures per minute.
    ''' </summary>
    Protected Sub IncrementProgress(ByVal incVal As Int32, Optional ByVal TimeBase As String = "m")
        Me.m_dataDone += incVal
        Dim TSpan As TimeSpan
        TSpan = Now.Subtract(Me.m_timeStepStart)
        If TSpan.TotalSeconds >= 1 Then
            Me.m_timeStepStart = Now
            If TimeBase = "m" Then
                Me.m_currentSpeed = Me.m_alpha * Me.m_currentSpeed + (1 - m_alpha) * ((Me.m_dataDone - Me.m_dataDoneShown) / TSpan.TotalMinutes)
            ElseIf TimeBase = "s" Then
                Me.m_currentSpeed = Me.m_alpha * Me.m_currentSpeed + (1 - m_alpha) * ((Me.m_dataDone - Me.m_dataDoneShown) / TSpan.TotalSeconds)
            Else
                Me.m_currentSpeed = Me.m_alpha * Me.m_currentSpeed + (1 - m_alpha) * ((Me.m_dataDone - Me.m_dataDoneShown) / TSpan.TotalMinutes)
            End If
            Me.m_dataDoneShown = Me.m_dataDone
            Me.m_frmProgress.UpdateValues(Me.m_dataDoneShown, Me.m_maxCount, Me.m_currentSpeed)
        End If
        ' BringToFront and DoEvents run on every call, so the form stays on top and a cancel click
        ' is handled and shows up in ProgressMustExit.
        Me.m_frmProgress.BringToFront()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Reads the cancel flag of the current progress form, so it works only while a bar is shown.
    ''' </summary>
    Private Function ProgressMustExit() As Boolean
        Return Me.m_frmProgress.MustExit
    End Function

    Private Sub CmdInsertSalutation_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdInsertSalutation.Click
        DoInsertSalutation()
    End Sub

    ''' <summary>
    ''' Sends all recipient addresses of the open mail to the messenger and reads the salutations it
    ''' writes back. The chosen salutation is written at the cursor of the mail editor.
    ''' </summary>
    Private Sub DoInsertSalutation()
        Dim Inspector As Outlook.Inspector
        If DRARODOR.AddInAllowed Then
            Inspector = Globals.ThisAddIn.Application.ActiveInspector
            ' Is current item a valid mailitem
            If Inspector.CurrentItem IsNot Nothing Then
                If TypeOf Inspector.CurrentItem Is Outlook.MailItem Then
                    Dim olMailItem As Outlook.MailItem = CType(Inspector.CurrentItem, Outlook.MailItem)
                    Dim ptrRecipient As Int64 = 0
                    Dim EMailHelper As New COAEmailAddressHelper
                    Dim RecList As Collection = EMailHelper.GetRecipientAddresses(olMailItem, ptrRecipient)
                    Dim RecData As COAMailAddressData
                    Dim EmailList As String = ""
                    For Each RecData In RecList
                        If Not String.IsNullOrWhiteSpace(EmailList) Then
                            EmailList &= ";"
                        End If
                        EmailList &= RecData.Address
                    Next
                    If String.IsNullOrWhiteSpace(EmailList) Then
                        MsgBox("Bitte zunächst Empfänger-E-Mail-Adresse eintragen")
                        Exit Sub
                    End If


                    Dim salutationsFilePath As String = DRARODOR.LocalTempPath & "\DRARODORAddInSalutations.xml"
                    If System.IO.File.Exists(salutationsFilePath) Then
                        IO.File.Delete(salutationsFilePath)
                    End If
                    Dim cmdLine As String
                    cmdLine = "/emailList:" & EmailList
                    DRARODOR.StartDRARODORMessenger("/ask_salutations", cmdLine, True)
                    ' No result file means the messenger found no matching data, and the user is
                    ' told so.
                    If IO.File.Exists(salutationsFilePath) Then
                        Dim Salutations As List(Of String)
                        Dim selectSalutation As String
                        Salutations = ReadSalutationsFromXml(salutationsFilePath)
                        selectSalutation = AskSalutationFromUser(Salutations)
                        If Not String.IsNullOrWhiteSpace(selectSalutation) Then
                            Dim DocDoc As Word.Document
                            Dim DocApp As Word.Application
                            Dim Selection As Word.Selection
                            DocDoc = Inspector.WordEditor
                            DocApp = DocDoc.Application
                            Selection = DocApp.Selection
                            ' Setting the text replaces any selected text, and collapsing the
                            ' selection puts the cursor after the inserted salutation.
                            Selection.Text = selectSalutation
                            Selection.Start = Selection.End
                        End If
                    Else
                        MsgBox("Keine passenden Daten gefunden")
                        Exit Sub
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the text of every element named salutation, in any case, in file order with
    ''' duplicates kept. If reading fails, the error is logged and the salutations read so far are
    ''' returned.
    ''' </summary>
    Private Function ReadSalutationsFromXml(ByVal SalutationFilePath As String) As List(Of String)
        Dim ErgList As New List(Of String)
        Dim CurrentElement As String
        CurrentElement = ""
        Dim reader As XmlTextReader = Nothing
        Try
            reader = New _
            XmlTextReader(SalutationFilePath)
            reader.XmlResolver = Nothing
            While (reader.Read())
                ' Node type
                Select Case reader.NodeType
                    Case XmlNodeType.Element
                        CurrentElement = reader.Name
                    Case XmlNodeType.Text
                        Select Case UCase(CurrentElement)
                            Case UCase("salutation")
                                ErgList.Add(reader.Value)
                        End Select
                End Select
            End While
            reader.Close()
        Catch ex As Exception
            ' Fehler
            DRARODOR.WriteLog("RibbonEdit.ReadSalutationFromXml Fehler: " & ex.Message, 370)
            If reader IsNot Nothing Then reader.Close()
        End Try
        Return ErgList
    End Function

    ''' <summary>
    ''' Returns the salutation chosen in the dialog, or "" when the dialog is closed with anything
    ''' other than OK.
    ''' </summary>
    Private Function AskSalutationFromUser(ByVal salutations As List(Of String)) As String
        Dim ErgStr As String = ""
        Dim frmSalutation As New FrmAskSalutation
        frmSalutation.Salutations = salutations
        frmSalutation.ShowDialog()
        If frmSalutation.DialogResult = Windows.Forms.DialogResult.OK Then
            ErgStr = frmSalutation.SelectedSalutation
        End If
        Return ErgStr
    End Function

    ''' <summary>
    ''' Passes only the first recipient address to the messenger to open the customer folder. Unlike
    ''' the handlers that read a result file afterwards, it passes False as the third argument.
    ''' </summary>
    Private Sub CmdFolderOpenCustomer_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdFolderOpenCustomer.Click
        If DRARODOR.AddInAllowed Then
            Dim Inspector As Outlook.Inspector
            Inspector = Globals.ThisAddIn.Application.ActiveInspector
            ' Is current item a valid mailitem
            If Inspector.CurrentItem IsNot Nothing Then
                If TypeOf Inspector.CurrentItem Is Outlook.MailItem Then
                    Dim olMailItem As Outlook.MailItem = CType(Inspector.CurrentItem, Outlook.MailItem)
                    Dim ptrRecipient As Int64 = 0
                    Dim EMailHelper As New COAEmailAddressHelper
                    Dim RecList As Collection = EMailHelper.GetRecipientAddresses(olMailItem, ptrRecipient)
                    Dim RecData As COAMailAddressData
                    Dim EmailAddress As String = ""
                    For Each RecData In RecList
                        EmailAddress = RecData.Address
                        Exit For
                    Next
                    If String.IsNullOrWhiteSpace(EmailAddress) Then
                        MsgBox("Bitte zunächst Empfänger-E-Mail-Adresse eintragen")
                        Exit Sub
                    End If
                    DRARODOR.WriteLog("RibbonEdit.CmdFolderOpenCustomer_Click E-Mail-Adresses: " & EmailAddress, 102)
                    Dim cmdLine As String
                    cmdLine = "/emailList:" & EmailAddress
                    DRARODOR.StartDRARODORMessenger("/open_folder_customer", cmdLine, False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like the customer folder command but asks the messenger for the supplier folder of the
    ''' first recipient address.
    ''' </summary>
    Private Sub CmdFolderOpenSupplier_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdFolderOpenSupplier.Click
        If DRARODOR.AddInAllowed Then
            Dim Inspector As Outlook.Inspector
            Inspector = Globals.ThisAddIn.Application.ActiveInspector
            ' Is current item a valid mailitem
            If Inspector.CurrentItem IsNot Nothing Then
                If TypeOf Inspector.CurrentItem Is Outlook.MailItem Then
                    Dim olMailItem As Outlook.MailItem = CType(Inspector.CurrentItem, Outlook.MailItem)
                    Dim ptrRecipient As Int64 = 0
                    Dim EMailHelper As New COAEmailAddressHelper
                    Dim RecList As Collection = EMailHelper.GetRecipientAddresses(olMailItem, ptrRecipient)
                    Dim RecData As COAMailAddressData
                    Dim EmailAddress As String = ""
                    For Each RecData In RecList
                        EmailAddress = RecData.Address
                        Exit For
                    Next
                    If String.IsNullOrWhiteSpace(EmailAddress) Then
                        MsgBox("Bitte zunächst Empfänger-E-Mail-Adresse eintragen")
                        Exit Sub
                    End If
                    DRARODOR.WriteLog("RibbonEdit.CmdFolderOpenSupplier_Click E-Mail-Adresses: " & EmailAddress, 102)
                    Dim cmdLine As String
                    cmdLine = "/emailList:" & EmailAddress
                    DRARODOR.StartDRARODORMessenger("/open_folder_supplier", cmdLine, False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the mail's data to a file through DRARODOR and passes that file's path to the
    ''' messenger. The path is in quotes so that spaces in it stay part of a single argument.
    ''' </summary>
    Private Sub CmdFolderOpenOrder_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdFolderOpenOrder.Click
        If DRARODOR.AddInAllowed Then
            Dim Inspector As Outlook.Inspector
            Inspector = Globals.ThisAddIn.Application.ActiveInspector
            ' Is current item a valid mailitem
            If Inspector.CurrentItem IsNot Nothing Then
                If TypeOf Inspector.CurrentItem Is Outlook.MailItem Then
                    Dim olMailItem As Outlook.MailItem = CType(Inspector.CurrentItem, Outlook.MailItem)
                    Dim MailDetailsFilePath As String
                    MailDetailsFilePath = DRARODOR.WriteEmailDataForOpenOrderFolder(olMailItem)
                    ' If no data file was written, the messenger is not started and no message is
                    ' shown.
                    If IO.File.Exists(MailDetailsFilePath) Then
                        DRARODOR.StartDRARODORMessenger("/open_folder_order", "/email_data:""" + MailDetailsFilePath + """", False)
                    End If
                End If
            End If
        End If
    End Sub

End Class
End Namespace
