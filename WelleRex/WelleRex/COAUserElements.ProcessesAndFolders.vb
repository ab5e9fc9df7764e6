' Hands ribbon actions from the add-in over to DRARODORMessenger or DRARODORAnfrageEmail, and
' mails supplier inquiries and archives selected mails inside Outlook. Most helpers pass a gate
' check, then build one command-line string: an action switch plus "/emailList:" with the
' addresses, or a quoted path to a temp XML file written just before the launch. The supplier
' inquiry runs in two steps that share m_RecipientsFilePath and m_SupplierRecipients.
' DoSelectSuppliersForInquery clears the result file and starts the selection app. DoSendInquery
' then reads that file through ReadRecipients and sends one copy of the open mail to each
' recipient.
Imports System.IO

Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook

Imports DRARODORGlob = DRARODORGlobalsHelper.DRARODORGlob
Imports System.Net.Http.Headers
Imports System.Net.Http
Imports DevExpress.XtraEditors.Filtering.Templates
Imports WelleRex.DRARODORElements
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports WelleRex.DRARODORPipeCommunications
Imports System.StringComparison


Namespace WelleRex
    Partial Public Class COAUserElements
        Implements IRibbonExtensibility

#Region "Properties"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Starts DRARODORMessenger with the "/archiv" switch. It runs only when the CallArchiv
        ''' function passes the availability check; otherwise the call does nothing.
        ''' </summary>
        Private Sub DoShowArchiv(ByVal EmailAddresses As String)
            If DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_CallArchiv, False) Then
                DRARODORGlob.WriteLog("COAUserElements.DoShowArchiv E-Mail-Adresses: " & EmailAddresses, 102)
                ' The addresses are appended without quotes, so the value reaches the messenger
                ' exactly as the caller built it.
                Dim strEmailAddressParam As String = "/emailList:" & EmailAddresses
                DRARODORGlob.StartDRARODORMessenger("/archiv", strEmailAddressParam, False, True)
            End If
        End Sub

        ''' <summary>
        ''' Starts the DRARODORMessenger with the given process type and sends the email addresses and further data
        ''' </summary>
        ''' <param name="ProcessType">Param for the order themePath or title key , takes the param of the calling ribbon button</param>
        ''' <param name="EmailAddresses">List of target email addresses of the calling outlook email</param>
        ''' <param name="OrderData">Contains data for the new order if exist</param>
        ''' <param name="ExactEmailMatch">Used for supplier contact persons; disables domainor firm search in DRARODORMessenger</param>
        Private Sub DoNewProcess(ByVal ProcessType As String, ByVal EmailAddresses As String, ByVal OrderData As COAOrderData,
            ByVal OrderItems As List(Of COAOrderItemData), Optional ByVal ExactEmailMatch As Boolean = False)

            ' Both paths stay Nothing unless the matching data is written below. File.Exists
            ' returns False for a Nothing path, so a missing file simply leaves its switch out of
            ' the command line.
            Dim strOrderItemsFilePath As String = Nothing
            Dim strOrderDataFilePath As String = Nothing

            ' This uses the same CallArchiv gate as DoShowArchiv. If the check fails, no temp
            ' files are written and no process is started.
            If DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_CallArchiv, False) Then

                ' Wenn Positionsdaten vorhanden sind, alle Positionen in .xml-Datei in lokalem Temp-Ordner schreiben
                If OrderItems IsNot Nothing AndAlso OrderItems.Count > 0 Then
                    ' GetRandomFileName gives each call its own file name in the local temp
                    ' folder, so two quick launches cannot overwrite each other's order data.
                    strOrderItemsFilePath = Path.Combine(DRARODORGlob.DrarodorApp.DRARODORLocalTempPath, Path.GetRandomFileName() & ".xml")
                    DRARODORGlob.WriteLog("COAUserElements.DoNewOrder schreibe Positionsdaten: " & strOrderItemsFilePath, 102)
                    Dim ItemsSerializer As New XmlSerializer(GetType(List(Of COAOrderItemData)))
                    ' The writer is closed right after serializing so the XML is flushed and
                    ' released before the messenger process is started and reads it.
                    Dim ItemsWriter As New StreamWriter(strOrderItemsFilePath)
                    ItemsSerializer.Serialize(ItemsWriter, OrderItems)
                    ItemsWriter.Close()
                End If

                ' The order header is serialized on its own, separate from the item list. A
                ' process can therefore get items without header data, or header data without
                ' items.
                If OrderData IsNot Nothing Then
                    strOrderDataFilePath = Path.Combine(DRARODORGlob.DrarodorApp.DRARODORLocalTempPath, Path.GetRandomFileName() & ".xml")
                    DRARODORGlob.WriteLog("COAUserElements.DoNewOrder schreibe Rechnungsadresse: " & strOrderDataFilePath, 102)
                    Dim DataSerializer As New XmlSerializer(GetType(COAOrderData))
                    Dim DataWriter As New StreamWriter(strOrderDataFilePath)
                    DataSerializer.Serialize(DataWriter, OrderData)
                    DataWriter.Close()
                End If

                DRARODORGlob.WriteLog("COAUserElements.DoNewOrder E-Mail-Adresses: " & EmailAddresses, 102)
                Dim strStartParam As String = "/emailList:" & EmailAddresses
                ' With ExactEmailMatch, the extra switch turns off domain or firm matching in the
                ' messenger, so only the exact addresses are used.
                If ExactEmailMatch Then
                    strStartParam = strStartParam & " /no_domain_search"
                End If
                ' Dateipfad der Positionsdaten an DRARODORMessenger weitergeben
                If File.Exists(strOrderItemsFilePath) Then
                    strStartParam = strStartParam & " /orderItems:""" & strOrderItemsFilePath & """"
                End If
                ' Dateipfad der Bestelldaten an DRARODORMessenger weitergeben
                If File.Exists(strOrderDataFilePath) Then
                    strStartParam = strStartParam & " /orderData:""" & strOrderDataFilePath & """"
                End If
                ' ProcessType comes in without a slash, so it is prefixed here to form the action
                ' switch, such as "/" & "order" giving "/order".
                DRARODORGlob.StartDRARODORMessenger("/" & ProcessType, strStartParam, False, True)
            End If

        End Sub

        ''' <summary>
        ''' Same pattern as DoShowArchiv, with the "/letter" action switch and the CallArchiv gate.
        ''' </summary>
        Private Sub DoNewLetter(ByVal EmailAddresses As String)
            If DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_CallArchiv, False) Then
                DRARODORGlob.WriteLog("COAUserElements.DoNewLetter E-Mail-Adresses: " & EmailAddresses, 102)
                Dim strStartParam As String = "/emailList:" & EmailAddresses
                DRARODORGlob.StartDRARODORMessenger("/letter", strStartParam, False, True)
            End If
        End Sub

        ''' <summary>
        ''' Same pattern with the "/phonecall" action switch and the CallArchiv gate.
        ''' </summary>
        Private Sub DoNewPhonecall(ByVal EmailAddresses As String)
            If DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_CallArchiv, False) Then
                DRARODORGlob.WriteLog("COAUserElements.DoNewPhonecall E-Mail-Adresses: " & EmailAddresses, 102)
                Dim strStartParam As String = "/emailList:" & EmailAddresses
                DRARODORGlob.StartDRARODORMessenger("/phonecall", strStartParam, False, True)
            End If
        End Sub
        ''' <summary>
        ''' The open-folder helpers are gated only by AddInAllowed, not by the function availability
        ''' check used by the archive, letter and phone-call helpers.
        ''' </summary>
        Private Sub DoOpenFolderCustomer(ByVal EmailAddresses As String)
            If DRARODORGlob.DrarodorApp.AddInAllowed Then
                DRARODORGlob.WriteLog("COAUserElements.DoOpenFolderCustomer E-Mail-Adresses: " & EmailAddresses, 102)
                Dim strStartParam As String = "/emailList:" & EmailAddresses
                DRARODORGlob.StartDRARODORMessenger("/open_folder_customer", strStartParam, False, True)
            End If
        End Sub

        ''' <summary>
        ''' Mirrors DoOpenFolderCustomer, except for the "/open_folder_supplier" switch.
        ''' </summary>
        Private Sub DoOpenFolderSupplier(ByVal EmailAddresses As String)
            If DRARODORGlob.DrarodorApp.AddInAllowed Then
                DRARODORGlob.WriteLog("COAUserElements.DoOpenFolderSupplier E-Mail-Adresses: " & EmailAddresses, 102)
                Dim strStartParam As String = "/emailList:" & EmailAddresses
                DRARODORGlob.StartDRARODORMessenger("/open_folder_supplier", strStartParam, False, True)
            End If
        End Sub

        ''' <summary>
        ''' DoOpenFolderOrder, DoOpenSchedule, DoOpenOrder and DoOpenPrint share one flow. Each
        ''' writes the mail's data to a file through WriteEmailDataForOpenOrderFolder and then
        ''' passes only that quoted file path with "/email_data:".
        ''' </summary>
        Private Sub DoOpenFolderOrder(ByVal mi As Outlook.MailItem)
            DRARODORGlob.WriteLog("COAUserElements.DoOpenFolderOrder Start", 530)
            If DRARODORGlob.DrarodorApp.AddInAllowed Then
                If mi IsNot Nothing Then
                    ' The helper returns a path. Only the existence check below decides whether
                    ' the launch happens.
                    Dim strEMailDataFilePath As String = WriteEmailDataForOpenOrderFolder(mi)
                    ' If no data file exists, the method returns without a message, so the user
                    ' sees nothing happen.
                    If File.Exists(strEMailDataFilePath) Then
                        Dim strStartParam As String = "/email_data:""" & strEMailDataFilePath & """"
                        DRARODORGlob.StartDRARODORMessenger("/open_folder_order", strStartParam, False, True)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same flow as DoOpenFolderOrder with the "/open_schedule" switch. The same data-file
        ''' writer is reused.
        ''' </summary>
        Private Sub DoOpenSchedule(ByVal mi As Outlook.MailItem)
            DRARODORGlob.WriteLog("COAUserElements.DoOpenSchedule Start", 540)
            If DRARODORGlob.DrarodorApp.AddInAllowed Then
                If mi IsNot Nothing Then
                    Dim strEMailDataFilePath As String = WriteEmailDataForOpenOrderFolder(mi)
                    If File.Exists(strEMailDataFilePath) Then
                        Dim strStartParam As String = "/email_data:""" & strEMailDataFilePath & """"
                        DRARODORGlob.StartDRARODORMessenger("/open_schedule", strStartParam, False, True)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same flow with the "/open_order" switch.
        ''' </summary>
        Private Sub DoOpenOrder(ByVal mi As Outlook.MailItem)
            DRARODORGlob.WriteLog("COAUserElements.DoOpenOrder Start", 550)
            If DRARODORGlob.DrarodorApp.AddInAllowed Then
                If mi IsNot Nothing Then
                    Dim strEMailDataFilePath As String = WriteEmailDataForOpenOrderFolder(mi)
                    If File.Exists(strEMailDataFilePath) Then
                        Dim strStartParam As String = "/email_data:""" & strEMailDataFilePath & """"
                        DRARODORGlob.StartDRARODORMessenger("/open_order", strStartParam, False, True)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same flow with the "/open_print" switch.
        ''' </summary>
        Private Sub DoOpenPrint(ByVal mi As Outlook.MailItem)
            DRARODORGlob.WriteLog("COAUserElements.DoOpenPrint Start", 560)
            If DRARODORGlob.DrarodorApp.AddInAllowed Then
                If mi IsNot Nothing Then
                    Dim strEMailDataFilePath As String = WriteEmailDataForOpenOrderFolder(mi)
                    If File.Exists(strEMailDataFilePath) Then
                        Dim strStartParam As String = "/email_data:""" & strEMailDataFilePath & """"
                        DRARODORGlob.StartDRARODORMessenger("/open_print", strStartParam, False, True)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Do an email archiving for all selected emails
        ''' </summary>
        ''' <param name="control">Calling ribbon button</param>
        Private Sub DoEmailArchivingFromRibbon(ByVal control As Microsoft.Office.Core.IRibbonControl)
            ' Status of the collection step. 0 means OK, and negative values mark why collecting
            ' stopped. Any nonzero value cancels archiving, and the user gets the "no email
            ' selected" message.
            Dim lngRetVal As Long = 0
            Dim ColEmailsToArchive As New List(Of COAEmailDataForArchiving)
            ' The round-trip "o" format gives one timestamp shared by the whole batch. In the
            ' explorer branch each mail gets it with a running suffix, for example
            ' "<timestamp>_1", "<timestamp>_2".
            Dim strTimeStamp As String = Now.ToString("o")
            Dim olApp As Outlook.Application = Nothing


            DRARODORGlob.WriteLog("COAUserElements.DoEmailArchivingFromRibbon Start", 1030)
            ' Bei Aufruf im Explorer: Mails über die markierten Items einlesen
            If TypeOf (control.Context) Is Outlook.Explorer Then
                ' In an explorer window the selected items are read. The Application object is
                ' taken from the selection and used later to archive the batch.
                Dim olSel As Outlook.Selection = CType(control.Context, Outlook.Explorer).Selection
                olApp = olSel.Application
                If olSel.Count > 0 Then
                    ' Schleife über die markierten Items, Abbruch sobald ein Element keine Mail ist oder keine EntryID hat
                    Dim iTmp As Long = 0
                    ' Only the first mail that is read successfully is marked as primary. The flag
                    ' is cleared after that mail is added to the batch.
                    Dim isPrimaryEmail As Boolean = True
                    For Each itmObj In olSel
                        If TypeOf itmObj Is Outlook.MailItem Then
                            ' The counter goes up before the read check. A mail skipped by
                            ' Continue For still uses up its number, so suffixes can have gaps,
                            ' such as _1 and _3.
                            iTmp = iTmp + 1
                            Dim strTmpEntryID As String = CType(itmObj, Outlook.MailItem).EntryID
                            If Not String.IsNullOrEmpty(strTmpEntryID) Then
                                Dim emailData As New COAEmailDataForArchiving(strTmpEntryID, $"{strTimeStamp}_{iTmp}", Nothing, isPrimaryEmail, 0)
                                ' A mail whose data cannot be read is skipped, and the loop goes
                                ' on with the next selected item.
                                If Not emailData.ReadDataFromMailItem(olSel.Application, True, True) Then
                                    Continue For
                                End If
                                ColEmailsToArchive.Add(emailData)
                                isPrimaryEmail = False
                            Else
                                ' keine EntryID auslesbar
                                lngRetVal = -3
                                ' A mail without an EntryID stops the loop. Because lngRetVal is
                                ' no longer 0, even the mails already collected are not archived.
                                Exit For
                            End If
                        Else
                            ' Element ist nicht vom Typ MailItem, weitere Items nicht mehr einlesen
                            lngRetVal = -2
                            ' The first non-mail item (for example a meeting request) stops the
                            ' loop, and the whole batch is dropped the same way.
                            Exit For
                        End If
                    Next
                Else
                    ' Die Selection ist leer
                    lngRetVal = -1
                End If
                ' Bei Aufruf im Inspector: Mail über das aktuelle MailItem einlesen
            ElseIf TypeOf (control.Context) Is Outlook.Inspector Then
                ' In an inspector window only the single open item is used. It is built from the
                ' MailItem itself instead of an EntryID, with no numeric suffix on the timestamp.
                Dim olInsp As Outlook.Inspector = CType(control.Context, Outlook.Inspector)
                Dim olItm As Object = olInsp.CurrentItem
                olApp = olItm.Application
                If olItm IsNot Nothing Then
                    If TypeOf olItm Is Outlook.MailItem Then
                        ' The inspector's mail is always treated as the primary mail.
                        Dim emailData As New COAEmailDataForArchiving(CType(olItm, Outlook.MailItem), strTimeStamp, Nothing, True, 0)
                        If emailData.ReadDataFromMailItem(olInsp.Application, True, True) Then
                            ColEmailsToArchive.Add(emailData)
                        End If
                    Else
                        ' Element ist nicht vom Typ MailItem
                        lngRetVal = -3
                    End If
                Else
                    ' CurrentItem konnte nicht ermittelt werden
                    lngRetVal = -2
                End If
                ' Function wurde aus einem nicht unterstützen Element aufgerufen
            Else
                lngRetVal = -1
            End If

            ' Archiving runs only when there is no error code, an Application was found and at
            ' least one mail was read. All collected mails go to DoArchivExistingEmails in one
            ' call.
            If lngRetVal = 0 AndAlso olApp IsNot Nothing AndAlso ColEmailsToArchive.Count > 0 Then
                ' Alle Mails in einem Rutsch archivieren 
                DoArchivExistingEmails(olApp, ColEmailsToArchive)
            Else
                ' This one message covers every failure case, including mails that were skipped
                ' only because their data could not be read.
                MsgBox(DRARODORGlob.GetResourceString("ui.message.noEmailSelected"), vbInformation)
            End If

        End Sub

        ''' <summary>
        ''' Opens the settings dialog modally, so the ribbon call returns only after the dialog is
        ''' closed.
        ''' </summary>
        Private Sub DoSettings()
            Dim SettingForm As New FrmSettings
            DRARODORGlob.WriteLog("COAUserElements.DoSettings", 109)
            SettingForm.ShowDialog()
        End Sub

        ''' <summary>
        ''' Opens the info dialog modally in the same way.
        ''' </summary>
        Private Sub DoShowAppInfo()
            Dim AppInfoForm As New FrmInfo
            DRARODORGlob.WriteLog("COAUserElements.DoShowAppInfo", 107)
            AppInfoForm.ShowDialog()
        End Sub

        ''' <summary>
        ''' First step of the supplier inquiry. It sets the shared result-file path and starts the
        ''' selection app; DoSendInquery reads from the same path afterwards.
        ''' </summary>
        Private Sub DoSelectSuppliersForInquery()
            DRARODORGlob.WriteLog("COAUserElements.DoSelectSuppliersForInquery", 107)
            If DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_SelectSupplier, False) Then

                ' Pfad der OutputXmlDatei
                m_RecipientsFilePath = DRARODORGlob.DrarodorApp.DRARODORLocalTempPath & "\DRARODORAnfrageEmailRecipients.xml"

                ' alte Output.xml löschen
                If File.Exists(m_RecipientsFilePath) Then
                    ' Deleting the previous result file means DoSendInquery can only go on once
                    ' the selection app has written a new file. A stale selection from an earlier
                    ' run is never reused.
                    File.Delete(m_RecipientsFilePath)
                End If

                ' Aufruf der AnfrageEmail App zur Auswahl der Empfänger
                DRARODORGlob.StartDRARODORAnfrageEmail("/selectRecipients")

            End If
        End Sub

        Private Sub DoSendInquery()
            DRARODORGlob.WriteLog("COAUserElements.DoSendInquery", 302)
            ' The three checks below all show the same message. The path is empty if no selection
            ' was ever started, and the file is missing if the selection app wrote nothing or
            ' ReadRecipients has already deleted it after an earlier send.
            If DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_SelectSupplier, False) Then
                'Leere Empfänger validieren
                If Len(m_RecipientsFilePath) = 0 Then
                    MsgBox(DRARODORGlob.GetResourceString("ui.message.selectRecipientsFirst"))
                    Exit Sub
                End If

                'wenn das Leser File nicht da ist
                If Not File.Exists(m_RecipientsFilePath) Then
                    MsgBox(DRARODORGlob.GetResourceString("ui.message.selectRecipientsFirst"))
                    Exit Sub
                End If

                'Uebergabe der Lieferantendaten
                If Not ReadRecipients() Then
                    ' ReadRecipients fills m_SupplierRecipients and returns False when no valid
                    ' recipient was found.
                    MsgBox(DRARODORGlob.GetResourceString("ui.message.selectRecipientsFirst"))
                    Exit Sub
                End If

                'The ShowType of the recipient dialog
                Dim emailRecipientDialog As FrmEmailRecipients = New FrmEmailRecipients()
                ' The dialog runs in supplier mode and gets the recipient collection just read,
                ' for confirmation.
                emailRecipientDialog.RecipientsShowType = COARecipientsShowType.RST_Supplier

                'pass the set of selected suppliers to the selection dialog
                emailRecipientDialog.EmailRecipients = m_SupplierRecipients

                'handleResult
                emailRecipientDialog.ShowDialog()
                ' A ResultValue of 1 or more counts as confirmation. Any lower value ends the
                ' method without sending anything.
                If ((emailRecipientDialog.ResultValue) >= 1) Then
                    Dim AddSalutation As Boolean = emailRecipientDialog.AddSalutation

                    ' open active MailItem
                    Dim activeMailItem As MailItem = Globals.ThisAddIn.Application.ActiveInspector().CurrentItem
                    ' The template is the mail open in the active inspector. Every recipient gets
                    ' a copy of it, and the original itself is never sent.
                    If activeMailItem IsNot Nothing Then
                        Dim strHtmlBody As String

                        ' getting marker $anrede$ into body
                        If AddSalutation Then
                            ' The "$Anrede$" marker is inserted once, only when it is not already
                            ' present. Each copy later replaces it with the recipient's
                            ' salutation.
                            If activeMailItem.BodyFormat = OlBodyFormat.olFormatHTML Then
                                strHtmlBody = activeMailItem.HTMLBody
                                If InStr(strHtmlBody, "$Anrede$") <= 0 Then
                                    Dim lngBodyStart As Long
                                    Dim lngBodyEnd As Long
                                    Dim lngInsertPoint As Long

                                    ' Searches for the opening body tag so the marker lands after
                                    ' any tags that directly follow it. If there is no "<body" at
                                    ' all, the HTML is left as it is.
                                    lngBodyStart = InStr(strHtmlBody, "<body")
                                    If lngBodyStart > 0 Then
                                        ' Position of the first ">" after "<body", which is the
                                        ' end of the body start tag. InStr is 1-based and returns
                                        ' 0 when nothing is found.
                                        lngBodyEnd = InStr(CInt(lngBodyStart), strHtmlBody, ">")
                                        ' Walks forward while the next "<" sits right after the
                                        ' current ">", so a chain of tags is skipped. For
                                        ' "<body><div><p>Hello" it moves from the body's ">" to
                                        ' the div's ">" to the p's ">", and stops because "H"
                                        ' follows.
                                        Do Until lngBodyEnd <= 0 Or InStr(CInt(lngBodyEnd), strHtmlBody, "<") <> lngBodyEnd + 1
                                            lngBodyEnd = InStr(CInt(lngBodyEnd + 1), strHtmlBody, ">")
                                        Loop
                                        ' Left keeps everything up to and including the ">", and
                                        ' Mid continues with the next character. The marker and
                                        ' two line breaks therefore land exactly between the last
                                        ' skipped tag and the first text.
                                        If lngBodyEnd > 0 Then
                                            lngInsertPoint = lngBodyEnd
                                            strHtmlBody = Left(strHtmlBody, lngInsertPoint) & "$Anrede$<br><br>" & Mid(strHtmlBody, lngInsertPoint + 1)
                                        Else
                                            ' If the walk ran out of ">" characters, the code
                                            ' falls back to inserting directly after the body
                                            ' start tag.
                                            lngBodyEnd = InStr(CInt(lngBodyStart), strHtmlBody, ">")
                                            strHtmlBody = Left(strHtmlBody, lngBodyEnd) & "$Anrede$<br><br>" & Mid(strHtmlBody, lngBodyEnd + 1)
                                        End If
                                    End If
                                    ' A copy of the changed HTML is also written as t1.html in the
                                    ' local temp folder before the mail body is replaced.
                                    File.WriteAllText(DRARODORGlob.DrarodorApp.DRARODORLocalTempPath & "\t1.html", strHtmlBody)
                                    activeMailItem.HTMLBody = strHtmlBody
                                End If
                            Else
                                ' For plain-text and other non-HTML mails, the marker and two line
                                ' breaks are simply put at the start of the body.
                                strHtmlBody = activeMailItem.Body
                                If InStr(strHtmlBody, "$Anrede$") <= 0 Then
                                    strHtmlBody = "$Anrede$" & vbNewLine & vbNewLine & strHtmlBody
                                    activeMailItem.Body = strHtmlBody
                                End If
                            End If
                            strHtmlBody = activeMailItem.HTMLBody
                        End If

                        ' set the control data for sending multiple emails
                        DRARODORGlob.ArchivHandlingData.MultiSendOn = True
                        ' These shared archive-handling flags mark the sends below as one
                        ' supplier-inquiry batch. MultiSendFirstEMail stays True only until the
                        ' first copy has been sent.
                        DRARODORGlob.ArchivHandlingData.MultiSendFirstEMail = True
                        DRARODORGlob.ArchivHandlingData.MultiSendAutoArchiv = False
                        DRARODORGlob.ArchivHandlingData.MultiSendAutoSchedule = False
                        DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving = Nothing
                        DRARODORGlob.ArchivHandlingData.UseDataOfFirstEmail = False
                        DRARODORGlob.ArchivHandlingData.UseUserTaskOfFirstEmail = False
                        DRARODORGlob.ArchivHandlingData.MultiEmailType = MultiEmailTypes.metSupplierInquiry

                        ' loop the supplierlist and send emails
                        Dim blnSendFailed As Boolean = False
                        ' The whole send loop shares one Try block. The first exception stops all
                        ' remaining recipients, while copies already sent stay sent.
                        Try
                            For Each recipient As COARecipientData In m_SupplierRecipients

                                ' copy the base message for the recipients
                                ' add recipient and send mail; the recipients of the base message
                                ' are removed first, as for the newsletter
                                Dim recipientMailItem As MailItem = CType(activeMailItem.Copy(), MailItem)
                                ' Outlook's Recipients collection is 1-based, so removing index 1
                                ' until the count is 0 removes every recipient inherited from the
                                ' template.
                                While recipientMailItem.Recipients.Count <> 0
                                    recipientMailItem.Recipients.Remove(1)
                                End While
                                ' Each copy gets exactly one recipient, taken from the recipient's
                                ' Email value.
                                recipientMailItem.Recipients.Add(recipient.Email)


                                strHtmlBody = recipientMailItem.HTMLBody
                                ' The replacement is done on HTMLBody for every copy. If no marker
                                ' was ever inserted (AddSalutation off), Replace changes nothing.
                                strHtmlBody = strHtmlBody.Replace("$Anrede$", recipient.Salutation)
                                recipientMailItem.HTMLBody = strHtmlBody

                                ' Each copy is saved and then sent. After the first send, the
                                ' first-email flag is cleared, so later sends are not treated as
                                ' the first mail of the batch.
                                recipientMailItem.Save()
                                recipientMailItem.Send()
                                DRARODORGlob.ArchivHandlingData.MultiSendFirstEMail = False

                            Next
                        Catch ex As System.Exception
                            ' On failure the message shows the exception text. The flags are still
                            ' reset below, but the template window is left open.
                            blnSendFailed = True
                            MsgBox(ex.Message, vbCritical)
                        End Try
                        ' reset the control data
                        DRARODORGlob.ArchivHandlingData.MultiEmailType = MultiEmailTypes.metUnknown
                        ' The flags are reset whether or not sending failed, so later single sends
                        ' are not handled as part of the batch.
                        DRARODORGlob.ArchivHandlingData.MultiSendOn = False
                        DRARODORGlob.ArchivHandlingData.MultiSendAutoArchiv = False
                        DRARODORGlob.ArchivHandlingData.MultiSendAutoSchedule = False
                        DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving = Nothing
                        DRARODORGlob.ArchivHandlingData.UseDataOfFirstEmail = False
                        DRARODORGlob.ArchivHandlingData.UseUserTaskOfFirstEmail = False

                        ' Only after a fully successful run is the template inspector closed with
                        ' olDiscard, which drops the inserted marker and any unsaved edits.
                        If Not blnSendFailed Then
                            ' close the orig supplier contact mail but don't save
                            Globals.ThisAddIn.Application.ActiveInspector().Close(OlInspectorClose.olDiscard)

                            'confirm message
                            MsgBox(DRARODORGlob.GetResourceString("ui.frmRecipients.emailsAreSent"))
                        End If
                    End If
                End If
            End If
        End Sub

#End Region


#Region "Helper Methods"
        ''' <summary>
        ''' liest die Anfrage Sup und CP Informationen ein und übernimmt sie in die Collection
        ''' </summary>
        Private Function ReadRecipients() As Boolean
            ' Reads the selection app's XML into m_SupplierRecipients. It returns True when at
            ' least one recipient passes CheckAndSetData.
            Dim myDoc As Xml.XmlDocument = New Xml.XmlDocument()
            Dim retVal As Boolean = False
            Dim newSupRecip As COARecipientData

            ' The collection is always replaced, so a missing or empty file leaves it empty rather
            ' than keeping recipients from an earlier call.
            m_SupplierRecipients = New Collection

            If File.Exists(m_RecipientsFilePath) Then
                myDoc.Load(m_RecipientsFilePath)

                ' The walk starts at the document's first child and then follows its siblings.
                ' That way the "inquiry_recipients" root is still found when an XML declaration
                ' comes before it.
                Dim nfObj As Xml.XmlNode = myDoc.FirstChild

                'Get the inquery Reipients 
                Do While Not nfObj Is Nothing
                    ' Expected shape: inquiry_recipients > recipient > supplier and contact_person
                    ' elements, each carrying its data as attributes. Elements with any other name
                    ' are skipped at every level.
                    If nfObj.Name = "inquiry_recipients" And nfObj.NodeType = Xml.XmlNodeType.Element Then

                        Dim nfrObj As Xml.XmlNode = nfObj.FirstChild
                        Dim xElem As Xml.XmlElement
                        Do While Not nfrObj Is Nothing
                            ' A new recipient object is made for each "recipient" element.
                            ' Supplier and contact-person fields are gathered into that one
                            ' object.
                            If nfrObj.Name = "recipient" And nfrObj.NodeType = Xml.XmlNodeType.Element Then

                                newSupRecip = New COARecipientData

                                Dim nfduObj = nfrObj.FirstChild
                                Do While Not nfduObj Is Nothing

                                    ' A missing attribute leaves the field at its default. If the
                                    ' same child appears twice, the later values overwrite the
                                    ' earlier ones.
                                    If nfduObj.Name = "supplier" And nfduObj.NodeType = Xml.XmlNodeType.Element Then
                                        xElem = CType(nfduObj, Xml.XmlElement)

                                        If Not (xElem.Attributes("name") Is Nothing) Then
                                            newSupRecip.SupName = xElem.Attributes("name").Value
                                        End If

                                        If Not (xElem.Attributes("salutation") Is Nothing) Then
                                            newSupRecip.SupSalutation = xElem.Attributes("salutation").Value
                                        End If

                                        If Not (xElem.Attributes("email") Is Nothing) Then
                                            newSupRecip.SupEmail = xElem.Attributes("email").Value
                                        End If

                                    End If

                                    If nfduObj.Name = "contact_person" And nfduObj.NodeType = Xml.XmlNodeType.Element Then
                                        xElem = CType(nfduObj, Xml.XmlElement)

                                        If Not (xElem.Attributes("description") Is Nothing) Then
                                            newSupRecip.CpDescription = xElem.Attributes("description").Value
                                        End If

                                        If Not (xElem.Attributes("salutation") Is Nothing) Then
                                            newSupRecip.CpSalutation = xElem.Attributes("salutation").Value
                                        End If

                                        If Not (xElem.Attributes("name") Is Nothing) Then
                                            newSupRecip.CpName = xElem.Attributes("name").Value
                                        End If

                                        If Not (xElem.Attributes("email") Is Nothing) Then
                                            newSupRecip.CpEmail = xElem.Attributes("email").Value
                                        End If

                                    End If

                                    nfduObj = nfduObj.NextSibling
                                Loop

                                ' CheckAndSetData decides whether the gathered record is kept.
                                ' Records that fail the check are left out without a message.
                                If newSupRecip.CheckAndSetData() Then
                                    m_SupplierRecipients.Add(newSupRecip)
                                End If

                            End If

                            nfrObj = nfrObj.NextSibling
                        Loop

                    End If

                    nfObj = nfObj.NextSibling
                Loop

                ' The file is deleted after a successful load, so each selection can be sent only
                ' once. A second send shows the "select recipients first" message.
                File.Delete(m_RecipientsFilePath)
            End If

            ' The result depends only on the collection count, so a file with no valid recipients
            ' gives False.
            If m_SupplierRecipients.Count > 0 Then
                retVal = True
            End If

            Return retVal
        End Function

#End Region

    End Class
End Namespace
