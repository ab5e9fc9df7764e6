' Reads newsletter recipients from the first worksheet of an Excel workbook the user picks, then
' sends one copy of the mail item open in the active Outlook inspector to each of them. The header
' row is looked for first in row 8 and then in row 1, and only counts if it has an "eMail" column.
' Each data row with a usable address becomes a COARecipientData in m_CustomerRecipients, carrying
' every headed cell of its row. The sending loop replaces $Anrede$ and each $Header$ placeholder
' in the body and subject of its copy, and collects failed recipients in m_ErrorRecipients.
' GetExcelColStr turns column numbers into the letters used to address cells, and IsValidEmail
' filters the address column.
Imports System.Windows.Forms

Imports Microsoft.Office.Interop

Imports DRARODOR.UI.WindowsFormsElements.MSGBox
Imports DRARODOR.UI.WindowsFormsElements.ProgressBar
Imports DRARODOR.UI.WindowsFormsElements.WaitCursor

Imports DRARODOR.UI.Globals

Namespace WelleRex
  Partial Public Class COAUserElements

#Region "DoNewsletter"

    ''' <summary>
    ''' Runs the whole flow: availability check, info dialog, file choice, reading recipients, user
    ''' confirmation, preparing the template, and sending. Declining any dialog, cancelling the
    ''' progress bar or a reading problem ends it early without sending. The chosen file path stays
    ''' in m_CustNewletterReciversFilePath for the next call.
    ''' </summary>
    Private Sub DoSendNewsletter()

      ' Set when reading is cancelled, the file is missing or no header row is found, so the
      ' sending phase is skipped.
      Dim CancelUserProceed As Boolean = False
      Dim HeaderFound As Boolean = False

      ' First data row. It is 9 for a header in row 8 and is changed to 2 when the header is found
      ' in row 1.
      Dim RowBegin As Long = 9
      ' Column letters of the known headers. An empty string means the column is absent. Only
      ' ColEMail is required.
      Dim ColName As String = ""
      Dim ColSalutation As String = ""
      Dim ColAddress As String = ""
      Dim ColEMail As String = ""

      Dim RecipientData As COARecipientData
      Dim CRHData As RecipientHeaderData
      ' Collects each non-empty header cell text found while scanning, with its column letter.
      ' Every entry is later read for each data row and offered as a $Header$ placeholder.
      Dim RecipientHeaders As New Collection

      DRARODORGlob.WriteLog("COAUserElements.DoSendNewsletter", 107)

      ' New collections on every call, so recipients and errors from an earlier run never carry
      ' over.
      m_CustomerRecipients = New Collection
      m_ErrorRecipients = New Collection

      If DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_SendNewsletter, True) Then
        Dim frmNN As New FrmNewsletterInfo

        frmNN.ShowDialog()
        ' A ReturnValue below 1 ends the method without doing anything else.
        If frmNN.ReturnValue >= 1 Then
          Dim fileDialog As New OpenFileDialog

          fileDialog.Filter = DRARODORGlob.GetResourceString("ui.newsletter.filterExcel")
          fileDialog.CheckFileExists = True
          fileDialog.Title = DRARODORGlob.GetResourceString("ui.message.newsletter.fileOpen.header")
          ' Reopens the dialog at the last used file. The first time, it starts in the
          ' application's local path.
          If String.IsNullOrEmpty(m_CustNewletterReciversFilePath) Then
            fileDialog.InitialDirectory = DRARODORGlob.DrarodorApp.DrarodorLocalPath
          Else
            fileDialog.InitialDirectory = IO.Path.GetDirectoryName(m_CustNewletterReciversFilePath)
            fileDialog.FileName = IO.Path.GetFileName(m_CustNewletterReciversFilePath)
          End If

          If fileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            m_CustNewletterReciversFilePath = fileDialog.FileName

            Dim CustomerData As Collection
            Dim FoundData As NewsletterCustomerData

            If IO.File.Exists(m_CustNewletterReciversFilePath) Then
              ShowProgressBar(DRARODORGlob.GetResourceString("ui.message.newsletter.progress.header"),
                              DRARODORGlob.GetResourceString("ui.message.newsletter.readRecipients.progress.subHeader"), 0, "", "",
                              ProgressBarShowTypes.pbstDummy)

              ' Each COM object is kept in its own variable so the Finally block can release it
              ' explicitly.
              Dim excelApp As New Excel.Application
              Dim excelBooks As Excel.Workbooks = excelApp.Workbooks
              Dim excelSheet As Excel.Workbook = Nothing
              Dim excelWorksheets As Excel.Sheets = Nothing
              Dim excelWorksheet As Excel.Worksheet = Nothing
              Dim excelRange As Excel.Range = Nothing
              Dim excelRows As Excel.Range = Nothing
              Dim excelColumns As Excel.Range
              Dim ColHeader As String
              Dim colIndexStr As String
              Dim cellRange As Excel.Range

              ' A workbook that cannot be opened or read still closes Excel and hides the
              ' progress bar in the Finally below; the error goes on to the caller.
              Try
              excelSheet = excelBooks.Open(m_CustNewletterReciversFilePath)
              excelWorksheets = excelSheet.Worksheets
              excelWorksheet = CType(excelWorksheets(1), Excel.Worksheet)
              excelRange = excelWorksheet.UsedRange
              excelRows = excelRange.Rows

              ' Row 8 is tried only when the used range has more than 8 rows. The used range's row
              ' count also serves as the last row number read.
              If excelRows.Count > 8 Then
                excelColumns = excelRange.Columns
                ' Walks as many columns as the used range has, addressing them from "A" onward,
                ' e.g. ColIndex 3 reads cell "C8".
                For ColIndex As Integer = 1 To excelColumns.Count
                  colIndexStr = GetExcelColStr(ColIndex)
                  cellRange = excelWorksheet.Range(colIndexStr & "8")
                  ColHeader = CStr(cellRange.Value2)
                  If Runtime.InteropServices.Marshal.IsComObject(cellRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(cellRange)
                  If Not String.IsNullOrEmpty(ColHeader) Then
                    ' Comparing upper-cased text makes the header match case-insensitive. Every
                    ' non-empty header is also recorded below, whether or not it matched.
                    Select Case ColHeader.ToUpper
                      Case "Name1".ToUpper
                        ColName = colIndexStr
                      Case "AnredeBrief".ToUpper
                        ColSalutation = colIndexStr
                      Case "Adressfeld".ToUpper
                        ColAddress = colIndexStr
                      Case "eMail".ToUpper
                        ColEMail = colIndexStr
                    End Select
                    CRHData = New RecipientHeaderData
                    CRHData.ColumnHeader = ColHeader
                    CRHData.ColumnIndex = colIndexStr
                    RecipientHeaders.Add(CRHData)
                  End If
                Next
                If Runtime.InteropServices.Marshal.IsComObject(excelColumns) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelColumns)
                ' The row 8 layout is accepted only when an eMail column was found. Other matches
                ' alone do not count.
                If Not String.IsNullOrEmpty(ColEMail) Then
                  RowBegin = 9
                  HeaderFound = True
                End If
              End If

              ' Fallback to a header in row 1. The column letters from the row 8 attempt are
              ' cleared first so they cannot mix with this layout.
              If excelRows.Count > 1 And Not HeaderFound Then  'Versuch mit 2 zeiligem Header 
                ColName = ""
                ColSalutation = ""
                ColAddress = ""
                ColEMail = ""
                excelColumns = excelRange.Columns
                For ColIndex As Integer = 1 To excelColumns.Count
                  colIndexStr = GetExcelColStr(ColIndex)
                  cellRange = excelWorksheet.Range(colIndexStr & "1")
                  ColHeader = CStr(cellRange.Value2)
                  If Runtime.InteropServices.Marshal.IsComObject(cellRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(cellRange)
                  If Not String.IsNullOrEmpty(ColHeader) Then
                    Select Case ColHeader.ToUpper
                      Case "Name1".ToUpper
                        ColName = colIndexStr
                      Case "AnredeBrief".ToUpper
                        ColSalutation = colIndexStr
                      Case "Adressfeld".ToUpper
                        ColAddress = colIndexStr
                      Case "eMail".ToUpper
                        ColEMail = colIndexStr
                    End Select
                    CRHData = New RecipientHeaderData
                    CRHData.ColumnHeader = ColHeader
                    CRHData.ColumnIndex = colIndexStr
                    RecipientHeaders.Add(CRHData)
                  End If
                Next
                If Runtime.InteropServices.Marshal.IsComObject(excelColumns) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelColumns)
                If Not String.IsNullOrEmpty(ColEMail) Then
                  ' With the header in row 1, data starts directly below it.
                  RowBegin = 2
                  HeaderFound = True
                End If

              End If

              If HeaderFound Then

                ' The total is the number of data rows, e.g. 20 used rows with the header in row 8
                ' gives 20 - 9 + 1 = 12 rows, 9 to 20.
                InitProgressHandling(DRARODORGlob.GetResourceString("ui.message.newsletter.readRecipients.progress.subHeader"),
                                     DRARODORGlob.GetResourceString("ui.message.newsletter.readRecipients.progress.countMask"),
                                     DRARODORGlob.GetResourceString("ui.message.newsletter.readRecipients.progress.speedMask"),
                                     excelRows.Count - RowBegin + 1, 0)

                Dim Name1 As String
                Dim ColAnredeBrief As String
                Dim Adressfeld As String
                Dim eMail As String

                Dim iRowIdx As Long

                Dim invalidMailCount As Long = 0

                ' A shared setting on COARecipientData: when global option 1116 is active, no
                ' comma is added after the salutation.
                COARecipientData.AddCommaAfterSalutation = Not DRARODORGlob.DrarodorApp.CheckGlobalActive(1116)

                ' Cancelling here sets CancelUserProceed, so nothing is sent even though some
                ' recipients were already collected.
                For iRowIdx = RowBegin To excelRows.Count
                  If ProgressMustExit() Then
                    CancelUserProceed = True
                    Exit For
                  End If
                  Name1 = ""
                  ' The resource default is kept only when there is no AnredeBrief column. An
                  ' empty cell in an existing column ends up as "" at the IIf below.
                  ColAnredeBrief = DRARODORGlob.GetResourceString("ui.newsletter.salutationDefault")
                  Adressfeld = ""

                  ' Header Column Index Int => Import File Data Indext
                  'NewsletterCustomerData

                  If Not String.IsNullOrEmpty(ColName) Then
                    cellRange = excelWorksheet.Range(ColName & iRowIdx.ToString)
                    Name1 = CStr(cellRange.Value2)
                    If Runtime.InteropServices.Marshal.IsComObject(cellRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(cellRange)
                  End If

                  If Not String.IsNullOrEmpty(ColSalutation) Then
                    cellRange = excelWorksheet.Range(ColSalutation & iRowIdx.ToString)
                    ColAnredeBrief = CStr(cellRange.Value2)
                    If Runtime.InteropServices.Marshal.IsComObject(cellRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(cellRange)
                  End If

                  If Not String.IsNullOrEmpty(ColAddress) Then
                    cellRange = excelWorksheet.Range(ColAddress & iRowIdx.ToString)
                    Adressfeld = CStr(cellRange.Value2)
                    If Runtime.InteropServices.Marshal.IsComObject(cellRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(cellRange)
                  End If

                  ' ColEMail is never empty here, because HeaderFound requires it.
                  cellRange = excelWorksheet.Range(ColEMail & iRowIdx.ToString)
                  eMail = CStr(cellRange.Value2)
                  If Runtime.InteropServices.Marshal.IsComObject(cellRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(cellRange)

                  ' Rows that fail the check, including blank rows, are counted and reported
                  ' instead of being dropped silently.
                  If IsValidEmail(eMail) Then
                    CustomerData = New Collection

                    Dim Subject As String = ""

                    ' Stores every recorded header with this row's cell value. A "Betreff" column
                    ' (any case) also supplies the recipient's subject.
                    For Each CRHData In RecipientHeaders
                      FoundData = New NewsletterCustomerData
                      FoundData.ColumnHeader = CRHData.ColumnHeader

                      cellRange = excelWorksheet.Range(CRHData.ColumnIndex & iRowIdx.ToString)
                      FoundData.ColumnValue = CStr(cellRange.Value2)

                      If CRHData.ColumnHeader.Equals("Betreff", StringComparison.InvariantCultureIgnoreCase) Then
                        Subject = CStr(cellRange.Value2)
                      End If

                      If Runtime.InteropServices.Marshal.IsComObject(cellRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(cellRange)

                      CustomerData.Add(FoundData)
                    Next

                    ' The IIf calls turn empty or Nothing cell values into "".
                    RecipientData = New COARecipientData
                    RecipientData.SupName = CStr(IIf(String.IsNullOrEmpty(Name1), "", Name1))
                    RecipientData.CpName = CStr(IIf(String.IsNullOrEmpty(Adressfeld), "", Adressfeld))
                    RecipientData.CpSalutation = CStr(IIf(String.IsNullOrEmpty(ColAnredeBrief), "", ColAnredeBrief))
                    RecipientData.CpEmail = eMail
                    RecipientData.Subject = Subject
                    RecipientData.CustomerData = CustomerData

                    ' The recipient object has the final say. Rejected rows are counted together
                    ' with invalid addresses.
                    If RecipientData.CheckAndSetData Then
                      m_CustomerRecipients.Add(RecipientData)
                    Else
                      invalidMailCount += 1
                    End If
                  Else
                    invalidMailCount += 1
                  End If

                  ' Progress advances once per row, whether the row was accepted or not.
                  IncrementProgress(1, "s")
                Next

                If invalidMailCount > 0 Then
                  DRARODORGlob.WriteLog("RibbonEdit.CmdSendNewsletter_Click, Ungültige E-Mail Adressen vorhanden.", 304)
                  MsgBox(String.Format(DRARODORGlob.GetResourceString("ui.message.newsletter.notUsedAddresses"), invalidMailCount.ToString))
                End If

              Else
                ' Neither row 8 nor row 1 held an eMail header, so the file is treated as having
                ' the wrong layout.
                DRARODORGlob.WriteLog("RibbonEdit.CmdSendNewsletter_Click, Ungültiges Dateiformat.", 305)
                MsgBox(DRARODORGlob.GetResourceString("ui.message.newsletter.invalid.fileFormat"))
                CancelUserProceed = True
              End If
              Finally
              ' Close(False) discards any changes to the workbook. Excel is quit before the COM
              ' references are released, from the innermost object outward.
              If excelSheet IsNot Nothing Then excelSheet.Close(False)
              excelApp.Quit()
              If excelRows IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(excelRows) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelRows)
              If excelRange IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(excelRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelRange)
              If excelWorksheet IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(excelWorksheet) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelWorksheet)
              If excelWorksheets IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(excelWorksheets) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelWorksheets)
              If excelSheet IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(excelSheet) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelSheet)
              If Runtime.InteropServices.Marshal.IsComObject(excelBooks) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelBooks)
              If Runtime.InteropServices.Marshal.IsComObject(excelApp) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelApp)

              HideProgressBar()
              End Try

            Else
              DRARODORGlob.WriteLog("RibbonEdit.CmdSendNewsletter_Click, Datei nicht gefunden.", 306)
              MsgBox(DRARODORGlob.GetResourceString("ui.message.newsletter.no.file"))
              CancelUserProceed = True
            End If

            ' The sending phase runs only after a complete, uncancelled read of an existing file.
            If Not CancelUserProceed Then
              If m_CustomerRecipients.Count > 0 Then
                Dim frmTo As New FrmEmailRecipients With {
                .RecipientsShowType = COARecipientsShowType.RST_Customer,
                .EmailRecipients = m_CustomerRecipients
              }

                'Validation of RecipientsList 
                frmTo.ShowDialog()
                ' A ResultValue below 1 means the user rejected the list, and the method returns
                ' before the mail item is touched.
                If frmTo.ResultValue < 1 Then
                  DRARODORGlob.WriteLog("RibbonEdit.CmdSendNewsletter_Click, Abbruch durch Benutzer.", 307)
                  Return
                End If
              Else
                DRARODORGlob.WriteLog("RibbonEdit.CmdSendNewsletter_Click, Keine E-Mail Empfäner gefunden.", 308)
                MsgBox(DRARODORGlob.GetResourceString("ui.message.newsletter.noEmailAddresses"))
                Return
              End If

              Dim AutomatXLSData As Boolean
              ' Yes lets the code below insert $Anrede$ at the start of the body when the template
              ' does not already contain it.
              AutomatXLSData = (MsgBox(DRARODORGlob.GetResourceString("ui.message.salutationAddAuto"), vbQuestion Or vbYesNo) = vbYes)

              ' Marks the editor document as spell-checked and hides spelling errors in it.
              Dim tempWordDoc As Word.Document = CType(Globals.ThisAddIn.Application.ActiveInspector.WordEditor, Word.Document)
              tempWordDoc.SpellingChecked = True
              tempWordDoc.ShowSpellingErrors = False

              ' The template is whatever item is open in the active inspector. All copies are made
              ' from it.
              Dim templItem As Outlook.MailItem = CType(Globals.ThisAddIn.Application.ActiveInspector.CurrentItem, Outlook.MailItem)

              Dim StrPosSalutation As Long
              Dim tmpHTMLBody As String
              Dim AbsaztPos As Long

              If Not templItem Is Nothing Then

                If AutomatXLSData Then

                  '$Anrede$ um einen Absatz nach hinten
                  If templItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then

                    tmpHTMLBody = templItem.HTMLBody
                    If InStr(tmpHTMLBody, "$Anrede$") <= 0 Then
                      ' Finds the opening body tag and the ">" that ends it.
                      AbsaztPos = InStr(tmpHTMLBody, "<body")
                      If AbsaztPos > 0 Then
                        StrPosSalutation = InStr(CInt(AbsaztPos), tmpHTMLBody, ">")
                        ' Skips tags that follow each other directly, so the salutation goes in
                        ' front of the first text. For "<body><div><p>Hi" it moves from the body
                        ' ">" through the div and p tags and inserts after "<p>".
                        While (StrPosSalutation > 0 And InStr(CInt(StrPosSalutation), tmpHTMLBody, "<") = StrPosSalutation + 1)
                          StrPosSalutation = InStr(CInt(StrPosSalutation + 1), tmpHTMLBody, ">")
                        End While
                        If StrPosSalutation > 0 Then
                          tmpHTMLBody = Left(tmpHTMLBody, CInt(StrPosSalutation)) & "$Anrede$<br><br>" & Mid(tmpHTMLBody, CInt(StrPosSalutation + 1))
                        Else
                          StrPosSalutation = InStr(CInt(AbsaztPos), tmpHTMLBody, ">")
                          tmpHTMLBody = Left(tmpHTMLBody, CInt(StrPosSalutation)) & "$Anrede$<br><br>" & Mid(tmpHTMLBody, CInt(StrPosSalutation + 1))
                        End If
                      End If

                      System.IO.File.WriteAllText(DRARODORGlob.DrarodorApp.DRARODORLocalTempPath & "\t1.html", tmpHTMLBody) 'Zum Testen

                      templItem.HTMLBody = tmpHTMLBody

                    End If

                  Else
                    ' Non-HTML bodies just get $Anrede$ and two line breaks put in front.
                    tmpHTMLBody = templItem.Body
                    If InStr(tmpHTMLBody, "$Anrede$") <= 0 Then
                      tmpHTMLBody = "$Anrede$" & vbNewLine & vbNewLine & tmpHTMLBody
                      templItem.Body = tmpHTMLBody

                    End If

                  End If
                  tmpHTMLBody = templItem.HTMLBody

                End If

                'remove every recipient from e-mail
                While templItem.Recipients.Count
                  templItem.Recipients.Remove(1)
                End While

                ' Cancel here leaves the template open with its recipients already removed, and
                ' nothing is sent.
                If MsgBox(DRARODORGlob.GetResourceString("ui.message.emailsWillBeSend"), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                  ShowProgressBar(DRARODORGlob.GetResourceString("ui.message.newsletter.progress.header"),
                                  DRARODORGlob.GetResourceString("ui.message.newsletter.send.progress.subHeader"),
                                  m_CustomerRecipients.Count,
                                  DRARODORGlob.GetResourceString("ui.message.newsletter.send.progress.countMask"),
                                  DRARODORGlob.GetResourceString("ui.message.newsletter.send.progress.speedMask"),
                                  ProgressBarShowTypes.pbstStep)

                  InitProgressHandling(DRARODORGlob.GetResourceString("ui.message.newsletter.send.progress.subHeader"),
                                       DRARODORGlob.GetResourceString("ui.message.newsletter.send.progress.countMask"),
                                       DRARODORGlob.GetResourceString("ui.message.newsletter.send.progress.speedMask"),
                                       m_CustomerRecipients.Count, 0)

                  ' Batch-send flags in the shared ArchivHandlingData are set before the loop and
                  ' all reset after it, so the batch state ends with this send.
                  DRARODORGlob.ArchivHandlingData.MultiSendOn = True
                  DRARODORGlob.ArchivHandlingData.MultiSendFirstEMail = True
                  DRARODORGlob.ArchivHandlingData.MultiSendAutoArchiv = False
                  DRARODORGlob.ArchivHandlingData.MultiSendAutoSchedule = False

                  DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving = Nothing


                  DRARODORGlob.ArchivHandlingData.UseDataOfFirstEmail = False
                  DRARODORGlob.ArchivHandlingData.UseUserTaskOfFirstEmail = False
                  DRARODORGlob.ArchivHandlingData.MultiEmailType = MultiEmailTypes.metCustomerNewsletter

                  Dim templNewItem As Outlook.MailItem
                  Dim tmpSubject As String

                  ' One copy per recipient. Cancelling stops further copies, but mails already
                  ' sent stay sent.
                  For Each RecipientData In m_CustomerRecipients
                    If ProgressMustExit() Then
                      Exit For
                    End If
                    Try
                      Dim SubjectRead As Boolean = False
                      templNewItem = CType(templItem.Copy, Outlook.MailItem)
                      templNewItem.Recipients.Add(RecipientData.CpEmail)
                      tmpHTMLBody = templNewItem.HTMLBody

                      tmpSubject = templNewItem.Subject
                      ' A missing subject becomes "" so the Replace calls below have a string to
                      ' work on.
                      If String.IsNullOrEmpty(tmpSubject) Then
                        tmpSubject = ""
                      End If

                      tmpHTMLBody = tmpHTMLBody.Replace("$Anrede$", RecipientData.Salutation)
                      CustomerData = RecipientData.CustomerData

                      ' In column order, replaces $Header$ in the body and the subject. A
                      ' non-blank Betreff value then replaces the whole subject and stops further
                      ' subject substitution. For example, subject "Offer $Name1$" with Name1
                      ' "Miller" then Betreff "Spring" ends as "Spring". A Nothing cell value
                      ' removes the placeholder.
                      For Each FoundData In CustomerData

                        tmpHTMLBody = tmpHTMLBody.Replace("$" & FoundData.ColumnHeader & "$", FoundData.ColumnValue)
                        If Not SubjectRead Then
                          tmpSubject = tmpSubject.Replace("$" & FoundData.ColumnHeader & "$", FoundData.ColumnValue)
                        End If
                        If (FoundData.ColumnHeader.Equals("Betreff", StringComparison.InvariantCultureIgnoreCase) AndAlso Not String.IsNullOrWhiteSpace(FoundData.ColumnValue)) Then
                          tmpSubject = FoundData.ColumnValue
                          SubjectRead = True
                        End If
                      Next
                      templNewItem.Subject = tmpSubject
                      templNewItem.HTMLBody = tmpHTMLBody

                      ' The copy is saved before it is sent.
                      templNewItem.Save()
                      templNewItem.Send()
                      DRARODORGlob.WriteLog("RibbonEdit.CmdSendNewsletter_Click, E-Mail verschickt. " & RecipientData.CpEmail, 309)

                    Catch exp As Exception
                      DRARODORGlob.WriteLog("RibbonEdit.CmdSendNewsletter_Click, E-Mail konnte nicht verschickt werden. " & RecipientData.CpEmail, 310)
                      Dim ExpLoop As Exception = exp

                      Do Until ExpLoop Is Nothing
                        DRARODORGlob.WriteLog("RibbonEdit.CmdSendNewsletter_Click, E-Mail konnte nicht verschickt werden. Fehler" & ExpLoop.Message, 311)
                        ExpLoop = ExpLoop.InnerException
                      Loop
                      m_ErrorRecipients.Add(RecipientData)
                    End Try
                    IncrementProgress(1, "s")

                    ' Cleared after the first recipient, whether that send succeeded or not.
                    DRARODORGlob.ArchivHandlingData.MultiSendFirstEMail = False

                  Next

                  DRARODORGlob.ArchivHandlingData.MultiEmailType = MultiEmailTypes.metUnknown
                  DRARODORGlob.ArchivHandlingData.MultiSendOn = False
                  DRARODORGlob.ArchivHandlingData.MultiSendAutoArchiv = False
                  DRARODORGlob.ArchivHandlingData.MultiSendAutoSchedule = False

                  DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving = Nothing

                  DRARODORGlob.ArchivHandlingData.UseDataOfFirstEmail = False
                  DRARODORGlob.ArchivHandlingData.UseUserTaskOfFirstEmail = False

                  HideProgressBar()

                  ' we close the inspector here, because the next dataMail can be another type
                  Globals.ThisAddIn.Application.ActiveInspector.Close(Outlook.OlInspectorClose.olDiscard)
                  ' Either confirms that everything was sent or lists the failed recipients in the
                  ' recipients form.
                  If m_ErrorRecipients.Count = 0 Then
                    MsgBox(DRARODORGlob.GetResourceString("ui.frmRecipients.emailsAreSent"))
                  Else
                    Dim frmEr As New FrmEmailRecipients With {
                      .RecipientsShowType = COARecipientsShowType.RST_CustomerSendError,
                      .EmailRecipients = m_ErrorRecipients
                    }
                    frmEr.ShowDialog()
                  End If
                End If

              End If
            End If

          End If

        End If

      End If

    End Sub

    ''' <summary>
    ''' Converts a 1-based column number to Excel letters in bijective base 26. For 28: (27) \ 26 =
    ''' 1 gives "A", 27 Mod 26 + 1 = 2 gives "B", so "AB". 27 gives "AA", 52 gives "AZ". Numbers
    ''' below 1 give "A".
    ''' </summary>
    Private Function GetExcelColStr(ColNo As Long) As String
      Dim retStr As String = ""
      If ColNo < 1 Then
        retStr = "A"
      ElseIf ColNo > 26 Then
        retStr = GetExcelColStr((ColNo - 1) \ 26) & GetExcelColStr((ColNo - 1) Mod 26 + 1)
      Else
        Select Case ColNo
          Case 1
            retStr = "A"
          Case 2
            retStr = "B"
          Case 3
            retStr = "C"
          Case 4
            retStr = "D"
          Case 5
            retStr = "E"
          Case 6
            retStr = "F"
          Case 7
            retStr = "G"
          Case 8
            retStr = "H"
          Case 9
            retStr = "I"
          Case 10
            retStr = "J"
          Case 11
            retStr = "K"
          Case 12
            retStr = "L"
          Case 13
            retStr = "M"
          Case 14
            retStr = "N"
          Case 15
            retStr = "O"
          Case 16
            retStr = "P"
          Case 17
            retStr = "Q"
          Case 18
            retStr = "R"
          Case 19
            retStr = "S"
          Case 20
            retStr = "T"
          Case 21
            retStr = "U"
          Case 22
            retStr = "V"
          Case 23
            retStr = "W"
          Case 24
            retStr = "X"
          Case 25
            retStr = "Y"
          Case 26
            retStr = "Z"
        End Select
      End If
      Return retStr
    End Function


    Private Function IsValidEmail(EMailAddress As String) As Boolean
      Dim ValidEMail As Boolean = False
      Dim Pos As Long

      If Not String.IsNullOrEmpty(EMailAddress) Then
        Pos = InStr(EMailAddress, "@", CompareMethod.Text)

        If Pos > 1 Then
          If InStr(CInt(Pos), EMailAddress, ".", CompareMethod.Text) > Pos Then
            ValidEMail = True
          End If
        End If
      End If
      Return ValidEMail
    End Function


#End Region

  End Class
End Namespace
