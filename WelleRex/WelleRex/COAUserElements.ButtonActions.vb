' Supplies the Office ribbon callbacks for the Outlook add-in: an image lookup by control Id,
' click dispatchers for explorer and inspector (compose window) buttons, a per-user visibility
' callback and the handlers behind them. An explorer click builds a fresh COAEmailData from the
' ribbon control. Most actions run only if CheckDataOkOrder passes, and they receive the
' addresses, the mail item or the order data from it. FreeItems is called at the end of the normal
' path. An inspector click dispatches only when the window's current item is a mail item or
' Nothing, and the item's COM reference is released afterwards. Ids are matched as exact,
' case-sensitive strings, so they must agree with the ribbon XML.
Imports System.Collections.Generic
Imports VB = Microsoft.VisualBasic
Imports Office = Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports DRARODORGlob = DRARODORGlobalsHelper.DRARODORGlob

Namespace WelleRex
Partial Public Class COAUserElements
    Implements Office.IRibbonExtensibility

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Stellt das Bild zu einem Ribbon Button dar
    ''' </summary>
    ''' <param name="control">Ribbon Control</param>
    ''' <returns>Bitmap</returns>
    ''' <remarks>Die Images sind in den Resourcen des Projektes zu hinterlegen
    ''' Die Funktion wird durch die Zuweisung der Funktion an "getImage" im jeweiligen
    ''' XML-Ribbon Button (getImage="RibbonButton_GetImage") aufgerufen.</remarks>
    ''' --------------------------------------------------------------------------------
    Public Function RibbonButton_GetImage(control As Office.IRibbonControl) As System.Drawing.Bitmap
        ' Starting from Nothing means any Id not listed in the Select Case, including buttons
        ' added to the XML later, yields Nothing instead of an image.
        Dim bitResult As System.Drawing.Bitmap

        bitResult = Nothing

        Select Case control.Id
            Case "COIExplorerButtonNewEmail"
                bitResult = My.Resources.Resources.neue_email
            Case "COIExplorerButtonShowInfo"
                bitResult = My.Resources.Resources.info_32
            Case "COIExplorerButtonShowArchive"
                bitResult = My.Resources.Resources.archiv_32
            ' Several Ids share one resource: all five order and process buttons use Angebot, and
            ' the customer and supplier folder buttons use Kundenordner. Replacing such a resource
            ' changes every button mapped to it.
            Case "COIExplorerButtonNewOrder"
                bitResult = My.Resources.Resources.Angebot
            Case "COIExplorerButtonNewProcess"
                bitResult = My.Resources.Resources.Angebot
            Case "COIExplorerButtonNewOrderPositions"
                bitResult = My.Resources.Resources.Angebot
            ' This Id has its own click callback further down and does not go through
            ' COIExplorerButton_OnClick.
            Case "COIExplorerButtonNewOrderPositionsSelvoraWelriRen"
                bitResult = My.Resources.Resources.Angebot
            Case "COIExplorerButtonNewProcessPositions"
                bitResult = My.Resources.Resources.Angebot
            Case "COIExplorerButtonNewLetter"
                bitResult = My.Resources.Resources.brief
            Case "COIExplorerButtonNewPhonecall"
                bitResult = My.Resources.Resources.anrufen
            Case "COIExplorerButtonOpenFolderCustomer"
                bitResult = My.Resources.Resources.Kundenordner
            Case "COIExplorerButtonOpenFolderSupplier"
                bitResult = My.Resources.Resources.Kundenordner
            Case "COIExplorerButtonOpenFolderOrder"
                bitResult = My.Resources.Resources.Auftragsordner
            Case "COIExplorerButtonOpenSchedule"
                bitResult = My.Resources.Resources.Termine
            Case "COIExplorerButtonOpenOrder"
                bitResult = My.Resources.Resources.Vorgang_bearbeiten
            Case "COIExplorerButtonOpenPrint"
                bitResult = My.Resources.Resources.Print
            Case "COIExplorerButtonArchivEmail"
                bitResult = My.Resources.Resources.In_DRARODOR_archivieren
            Case "COIExplorerButtonEmailReminderCreate"
                bitResult = My.Resources.Resources.undo_blue_32
            Case "COIExplorerButtonEmailReminderAdd"
                bitResult = My.Resources.Resources.undo_blue_32
            Case "COIExplorerButtonEmailReminderOverview"
                bitResult = My.Resources.Resources.undo_blue_32
            Case "COIExplorerButtonSettings"
                bitResult = My.Resources.Resources.settings_32
            Case "COIExplorerButtonInfo"
                bitResult = My.Resources.Resources.fragezeichen_32

            Case "COIWriteButtonInquirySelectSupplier"
                bitResult = My.Resources.Resources.favorit
            Case "COIWriteButtonInquirySend"
                bitResult = My.Resources.Resources.Email_erstellen
            Case "COIWriteButtonSendNewsletter"
                bitResult = My.Resources.Resources.Kunden_Newsletter_senden
            Case "COIWriteButtonInsertSalutation"
                bitResult = My.Resources.Resources.Anrede_einfügen
            Case "COIWriteButtonInsertTextBlock"
                bitResult = My.Resources.Resources.Textbaustein
            Case "COIWriteButtonImportTextBlocks"
                bitResult = My.Resources.Resources.Textbausteine_importieren

            Case "COIWriteButtonOpenFolderCustomer"
                bitResult = My.Resources.Resources.Kundenordner
            Case "COIWriteButtonOpenFolderSupplier"
                bitResult = My.Resources.Resources.Kundenordner
            Case "COIWriteButtonOpenFolderOrder"
                bitResult = My.Resources.Resources.Auftragsordner

            Case "COIWriteButtonMailJobDemo"
                bitResult = My.Resources.Resources.Email_Archiv
            Case "COIWriteButtonMailJobTemplate"
                bitResult = My.Resources.Resources.Email_Archiv
            Case "COIWriteButtonInfo"
                bitResult = My.Resources.Resources.fragezeichen_32
        End Select

        Return bitResult
    End Function

    ''' <summary>
    ''' Explorer ribbon click dispatcher. Each button Id goes to one Do* handler, and the email data
    ''' read from the control selects what is passed on: the external addresses string, the mail
    ''' item, or order data plus items.
    ''' </summary>
    Public Sub COIExplorerButton_OnClick(control As Office.IRibbonControl)
        Dim EmailData As COAEmailData
        Dim frmSelectProcess As FrmAskProcessType = Nothing
        Dim aryList As List(Of String)
        Dim strSelectedProcess As String

        ' A new COAEmailData is created on every click, so no selection state survives from one
        ' click to the next.
        EmailData = New COAEmailData

        DRARODORGlob.WriteLog("COAUserElements.COIExplorerButton_OnClick Start " & control.Id, 1170)

        ' A failure while reading the selection is only logged. Dispatch still continues, and
        ' CheckDataOkOrder then decides whether the gated actions run. NewEmail, ArchivEmail,
        ' Settings and Info are not gated and run even when no data could be read.
        Try
            EmailData.GetDataFromControl(control)
        Catch ex As Exception
            DRARODORGlob.WriteLog("COAUserElements.COIExplorerButton_OnClick Fehler beim Ermitteln der E-Mail Adressen " & ex.Message, 1170)
        End Try

        Select Case control.Id
            Case "COIExplorerButtonNewEmail"
                DoNewEmail()

            Case "COIExplorerButtonShowInfo"
                If EmailData.CheckDataOkOrder() = True Then
                    DoShowInfo(EmailData.ExternalAddressesString)
                End If

            Case "COIExplorerButtonShowArchive"
                If EmailData.CheckDataOkOrder() = True Then
                    DoShowArchiv(EmailData.ExternalAddressesString)
                End If

            Case "COIExplorerButtonNewOrder"
                If EmailData.CheckDataOkOrder() = True Then
                    DoNewProcess("order", EmailData.ExternalAddressesString, Nothing, Nothing, False)
                End If

            Case "COIExplorerButtonNewProcess"
                If EmailData.CheckDataOkOrder() = True Then
                    ' Hier den Prozess Typ anfordern
                    frmSelectProcess = New FrmAskProcessType
                    ' The dialog is modal, so ResultValue is read only after the user closes it.
                    frmSelectProcess.ShowDialog()
                    If String.IsNullOrWhiteSpace(frmSelectProcess.ResultValue) = False Then
                        ' Only these three values start a process. List.Contains compares exact
                        ' and case-sensitive, so a blank, cancelled or differently cased result
                        ' such as "Offer" silently does nothing.
                        aryList = New List(Of String) From {"offer", "calendar_offer", "inquiry"}
                        If aryList.Contains(frmSelectProcess.ResultValue) = True Then
                            strSelectedProcess = frmSelectProcess.ResultValue
                            DoNewProcess(strSelectedProcess, EmailData.ExternalAddressesString, Nothing, Nothing, False)
                        End If
                    End If
                    'Aufräumen
                    frmSelectProcess = Nothing
                End If

            Case "COIExplorerButtonNewOrderPositions"
                If EmailData.CheckDataOkOrder() = True Then
                    ' GetOrderData has to run before OrderData and OrderItems are read. Otherwise
                    ' DoNewProcess would receive whatever those properties hold before loading.
                    EmailData.GetOrderData()
                    DoNewProcess("order", EmailData.ExternalAddressesString, EmailData.OrderData, EmailData.OrderItems, False)
                End If

            Case "COIExplorerButtonNewProcessPositions"
                If EmailData.CheckDataOkOrder() = True Then
                    ' Hier den Prozess Typ anfordern
                    frmSelectProcess = New FrmAskProcessType
                    frmSelectProcess.ShowDialog()
                    If String.IsNullOrWhiteSpace(frmSelectProcess.ResultValue) = False Then
                        aryList = New List(Of String) From {"offer", "calendar_offer", "inquiry"}
                        If aryList.Contains(frmSelectProcess.ResultValue) = True Then
                            strSelectedProcess = frmSelectProcess.ResultValue
                            ' Order data is loaded only after a valid process type has been
                            ' chosen, so cancelling the dialog skips the lookup entirely.
                            EmailData.GetOrderData()
                            DoNewProcess(strSelectedProcess, EmailData.ExternalAddressesString, EmailData.OrderData, EmailData.OrderItems, False)
                        End If
                    End If
                    'Aufräumen
                    frmSelectProcess = Nothing
                End If

            Case "COIExplorerButtonNewLetter"
                If EmailData.CheckDataOkOrder() = True Then
                    DoNewLetter(EmailData.ExternalAddressesString)
                End If

            Case "COIExplorerButtonNewPhonecall"
                If EmailData.CheckDataOkOrder() = True Then
                    DoNewPhonecall(EmailData.ExternalAddressesString)
                End If

            Case "COIExplorerButtonOpenFolderCustomer"
                If EmailData.CheckDataOkOrder() = True Then
                    DoOpenFolderCustomer(EmailData.ExternalAddressesString)
                End If

            Case "COIExplorerButtonOpenFolderSupplier"
                If EmailData.CheckDataOkOrder() = True Then
                    DoOpenFolderSupplier(EmailData.ExternalAddressesString)
                End If

            ' The folder-order, schedule, order and print actions work on the selected mail item
            ' itself, not on its addresses.
            Case "COIExplorerButtonOpenFolderOrder"
                If EmailData.CheckDataOkOrder() = True Then
                    DoOpenFolderOrder(EmailData.EmailItem)
                End If

            Case "COIExplorerButtonOpenSchedule"
                If EmailData.CheckDataOkOrder() = True Then
                    DoOpenSchedule(EmailData.EmailItem)
                End If

            Case "COIExplorerButtonOpenOrder"
                If EmailData.CheckDataOkOrder() = True Then
                    DoOpenOrder(EmailData.EmailItem)
                End If

            Case "COIExplorerButtonOpenPrint"
                If EmailData.CheckDataOkOrder() = True Then
                    DoOpenPrint(EmailData.EmailItem)
                End If

            ' Archiving receives the raw ribbon control and reads the selection itself instead of
            ' using EmailData. EmailData is still freed afterwards.
            Case "COIExplorerButtonArchivEmail"
                DoEmailArchivingFromRibbon(control)

            Case "COIExplorerButtonSettings"
                DoSettings()

            Case "COIExplorerButtonInfo"
                DoShowAppInfo()

        End Select

        ' Habe ich Items frei gegeben?
        EmailData.FreeItems()

    End Sub

    ''' <summary>
    ''' Same flow as the order-with-positions branch above, except that the recipient comes from
    ''' OrderEmailAddress instead of ExternalAddressesString and the last argument to DoNewProcess
    ''' is True.
    ''' </summary>
    Public Sub COIExplorerButtonNewOrderPositionsSelvoraWelriRen_OnClick(control As Office.IRibbonControl)
        Dim EmailData As COAEmailData

        EmailData = New COAEmailData

        DRARODORGlob.WriteLog("COAUserElements.COIExplorerButtonNewOrderPositionsSelvoraWelriRen_OnClick Start " & control.Id, 1170)

        Try
            EmailData.GetDataFromControl(control)
        Catch ex As Exception
            DRARODORGlob.WriteLog("COAUserElements.COIExplorerButtonNewOrderPositionsSelvoraWelriRen_OnClick Fehler beim Ermitteln der E-Mail Adressen " & ex.Message, 1170)
        End Try

        ' As in the shared dispatcher, a failed GetDataFromControl is only logged, and this check
        ' alone decides whether the order is created.
        If EmailData.CheckDataOkOrder() = True Then
            EmailData.GetOrderData()
            DoNewProcess("order", EmailData.OrderEmailAddress, EmailData.OrderData, EmailData.OrderItems, True)
        End If

        ' Habe ich Items frei gegeben?
        EmailData.FreeItems()
    End Sub

    ''' <summary>
    ''' Visibility callback for the special order button. The button is shown only to one fixed user
    ''' id.
    ''' </summary>
    Public Function COIExplorerButtonNewOrderPositionsSelvoraWelriRen_GetVisible(control As Office.IRibbonControl) As Boolean
        Dim blnVisible As Boolean

        ' The comparison ignores case under the current culture, so the id matches whether it is
        ' stored in upper or lower case.
        blnVisible = DRARODORGlob.DrarodorApp.UserId.Equals("FSELVORA", StringComparison.CurrentCultureIgnoreCase)

        Return blnVisible
    End Function

    ''' <summary>
    ''' Compose-window ribbon click dispatcher. It acts only when the ribbon context is an
    ''' Inspector; any other context returns without doing anything.
    ''' </summary>
    Public Sub COIWriteButton_OnClick(control As Office.IRibbonControl)
        Dim objInspector As Outlook.Inspector
        Dim objItem As Object

        DRARODORGlob.WriteLog("COAUserElements.COIWriteButton_OnClick Start " & control.Id, 1180)
        If TypeOf control.Context Is Outlook.Inspector Then
            objInspector = CType(control.Context, Outlook.Inspector)
            If Not VB.IsNothing(objInspector) = True Then
                objItem = objInspector.CurrentItem

                ' Is binds tighter than Not, so this reads "not a MailItem and not Nothing". Such
                ' items (for example appointments) are released and the click is ignored. A
                ' Nothing item is not caught here, so the button still dispatches in that case.
                If Not TypeOf objItem Is Outlook.MailItem And Not objItem Is Nothing Then
                    If Runtime.InteropServices.Marshal.IsComObject(objItem) Then Runtime.InteropServices.Marshal.ReleaseComObject(objItem)
                    Exit Sub
                End If

                If VB.IsNothing(CType(objItem, Outlook.MailItem)) And Not objItem Is Nothing Then
                    If Runtime.InteropServices.Marshal.IsComObject(objItem) Then Runtime.InteropServices.Marshal.ReleaseComObject(objItem)
                    Exit Sub
                End If

                ' Klick auf Buttons
                Select Case control.Id
                    ' None of these handlers receives objItem. The item is only checked and
                    ' released here, so each handler has to locate the current mail on its own.
                    Case "COIWriteButtonInquirySelectSupplier"
                        DoSelectSuppliersForInquery()

                    Case "COIWriteButtonInquirySend"
                        DoSendInquery()

                    Case "COIWriteButtonSendNewsletter"
                        DoSendNewsletter()

                    Case "COIWriteButtonInsertSalutation"
                        DoInsertSalutation()

                    Case "COIWriteButtonInsertTextBlock"
                        DoInsertBoilerPlateText()

                    Case "COIWriteButtonImportTextBlocks"
                        DoImportBoilerPlateTexts()

                    Case "COIWriteButtonOpenFolderCustomer"
                        DoOpenFolderCustomerForSend()

                    Case "COIWriteButtonOpenFolderSupplier"
                        DoOpenFolderSupplierForSend()

                    Case "COIWriteButtonOpenFolderOrder"
                        DoOpenFolderOrderForSend()

                    Case "COIWriteButtonMailJobDemo"
                        DoCreateMailJobDemo()

                    Case "COIWriteButtonMailJobTemplate"
                        DoCreateMailJobTemplate()

                    Case "COIWriteButtonInfo"
                        DoShowAppInfo()

                End Select
                ' The inspector's current item is a COM object, so its reference is released once
                ' the handler has returned, to avoid holding the item open.
                If Not objItem Is Nothing Then
                    If Runtime.InteropServices.Marshal.IsComObject(objItem) Then Runtime.InteropServices.Marshal.ReleaseComObject(objItem)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up an embedded manifest resource by name, ignoring case, and returns its whole content
    ''' as text. For example, "wellerex.ribbon.xml" matches a resource named "WelleRex.Ribbon.xml".
    ''' The loop returns on the first match. If no name matches, the result is Nothing.
    ''' </summary>
    Private Shared Function GetResourceText(resourceName As String) As String
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asm.GetManifestResourceNames()
        For i As Integer = 0 To resourceNames.Length - 1
            If String.Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                ' StreamReader uses its default encoding detection, so a resource carrying a byte
                ' order mark is decoded accordingly and anything else is read as UTF-8.
                Using resourceReader As IO.StreamReader = New IO.StreamReader(asm.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If
                End Using
            End If
        Next
        Return Nothing
    End Function

    ' Ereignishandler

    Private Sub DoNewEmail()
        ' Neue Email erstellen, Signatur etc. sind automatisch
        CType(Globals.ThisAddIn.Application.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDrafts).Items.Add(Outlook.OlItemType.olMailItem), Outlook._MailItem).Display()
    End Sub

    ''' <summary>
    ''' Opens the info view for the given addresses in the external messenger. The view opens only
    ''' if the user is permitted to use the COA_FT_CallInfo function; otherwise the call does
    ''' nothing.
    ''' </summary>
    Private Sub DoShowInfo(EmailAddresses As String)
        Dim strArguments As String

        ' Hat der User Rechte auf diese Funktionalität
        If DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_CallInfo, False) = True Then
            DRARODORGlob.WriteLog("COAUserElements.DoShowInfo E-Mail-Adresses: " & EmailAddresses, 102)

            ' The addresses string is appended unquoted and unchanged, so a value X becomes the
            ' single argument "/emailList:X".
            strArguments = "/emailList:" & EmailAddresses
            DRARODORGlob.StartDRARODORMessenger("/info", strArguments, False, True)
        End If
    End Sub

End Class
End Namespace
