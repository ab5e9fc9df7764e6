' Ties Outlook's send, inspector, explorer and inbox events to an archiving workflow held in
' DRARODORGlob. Opening an unsent mail sets an instance-specific marker property. OnItemSend reads
' and removes that marker, asks whether to archive, runs COAMailArchiver and, on success,
' redirects the sent copy into an archive subfolder tagged with a timestamp ID. The ID goes into
' m_archiveTimes, and the 5-second archive timer hands it to COASendArchiveFolders until nothing
' remains; that dictionary also locks the timer flags shared with OnItemSend. A 2-second start
' timer waits for DRARODORGlob to finish initializing before it activates tabs, creates the mail
' job handler and replays pending archive changes.
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Ribbon
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools

Namespace WelleRex
''' <summary>
''' VSTO add-in entry point. It hooks sending, opened mails and explorers, runs the archive retry
''' timer and activates the ribbon tabs once DRARODORGlob is initialized.
''' </summary>
<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")>
Public NotInheritable Class ThisAddIn
    Inherits Global.Microsoft.Office.Tools.Outlook.OutlookAddInBase

    ''' <summary>
    ''' The Outlook application from Startup, also stored in DRARODORGlob.Application for other
    ''' code. It is declared WithEvents only so its Startup event is logged; OnItemSend is bound to
    ''' the designer field Application instead.
    ''' </summary>
    Private WithEvents m_Application As Microsoft.Office.Interop.Outlook.Application
    ''' <summary>
    ''' Most recent explorer, set at startup and by NewExplorer. Its InlineResponse event marks
    ''' reading-pane replies, and the start timer activates the explorer tab only when this is not
    ''' Nothing.
    ''' </summary>
    Private WithEvents m_LastExplorer As Outlook.Explorer
    ''' <summary>
    ''' Held in a field so the NewExplorer subscription stays alive for the add-in's lifetime.
    ''' </summary>
    Private WithEvents m_Explorers As Outlook.Explorers
    ''' <summary>
    ''' Last inspector whose current item was a mail. It is Nothing until the first such inspector
    ''' opens, and the inspector tab timer reads its CurrentItem.
    ''' </summary>
    Private WithEvents m_LastInspector As Outlook.Inspector
    ''' <summary>
    ''' True while m_ArchiveTimer_Elapsed is running. OnItemSend then sets m_ArchiveRestartNeeded
    ''' instead of enabling the timer, because the handler decides at its end whether the timer runs
    ''' again.
    ''' </summary>
    Private m_ArchiveTimerActive As Boolean = False
    ''' <summary>
    ''' Set by OnItemSend when a mail is registered while m_ArchiveTimer_Elapsed runs, so the
    ''' handler restarts the timer.
    ''' </summary>
    Private m_ArchiveRestartNeeded As Boolean = False
    ''' <summary>
    ''' Set by NewInspector when the opened mail carries DRARODOR.Salutations, so the salutation
    ''' dialog appears on that inspector's first Activate and not on later ones.
    ''' </summary>
    Private m_firstActivation As Boolean = False
    ''' <summary>
    ''' Salutation picked in FrmAskSalutation and written into the Word editor by
    ''' m_askSalutationTimer. A blank or whitespace value means nothing is inserted.
    ''' </summary>
    Private m_salutationToInsert As String = ""
    ''' <summary>
    ''' Archive ID (a round-trip timestamp string) mapped to the time OnItemSend registered it,
    ''' handed to every COASendArchiveFolders.ArchiveEmails call. The instance is also the lock for
    ''' m_ArchiveTimerActive and m_ArchiveRestartNeeded.
    ''' </summary>
    Private m_archiveTimes As New Dictionary(Of String, DateTime)
    ''' <summary>
    ''' EntryID of the last sent mail for which the CRM lookup ran, so reopening the same mail in a
    ''' new inspector does not call the CRM again.
    ''' </summary>
    Private m_crmLastEmailId As String = ""
    ''' <summary>
    ''' Held in a field so the NewInspector subscription stays alive.
    ''' </summary>
    Private WithEvents m_Inspectors As Outlook.Inspectors
    ''' <summary>
    ''' Archive retry timer with a 5000 ms interval. Each tick disables it first and re-enables it
    ''' only when mails remain or OnItemSend asked for a restart, so it behaves as a repeated
    ''' one-shot.
    ''' </summary>
    Private WithEvents m_ArchiveTimer As Timers.Timer
    ''' <summary>
    ''' Created anew for each salutation insertion with a 100 ms interval. Its tick disables it, so
    ''' it fires once after the Activate handler has returned.
    ''' </summary>
    Private WithEvents m_askSalutationTimer As Timers.Timer
    Private WithEvents m_ItemToArchiv As Outlook.MailItem
    ''' <summary>
    ''' Polls DRARODORGlob initialization every 2000 ms. It is re-enabled on each tick until the
    ''' initialized branch runs once.
    ''' </summary>
    Private WithEvents m_StartTimer As Timers.Timer
    ''' <summary>
    ''' Inspector whose Activate event opens the salutation dialog. NewInspector replaces it
    ''' whenever an unsent mail with salutations is opened.
    ''' </summary>
    Private WithEvents m_askSalutationInspector As Outlook.Inspector
    ''' <summary>
    ''' Ribbon object returned to Office. The timers call DRARODORGlob.Ribbon, not this field.
    ''' </summary>
    Private m_Ribbon As COAUserElements
    ''' <summary>
    ''' Inbox Items collection. It is kept in a field so the COM object and its ItemAdd subscription
    ''' are not released by garbage collection.
    ''' </summary>
    Private WithEvents m_defaultInputFolder As Outlook.Items
    ''' <summary>
    ''' Started by NewExplorer. It ticks every 200 ms until initialization has finished, then
    ''' activates the explorer tab once and stops.
    ''' </summary>
    Dim WithEvents m_activateExplorerTabTimer As Timers.Timer
    ''' <summary>
    ''' Started by NewInspector for mail items. It ticks every 200 ms until initialization has
    ''' finished, then picks the tab from the mail's Sent state.
    ''' </summary>
    Dim WithEvents m_activateInspectorTabTimer As Timers.Timer
    ''' <summary>
    ''' One COASendArchiveFolders per distinct sent-items folder, matched by name and FolderPath,
    ''' that received a redirected archived mail. Entries are only added and never removed, and the
    ''' archive timer walks all of them.
    ''' </summary>
    Dim m_SendArchiveFolders As Collection

    Private Sub ThisAddIn_BindingContextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BindingContextChanged
        DRARODORGlob.WriteSystemLog("ThisAddIn BindingContextChanged", 11)
    End Sub

    ''' <summary>
    ''' Runs from FinishInitialization via OnStartup. The archive folder collection is created first
    ''' because OnItemSend and the archive timer both assume it exists.
    ''' </summary>
    Private Sub ThisAddIn_Startup() Handles Me.Startup
        m_SendArchiveFolders = New Collection
        DRARODORGlob.WriteSystemLog("ThisAddIn Startup", 14)
        m_Application = Me.Application
        DRARODORGlob.Application = m_Application
        m_Explorers = m_Application.Explorers
        m_LastExplorer = m_Application.ActiveExplorer
        m_LastInspector = Nothing
        m_Inspectors = m_Application.Inspectors
        ' System.Timers.Timer raises Elapsed on thread-pool threads, so all timer handlers below
        ' run off Outlook's UI thread. Only the start timer is enabled here; the others wait for
        ' an explorer, inspector or archived send.
        m_StartTimer = New Timers.Timer()
        m_StartTimer.Interval = 2000
        m_StartTimer.Enabled = True
        m_activateExplorerTabTimer = New Timers.Timer()
        m_activateExplorerTabTimer.Interval = 200
        m_activateExplorerTabTimer.Enabled = False
        m_activateInspectorTabTimer = New Timers.Timer()
        m_activateInspectorTabTimer.Interval = 200
        m_activateInspectorTabTimer.Enabled = False

        m_ArchiveTimer = New Timers.Timer()
        m_ArchiveTimer.Enabled = False
        m_ArchiveTimer.Interval = 5000

        ' The inbox of the default MAPI store. Its Items collection feeds
        ' m_defaultInputFolder_ItemAdd.
        m_defaultInputFolder = Application.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items
    End Sub

    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        DRARODORGlob.WriteSystemLog("ThisAddIn Shutdown", 15)
    End Sub

    ''' <summary>
    ''' Office calls this override to obtain the ribbon implementation. The same instance is kept in
    ''' m_Ribbon.
    ''' </summary>
    Protected Overrides Function CreateRibbonExtensibilityObject() As Microsoft.Office.Core.IRibbonExtensibility
        m_Ribbon = New COAUserElements()
        Return m_Ribbon
    End Function

    Private Sub ThisAddIn_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        DRARODORGlob.WriteSystemLog("ThisAddIn Disposed", 12)
    End Sub

    Private Sub ThisAddIn_FormRegionFactoryResolve(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Outlook.FormRegionFactoryResolveEventArgs) Handles Me.FormRegionFactoryResolve
        DRARODORGlob.WriteSystemLog("ThisAddIn FormRegionFactoryResolve", 13)
    End Sub

    ''' <summary>
    ''' Bound to the designer field Application; it does nothing when an item loads.
    ''' </summary>
    Public Sub Application_ItemLoad(ByVal Item As Object) Handles Application.ItemLoad
    End Sub

    ''' <summary>
    ''' Bound to ItemSend of the designer Application field. For mails marked archivable it asks
    ''' whether to archive, archives the data through COAMailArchiver and redirects the sent copy
    ''' into the archive subfolder. Setting the ByRef Cancel to True stops the send; every cancel
    ''' path first re-adds the marker property so the next send attempt asks again.
    ''' </summary>
    Private Sub OnItemSend(ByVal Item As Object, ByRef Cancel As Boolean) Handles Application.ItemSend
        Dim mailitem As Outlook.MailItem
        Dim mailArchivable As Integer
        Dim accountHelper As New COAEmailAddressHelper

        Dim currentproperty As Outlook.ItemProperty
        Dim currentpropertyLoopIndex As Long
        Dim guid As String

        Dim ArchivQuestion As New FrmAskArchiv
        Dim resBool As Boolean
        Dim archivFolder As Outlook.MAPIFolder
        Dim existsFolder As Outlook.MAPIFolder
        Dim sendArchivFolders As COASendArchiveFolders
        Dim existsArchivFolders As Boolean
        Dim entryId As String
        Dim userAddressData As COAMailAddressData
        Dim resultOfArchiving As Long
        Dim resultOfSendCancel As Boolean
        Dim archiveEmailDataList As List(Of COAEmailDataForArchiving)
        Dim archivePackageOption As Long
        Dim firstEmail As Boolean
        Dim additionalEmail As COAEmailDataForArchiving
        Dim userUsed As Boolean
        Dim multiEmailArchivingType As COAMultiEmailArchivingType

        Try
            DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Neue E-Mail zum Archivieren", 501)
            ' Starts as False so any path that leaves early, including an exception, lets the mail
            ' go out.
            Cancel = False
            If TypeOf Item Is Outlook.MailItem Then
                DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Ist E-Mail", 502)
                mailitem = Item
                ' 0 means no archive question. Only mails carrying the instance marker with value
                ' 1 are asked about, and -1 marks an opt-out via DRARODORNotArchivable.
                mailArchivable = 0
                Try
                    ' Both scans cover indices 0 through Count - 1 and stop at the first name
                    ' match.
                    For currentpropertyLoopIndex = 0 To mailitem.ItemProperties.Count - 1
                        currentproperty = mailitem.ItemProperties.Item(currentpropertyLoopIndex)
                        If currentproperty.Name = "DRARODORNotArchivable" Then
                            DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Property DRARODORNotArchivable gefunden", 511)
                            If currentproperty.Value = 1 Then
                                mailArchivable = -1
                                Exit For
                            End If
                        End If
                    Next currentpropertyLoopIndex

                    ' The opt-out wins. With DRARODORNotArchivable = 1 the instance marker is
                    ' neither read nor removed.
                    If mailArchivable >= 0 Then
                        For currentpropertyLoopIndex = 0 To mailitem.ItemProperties.Count - 1
                            currentproperty = mailitem.ItemProperties.Item(currentpropertyLoopIndex)
                            If currentproperty.Name = "DRARODORArchivable" & DRARODORGlob.AddInData.InstanceNameProperty Then
                                DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Property " & currentproperty.Name & " gefunden", 512)
                                ' The property value is converted to Integer. Only the value 1
                                ' leads to the archive question further down.
                                mailArchivable = currentproperty.Value
                                ' The marker is removed from the outgoing mail. That is why the
                                ' cancel paths below must add it again.
                                mailitem.ItemProperties.Remove(currentpropertyLoopIndex)
                                Exit For
                            End If
                        Next currentpropertyLoopIndex
                    End If
                    DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Nach Get Property Archivable " & mailArchivable.ToString(), 504)
                Catch ex As System.Exception
                    DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Fehler bei Archivierbarkeit ermitteln: " & ex.Message, 513)
                End Try

                ' Both the application-wide permission and the per-user ArchivFromOutlook switch
                ' must be on, or the mail is sent untouched.
                If DRARODORGlob.DrarodorApp.ArchiveAllowed And DRARODORGlob.AddInData.ArchivFromOutlook Then
                    DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Archivierung eingeschaltet", 503)
                    archivFolder = mailitem.SaveSentMessageFolder()
                    ' A mail whose sent copy already targets a folder named DRARODOR_Send_Archiv
                    ' (compared case-insensitively) is not asked about again.
                    If archivFolder.Name.Equals("DRARODOR_Send_Archiv", StringComparison.InvariantCultureIgnoreCase) Then
                        mailArchivable = 0
                        DRARODORGlob.WriteLog("ThisAddIn.OnItemSend E-Mail befindet sich bereits in der Archivierung", 503)
                    End If
                    If mailArchivable = 1 Then
                        DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Archivierbar", 505)
                        ' The dialog appears for a single send or for the first mail of a
                        ' multi-send. Later mails of a multi-send reuse the stored answer in
                        ' MultiSendArchiv.
                        If Not DRARODORGlob.ArchivHandlingData.MultiSendOn Or ((DRARODORGlob.ArchivHandlingData.MultiSendOn) And (DRARODORGlob.ArchivHandlingData.MultiSendFirstEMail)) Then
                            ' Centers the question dialog on the mail's inspector window.
                            ArchivQuestion.CenterX = mailitem.GetInspector.Left + (mailitem.GetInspector.Width / 2)
                            ArchivQuestion.CenterY = mailitem.GetInspector.Top + (mailitem.GetInspector.Height / 2)
                            ArchivQuestion.ShowDialog()
                            ' ResultValue 1 means archive. The else branch further down treats -3
                            ' as "cancel sending", and any other value sends without archiving.
                            resBool = (ArchivQuestion.ResultValue = 1)
                            If DRARODORGlob.ArchivHandlingData.MultiSendOn Then
                                DRARODORGlob.ArchivHandlingData.MultiSendArchiv = resBool
                                ' The auto-archive question comes only after a yes in a
                                ' multi-send. The user-task question follows only when
                                ' auto-archive was accepted and the batch is a supplier inquiry.
                                If resBool AndAlso MsgBox(DRARODORGlob.GetResourceString("ui.multiEmail.askAutoArchiv"), vbQuestion + vbYesNo) = vbYes Then
                                    DRARODORGlob.ArchivHandlingData.MultiSendAutoArchiv = True
                                    If DRARODORGlob.ArchivHandlingData.MultiEmailType = MultiEmailTypes.metSupplierInquiry AndAlso MsgBox(DRARODORGlob.GetResourceString("ui.multiEmail.askCreateUserTask"), vbQuestion + vbYesNo) = vbYes Then
                                        DRARODORGlob.ArchivHandlingData.MultiSendAutoSchedule = True
                                    End If
                                End If
                            End If
                        Else
                            resBool = DRARODORGlob.ArchivHandlingData.MultiSendArchiv
                        End If
                        If resBool Then
                            ' When the archive tool is missing, the send is cancelled and resBool
                            ' becomes False. The later else branch then only logs, because
                            ' ResultValue is 1, not -3.
                            If Not DRARODORGlob.CheckArchiveToolExists Then
                                currentproperty = mailitem.ItemProperties.Add("DRARODORArchivable" & DRARODORGlob.AddInData.InstanceNameProperty, OlUserPropertyType.olInteger)
                                currentproperty.Value = 1
                                Cancel = True
                                resBool = False
                                DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Versenden abgebrochen da DRARODOROutlookArchivierung.exe nicht vorhanden ist.", 521)
                                MsgBox(DRARODORGlob.GetResourceString("ui.archive.errorMissingTool"), MsgBoxStyle.Critical, "WelleRex")
                            End If
                        End If
                        If resBool Then
                            DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Nach positiver Archivierungsabfrage", 506)

                            Dim archiver As New COAMailArchiver
                            entryId = CType(Item, Outlook.MailItem).EntryID
                            DRARODORGlob.WriteLog($"ThisAddIn.OnItemSend EntryId: {entryId}", 507)
                            userAddressData = COAEmailAddressHelper.GetUserAddress()
                            If Not IsNothing(CType(Item, Outlook.MailItem).SendUsingAccount) Then
                                userAddressData = accountHelper.GetAccountAddress(CType(Item, Outlook.MailItem).SendUsingAccount)
                            End If
                            ' A round-trip ("o") timestamp of the send time. It is the archive ID
                            ' stored in the mail property and used as the m_archiveTimes key.
                            guid = Now.ToString("o")
                            archiveEmailDataList = New List(Of COAEmailDataForArchiving)
                            ' Package option 0 unless a multi-send runs with auto-archive: then 1
                            ' for a supplier inquiry and 2 for a customer newsletter.
                            archivePackageOption = 0
                            firstEmail = True
                            If DRARODORGlob.ArchivHandlingData.MultiSendOn And DRARODORGlob.ArchivHandlingData.MultiSendAutoArchiv Then
                                If DRARODORGlob.ArchivHandlingData.MultiEmailType = MultiEmailTypes.metSupplierInquiry Then
                                    archivePackageOption = 1
                                ElseIf DRARODORGlob.ArchivHandlingData.MultiEmailType = MultiEmailTypes.metCustomerNewsletter Then
                                    archivePackageOption = 2
                                End If
                            End If
                            ' Mails after the first in a multi-send are flagged as not first,
                            ' which enables the data copy below for supplier inquiries.
                            If DRARODORGlob.ArchivHandlingData.MultiSendOn And Not DRARODORGlob.ArchivHandlingData.MultiSendFirstEMail Then
                                firstEmail = False
                            End If
                            additionalEmail = New COAEmailDataForArchiving(entryId, guid, userAddressData, firstEmail, archivePackageOption)
                            additionalEmail.CreateUserTask = DRARODORGlob.ArchivHandlingData.MultiSendAutoSchedule
                            userUsed = False
                            ' Follow-up mails of a supplier-inquiry multi-send can inherit the
                            ' first mail's order fields and user task. userUsed is True only when
                            ' the order fields were copied.
                            If DRARODORGlob.ArchivHandlingData.MultiSendOn And DRARODORGlob.ArchivHandlingData.MultiEmailType = MultiEmailTypes.metSupplierInquiry And Not firstEmail Then
                                If DRARODORGlob.ArchivHandlingData.UseDataOfFirstEmail And DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving IsNot Nothing Then
                                    additionalEmail.OrderNoRep = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.OrderNoRep
                                    additionalEmail.OrderOfferType = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.OrderOfferType
                                    additionalEmail.OrderSerialNo = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.OrderSerialNo
                                    additionalEmail.OrderYear = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.OrderYear
                                    userUsed = True
                                End If
                                ' Copies the first mail's task field by field into
                                ' additionalEmail.UserTask. This requires both the first mail's
                                ' data and its UserTask to exist.
                                If DRARODORGlob.ArchivHandlingData.UseUserTaskOfFirstEmail AndAlso DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving IsNot Nothing AndAlso DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask IsNot Nothing Then
                                    additionalEmail.CreateUserTask = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.CreateUserTask
                                    additionalEmail.UserTask.UserCode = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.UserCode
                                    additionalEmail.UserTask.JobName = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.JobName
                                    additionalEmail.UserTask.Category = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Category
                                    additionalEmail.UserTask.Status = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Status
                                    additionalEmail.UserTask.Priority = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Priority
                                    additionalEmail.UserTask.StartDate = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.StartDate
                                    additionalEmail.UserTask.DueDate = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.DueDate
                                    additionalEmail.UserTask.PercentDone = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.PercentDone
                                    additionalEmail.UserTask.Finished = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Finished
                                    additionalEmail.UserTask.OrderNoRep = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.OrderNoRep
                                    additionalEmail.UserTask.OrderId = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.OrderId
                                    additionalEmail.UserTask.Color1 = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Color1
                                    additionalEmail.UserTask.Color2 = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Color2
                                    additionalEmail.UserTask.Flag1 = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Flag1
                                    additionalEmail.UserTask.Flag2 = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Flag2
                                    additionalEmail.UserTask.Flag3 = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Flag3
                                    additionalEmail.UserTask.Flag4 = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Flag4
                                    additionalEmail.UserTask.Flag5 = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Flag5
                                    additionalEmail.UserTask.Flag6 = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Flag6
                                    additionalEmail.UserTask.Flag7 = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Flag7
                                    additionalEmail.UserTask.Flag8 = DRARODORGlob.ArchivHandlingData.FirstEmailDataForArchiving.UserTask.Flag8
                                End If
                            End If
                            ' The mail joins the list only if its data could be read. Otherwise
                            ' DoArchiveFromList receives an empty list, and the result is still
                            ' read back into additionalEmail.
                            If additionalEmail.ReadDataFromMailItem(mailitem, False, False) Then
                                archiveEmailDataList.Add(additionalEmail)
                            End If
                            ' Maps the multi-send type onto the archiver's type enum. A plain
                            ' single send stays meatNone.
                            multiEmailArchivingType = COAMultiEmailArchivingType.meatNone
                            If DRARODORGlob.ArchivHandlingData.MultiSendOn And DRARODORGlob.ArchivHandlingData.MultiEmailType = MultiEmailTypes.metSupplierInquiry Then
                                multiEmailArchivingType = COAMultiEmailArchivingType.meatSupplerInquiry
                            ElseIf DRARODORGlob.ArchivHandlingData.MultiSendOn And DRARODORGlob.ArchivHandlingData.MultiEmailType = MultiEmailTypes.metCustomerNewsletter Then
                                multiEmailArchivingType = COAMultiEmailArchivingType.meatCustomerNewsletter
                            End If
                            ' Archives only the data (aoOnlyData) and passes the sender address.
                            ' The auto flag is True only for a multi-send with auto-archive.
                            Dim archiveResults As COAArchiveResults = archiver.DoArchiveFromList(mailitem.Application, archiveEmailDataList, COAArchiveOption.aoOnlyData, userAddressData.Address, userUsed, DRARODORGlob.ArchivHandlingData.MultiSendOn And DRARODORGlob.ArchivHandlingData.MultiSendAutoArchiv, multiEmailArchivingType)
                            DRARODORGlob.WriteLog($"ThisAddIn.OnItemSend Nach DoArchiveFromList", 506)
                            archiveResults.SetResultValuesToEmailData(additionalEmail)
                            resultOfArchiving = additionalEmail.ArchiveResult
                            DRARODORGlob.WriteLog($"ThisAddIn.OnItemSend archivResult: {resultOfArchiving}", 506)
                            ' Bit 0x10 of the result is a separate flag that is split off before
                            ' the value is compared. Example: 0x11 (17) gives resultOfSendCancel
                            ' True and a result of 1, so the mail gets DRARODORMustFlagId; 0x12
                            ' (18) gives 2 and DRARODORMustArchiveId.
                            resultOfSendCancel = (resultOfArchiving And &H10) = &H10
                            If resultOfSendCancel Then
                                resultOfArchiving -= &H10
                            End If
                            ' Results 1, 2 and 5 redirect the sent copy into the archive
                            ' subfolder. Result 3 cancels the send, and any other value sends
                            ' normally without redirection.
                            If ((resultOfArchiving = 2) Or (resultOfArchiving = 1) Or (resultOfArchiving = 5)) Then
                                DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Nach Archivierung OK", 507)
                                ' The current sent folder becomes the parent of the archive
                                ' subfolder and the DefaultFolder of its COASendArchiveFolders
                                ' entry.
                                archivFolder = mailitem.SaveSentMessageFolder()
                                existsFolder = Nothing
                                ' The subfolder name is compared case-insensitively through UCase.
                                ' If several subfolders match, the last one found is used.
                                For Each innerFolder As Outlook.MAPIFolder In archivFolder.Folders
                                    If UCase(innerFolder.Name) = UCase(DRARODORGlob.AddInData.FolderNameSendArchiv) Then
                                        DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Ordner " & DRARODORGlob.AddInData.FolderNameSendArchiv & " gefunden", 506)
                                        existsFolder = innerFolder
                                    End If
                                Next innerFolder
                                If existsFolder Is Nothing Then
                                    ' The subfolder is created under the sent folder on first use.
                                    existsFolder = archivFolder.Folders.Add(DRARODORGlob.AddInData.FolderNameSendArchiv)
                                    DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Ordner " & DRARODORGlob.AddInData.FolderNameSendArchiv & " angelegt", 506)
                                End If
                                If Not existsFolder Is Nothing Then
                                    ' The sent copy of this mail is saved into the archive
                                    ' subfolder instead of the normal sent folder.
                                    mailitem.SaveSentMessageFolder = existsFolder
                                    DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Ordner " & DRARODORGlob.AddInData.FolderNameSendArchiv & " in Email gesetzt", 506)
                                    existsArchivFolders = False
                                    ' Avoids a second entry for the same sent folder. Two folders
                                    ' count as the same only when both Name and FolderPath are
                                    ' equal.
                                    For Each sendArchivFolders In m_SendArchiveFolders
                                        If sendArchivFolders.DefaultFolder.Name = archivFolder.Name And _
                                            sendArchivFolders.DefaultFolder.FolderPath = archivFolder.FolderPath Then
                                            existsArchivFolders = True
                                            DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Folder Klasse in liste gefunden", 506)
                                        End If
                                    Next sendArchivFolders
                                    If Not existsArchivFolders Then
                                        sendArchivFolders = New COASendArchiveFolders
                                        sendArchivFolders.DefaultFolder = archivFolder
                                        sendArchivFolders.ArchiveFolder = existsFolder
                                        ' Added without a key. Duplicates are prevented only by
                                        ' the scan above.
                                        m_SendArchiveFolders.Add(sendArchivFolders, )
                                        DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Folder Klasse neu angelegt", 506)
                                    End If
                                    ' Result 2 takes precedence over the 0x10 flag. A stripped
                                    ' value of 2 always gets DRARODORMustArchiveId, even when the
                                    ' flag was set.
                                    If resultOfArchiving = 2 Then
                                        DRARODORGlob.WriteLog("ThisAddIn.OnItemSend füge Property hinzu: DRARODORMustArchiveId", 506)
                                        currentproperty = mailitem.ItemProperties.Add("DRARODORMustArchiveId", OlUserPropertyType.olText)
                                        DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Property hinzugefügt", 506)
                                    ElseIf resultOfSendCancel Then
                                        DRARODORGlob.WriteLog("ThisAddIn.OnItemSend füge Property hinzu: DRARODORMustFlagId", 506)
                                        currentproperty = mailitem.ItemProperties.Add("DRARODORMustFlagId", OlUserPropertyType.olText)
                                        DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Property hinzugefügt", 506)
                                    Else
                                        DRARODORGlob.WriteLog("ThisAddIn.OnItemSend füge Property hinzu: DRARODORMustSetIgnoredId", 506)
                                        currentproperty = mailitem.ItemProperties.Add("DRARODORMustSetIgnoredId", OlUserPropertyType.olText)
                                        DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Property hinzugefügt", 506)
                                    End If
                                    ' The chosen property carries the archive ID, which the
                                    ' archive timer and COASendArchiveFolders pair with the entry
                                    ' in m_archiveTimes.
                                    currentproperty.Value = guid
                                    ' Under the lock, the ID is registered and the timer is
                                    ' enabled unless a tick is running. Example: during a tick,
                                    ' Enabled is False and m_ArchiveTimerActive is True, so only
                                    ' m_ArchiveRestartNeeded is set, and the tick's final block
                                    ' re-enables the timer even when it found zero remaining
                                    ' mails.
                                    SyncLock m_archiveTimes
                                        m_archiveTimes.Add(guid, DateAndTime.Now)
                                        If Not m_ArchiveTimer.Enabled And Not m_ArchiveTimerActive Then
                                            m_ArchiveTimer.Enabled = True
                                        ElseIf m_ArchiveTimerActive Then
                                            m_ArchiveRestartNeeded = True
                                        End If
                                    End SyncLock
                                    DRARODORGlob.WriteLog($"ThisAddIn.OnItemSend Merker in E-Mail zum Archivieren gesetzt ID: {guid}", 506)
                                Else
                                    ' Shown when no archive subfolder could be obtained. The mail
                                    ' is still sent, but into the normal sent folder.
                                    MsgBox(String.Format(DRARODORGlob.GetResourceString("ui.message.emailSend.archivNotPossible"), DRARODORGlob.AddInData.FolderNameSendArchiv))
                                End If
                            ElseIf resultOfArchiving = 3 Then
                                ' Result 3 from the archiver stops the send and restores the
                                ' marker, so the user is asked again on the next send.
                                currentproperty = mailitem.ItemProperties.Add("DRARODORArchivable" & DRARODORGlob.AddInData.InstanceNameProperty, OlUserPropertyType.olInteger)
                                currentproperty.Value = 1
                                Cancel = True
                                DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Versenden abgebrochen aus Archivierung", 521)
                            End If
                            DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Nach Archivierung", 507)
                        Else
                            ' A -3 from the dialog cancels sending and restores the marker. Any
                            ' other non-archive answer lets the mail go out unarchived.
                            If ArchivQuestion.ResultValue = -3 Then
                                currentproperty = mailitem.ItemProperties.Add("DRARODORArchivable" & DRARODORGlob.AddInData.InstanceNameProperty, OlUserPropertyType.olInteger)
                                currentproperty.Value = 1
                                Cancel = True
                                DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Versenden abgebrochen", 520)
                            Else
                                DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Keine Archivierung", 530)
                            End If
                        End If
                    End If

                End If
            End If
        Catch ex As System.Exception
            ' Errors are only logged. Cancel keeps the value it had when the exception occurred,
            ' so the mail is sent unless a cancel path had already run.
            DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Fehler bei Archivierung: " & ex.Message, 510)
        End Try
    End Sub

    ''' <summary>
    ''' Tracks the newest explorer so its InlineResponse is handled, then starts the tab timer,
    ''' which waits for initialization.
    ''' </summary>
    Sub m_Explorers_NewExplorer(ByVal Explorer As Outlook.Explorer) Handles m_Explorers.NewExplorer
        m_LastExplorer = Explorer
        m_activateExplorerTabTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Marks unsent inline replies in the reading pane as archivable, as NewInspector does for
    ''' opened windows. This happens only after initialization and only with ArchivFromOutlook on.
    ''' </summary>
    Sub m_LastExplorer_InlineResponse(ByVal Item As Object) Handles m_LastExplorer.InlineResponse
        Dim mailitem As Outlook.MailItem

        If (DRARODORGlob.IsInitalized) Then
            If DRARODORGlob.AddInData.ArchivFromOutlook Then
                If TypeOf Item Is Outlook.MailItem Then
                    mailitem = Item
                    If Not IsNothing(mailitem) Then
                        If Not mailitem.Sent Then
                            mailitem.ItemProperties.Add("DRARODORArchivable" & DRARODORGlob.AddInData.InstanceNameProperty, OlUserPropertyType.olInteger).Value = 1
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles every new inspector. Unsent mails get the archive marker and may queue the
    ''' salutation dialog. Sent mails may open the CRM for their counterpart address. Only mail
    ''' items update m_LastInspector and start the tab timer.
    ''' </summary>
    Sub m_Explorers_NewInspector(ByVal Inspector As Outlook.Inspector) Handles m_Inspectors.NewInspector
        Dim property_ As Outlook.ItemProperty
        Dim loopIndex As Integer
        Dim accountHelper As New COAEmailAddressHelper
        Dim tmpObject As Object
        Dim mailitem As Outlook.MailItem

        DRARODORGlob.WriteSystemLog("ThisAddIn m_Explorers_NewInspector Start", 13)

        tmpObject = Inspector.CurrentItem
        If TypeOf tmpObject Is Outlook.MailItem Then
            mailitem = tmpObject
            If Not IsNothing(mailitem) Then
                If Not mailitem.Sent Then
                    ' The marker is added each time an unsent mail opens in an inspector. It is
                    ' the value OnItemSend reads and removes when the mail is sent.
                    property_ = mailitem.ItemProperties.Add("DRARODORArchivable" & DRARODORGlob.AddInData.InstanceNameProperty, OlUserPropertyType.olInteger)
                    property_.Value = 1
                    DRARODORGlob.WriteLog("m_Explorers_NewInspector Nach Set Property Archivable " & property_.Name & " " & property_.Value.ToString(), 1504)
                    For loopIndex = 0 To mailitem.ItemProperties.Count - 1
                        property_ = mailitem.ItemProperties.Item(loopIndex)
                        ' The dialog itself is deferred to the inspector's first Activate. Here
                        ' the inspector is only remembered and m_firstActivation is set.
                        If property_.Name.Equals("DRARODOR.Salutations", StringComparison.InvariantCultureIgnoreCase) Then
                            m_askSalutationInspector = Inspector
                            m_firstActivation = True
                            Exit For
                        End If
                    Next loopIndex
                ElseIf DRARODORGlob.IsInitalized AndAlso DRARODORGlob.AddInData.CrmShowOnOpenEmail AndAlso m_crmLastEmailId <> mailitem.EntryID Then
                    m_crmLastEmailId = mailitem.EntryID
                    If DRARODORGlob.DrarodorCrmAvailable Then
                        Dim modifyData As New COAEmailData
                        Try
                            Dim outlApp As Outlook.Application = Nothing
                            outlApp = mailitem.Application
                            Dim senderAddress As String
                            Dim emailAddresses As New List(Of String)
                            ' Collects the SMTP addresses of all session accounts (a 1-based
                            ' collection), lowercased for comparison.
                            For i = 1 To outlApp.Session.Accounts.Count
                                emailAddresses.Add(outlApp.Session.Accounts.Item(i).SmtpAddress.ToLower)
                            Next
                            modifyData.GetDataFromMailItem(mailitem)
                            senderAddress = modifyData.SenderAddress
                            ' If the user sent the mail, the counterpart is the first recipient
                            ' instead of the sender. Example: opening an item from Sent Items
                            ' looks up its first recipient.
                            If emailAddresses.Contains(senderAddress.ToLower) Then
                                senderAddress = modifyData.FirstRecipientAddress
                            End If
                            If Not DRARODORGlob.CallCrmByMailAddress(senderAddress) Then
                                MsgBox(DRARODORGlob.GetResourceString("ui.callCrmByEmailAddress.crmCannotBeOpened"), MsgBoxStyle.Critical, "WelleRex")
                            End If
                        Catch ex As System.Exception
                            MsgBox(DRARODORGlob.GetResourceString("ui.callCrmByEmailAddress.emailAddressesCannotBeFound"), MsgBoxStyle.Information, "WelleRex")
                        End Try
                    End If
                End If
                m_LastInspector = Inspector
                m_activateInspectorTabTimer.Enabled = True
            End If
        End If
        ' Releases the runtime wrapper for CurrentItem once it is no longer used in this handler.
        ' mailitem points to the same wrapper, so it must not be used after this.
        If tmpObject IsNot Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(tmpObject) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(tmpObject)
        End If
        DRARODORGlob.WriteSystemLog("ThisAddIn m_Explorers_NewInspector End", 13)
    End Sub

#Region "m-Timer"

    ''' <summary>
    ''' Each tick disables the timer and marks itself active, then lets every COASendArchiveFolders
    ''' process the IDs in m_archiveTimes. The remaining counts are summed to decide whether to tick
    ''' again.
    ''' </summary>
    Sub m_ArchiveTimer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles m_ArchiveTimer.Elapsed
        Dim sendArchivFolders As COASendArchiveFolders
        Dim nRemain As Long
        m_ArchiveTimerActive = True
        m_ArchiveTimer.Enabled = False
        DRARODORGlob.WriteLog("ThisAddIn.m_ArchiveTimer_Elapsed start", 506)

        nRemain = 0
        Try
            If Not m_SendArchiveFolders Is Nothing Then
                DRARODORGlob.WriteLog("ThisAddIn.m_ArchiveTimer_Elapsed Liste mit Verzeichnissen zum Archivieren vorhanden", 506)
                If m_SendArchiveFolders.Count > 0 Then
                    DRARODORGlob.WriteLog($"ThisAddIn.m_ArchiveTimer_Elapsed {m_SendArchiveFolders.Count} Verzeichnisse in Liste", 506)
                    For Each sendArchivFolders In m_SendArchiveFolders
                        ' ArchiveEmails reports its remaining count through the ByRef argument.
                        ' Example: two folders reporting 1 and 0 give nRemain 1, so the timer
                        ' restarts.
                        Dim nRemain1 As Long = 0
                        ' The lock is taken per folder so OnItemSend can register new IDs between
                        ' folders.
                        SyncLock m_archiveTimes
                            sendArchivFolders.ArchiveEmails(m_Application, m_archiveTimes, nRemain1)
                        End SyncLock
                        nRemain += nRemain1
                    Next sendArchivFolders
                Else
                    DRARODORGlob.WriteLog("ThisAddIn.m_ArchiveTimer_Elapsed keine Verzeichnisse in Liste", 506)
                End If
            Else
                DRARODORGlob.WriteLog("ThisAddIn.m_ArchiveTimer_Elapsed Liste ist nothing", 506)
            End If
        Catch ex As System.Exception
            DRARODORGlob.WriteLog("ThisAddIn.OnItemSend Fehler bei Archivierung: " & ex.Message, 510)
        End Try
        DRARODORGlob.WriteLog($"ThisAddIn.m_ArchiveTimer_Elapsed Wartende E-Mails: {nRemain}", 506)
        ' Restart and flag reset happen under the same lock OnItemSend uses, so a registration
        ' either sees the tick active and sets the restart flag, or sees it finished and enables
        ' the timer itself.
        SyncLock m_archiveTimes
            If nRemain > 0 Or m_ArchiveRestartNeeded Then
                ' The interval is set back to 5000 ms before re-enabling.
                m_ArchiveTimer.Interval = 5000
                m_ArchiveTimer.Enabled = True
                DRARODORGlob.WriteLog("ThisAddIn.m_ArchiveTimer_Elapsed wieder gestartet", 506)
            Else
                DRARODORGlob.WriteLog("ThisAddIn.m_ArchiveTimer_Elapsed nicht wieder gestartet", 506)
            End If
            m_ArchiveRestartNeeded = False
            m_ArchiveTimerActive = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' Fires once 100 ms after the dialog. It replaces the current Word selection with the
    ''' salutation plus a line break, then collapses the selection to its end so typing continues
    ''' after the inserted text.
    ''' </summary>
    Private Sub m_askSalutationTimer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles m_askSalutationTimer.Elapsed
        m_askSalutationTimer.Enabled = False
        If Not String.IsNullOrWhiteSpace(m_salutationToInsert) Then
            Dim selection1 = CType(m_askSalutationInspector.WordEditor, Word.Document).Application.Selection
            selection1.Text = m_salutationToInsert & vbCrLf
            selection1.Start = selection1.End
        End If
    End Sub

    ''' <summary>
    ''' Runs the salutation dialog on the first activation after NewInspector queued it. It collects
    ''' every DRARODOR.Salutations value, removes those properties from the mail and starts the
    ''' insert timer when a salutation was chosen.
    ''' </summary>
    Private Sub m_askSalutationInspector_Activate() Handles m_askSalutationInspector.Activate
        Dim currentProperty As Outlook.ItemProperty
        Dim mailItem As Outlook.MailItem
        Dim loopIndex As Long
        Dim tmpObject As Object
        Dim salutations As List(Of String)
        Dim tmpValue As String
        Dim salutationList As List(Of String)

        If m_firstActivation Then
            ' Cleared before the dialog is shown, so further Activate events of this inspector,
            ' including one raised when the modal dialog closes, do nothing.
            m_firstActivation = False
            m_salutationToInsert = ""
            tmpObject = m_askSalutationInspector.CurrentItem
            If TypeOf tmpObject Is Outlook.MailItem Then
                mailItem = tmpObject
                If Not IsNothing(mailItem) Then
                    salutations = New List(Of String)
                    ' Walks backwards so removing the property at loopIndex does not shift indices
                    ' that are still to be visited.
                    For loopIndex = mailItem.ItemProperties.Count - 1 To 0 Step -1
                        currentProperty = mailItem.ItemProperties.Item(loopIndex)
                        tmpValue = Nothing
                        If currentProperty.Name.Equals("DRARODOR.Salutations", StringComparison.InvariantCultureIgnoreCase) Then
                            tmpValue = CType(currentProperty.Value, String)
                            mailItem.ItemProperties.Remove(loopIndex)
                        End If
                        If tmpValue IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(tmpValue) Then
                            ' Values are split on the separator "#@#@#", and repeated entries are
                            ' kept once in first-seen order. Example: "A#@#@#B#@#@#A" gives A, B.
                            ' A trailing separator adds an empty entry.
                            salutationList = Split(tmpValue, "#@#@#", , CompareMethod.Text).ToList()
                            For Each salutation As String In salutationList
                                If Not salutations.Contains(salutation) Then
                                    salutations.Add(salutation)
                                End If
                            Next salutation
                        End If
                    Next loopIndex
                    If salutations.Count > 0 Then
                        Dim frmSalutation As New FrmAskSalutation
                        frmSalutation.Salutations = salutations
                        frmSalutation.TopLevel = True
                        frmSalutation.ShowDialog()
                        ' Only an OK result sets the salutation. Cancelling leaves it empty, so no
                        ' timer is started.
                        If frmSalutation.DialogResult = Windows.Forms.DialogResult.OK Then
                            m_salutationToInsert = frmSalutation.SelectedSalutation
                        End If
                    End If
                    If Not String.IsNullOrWhiteSpace(m_salutationToInsert) Then
                        m_askSalutationTimer = New Timers.Timer
                        m_askSalutationTimer.Interval = 100
                        m_askSalutationTimer.Enabled = True
                    End If
                End If
            End If
            If tmpObject IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(tmpObject) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(tmpObject)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Waits for DRARODORGlob initialization. While it has not started, the ribbon is invalidated
    ''' with refreshFromTimer set and the timer is re-armed. Once it has finished, the one-time
    ''' setup runs and the timer stays off. While it is running, the tick just re-arms.
    ''' </summary>
    Private Sub m_StartTimer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles m_StartTimer.Elapsed
        Dim err As System.Exception
        Dim e2 As System.Exception

        DRARODORGlob.WriteSystemLog("m_StartTimer_Elapsed Start", 2010)
        m_StartTimer.Enabled = False
        DRARODORGlob.WriteSystemLog($"m_StartTimer_Elapsed IsInitalized:{DRARODORGlob.IsInitalized}, InitalizeRunning:{DRARODORGlob.InitalizeRunning}", 2011)
        If (Not DRARODORGlob.IsInitalized) And (Not DRARODORGlob.InitalizeRunning) Then
            Try
                If DRARODORGlob.Ribbon IsNot Nothing Then

                    DRARODORGlob.WriteSystemLog("m_StartTimer_Elapsed Set Refresh", 2012)
                    DRARODORGlob.refreshFromTimer = True
                    DRARODORGlob.Ribbon.Invalidate()
                Else
                    DRARODORGlob.WriteSystemLog("m_StartTimer_Elapsed DRARODORGlob.Ribbon is nothing", 2013)
                End If
            Catch err
                ' Logs the exception and each inner exception. In this branch the timer is
                ' re-armed afterwards regardless of the error.
                e2 = err
                Do While e2 IsNot Nothing
                    DRARODORGlob.WriteSystemLog("m_StartTimer_Elapsed, Fehler: " & e2.Message, 25113)
                    e2 = e2.InnerException
                Loop
            End Try
            DRARODORGlob.WriteSystemLog("m_StartTimer_Elapsed aktiviere Timer", 2013)
            m_StartTimer.Enabled = True
        ElseIf (DRARODORGlob.IsInitalized) And (Not DRARODORGlob.InitalizeRunning) Then
            Try
                If DRARODORGlob.Ribbon IsNot Nothing Then
                    DRARODORGlob.WriteSystemLog("m_StartTimer_Elapsed Set Refresh", 2014)
                    DRARODORGlob.refreshFromTimer = True
                    DRARODORGlob.Ribbon.Invalidate()
                    DRARODORGlob.WriteSystemLog($"m_StartTimer_Elapsed AddInAllowed:{DRARODORGlob.DrarodorApp.AddInAllowed}", 2015)
                    ' The tabs, the mail job handler and the replay of pending archive changes all
                    ' depend on AddInAllowed. If it is False, none of them runs and the timer is
                    ' not restarted.
                    If DRARODORGlob.DrarodorApp.AddInAllowed Then
                        If m_LastExplorer IsNot Nothing AndAlso DRARODORGlob.AddInData.ActivateDRARODORTabInMainView Then
                            DRARODORGlob.Ribbon.ActivateTab("COIExplorerTabDRARODOR")
                        End If
                        If m_LastInspector IsNot Nothing AndAlso DRARODORGlob.AddInData.ActivateDRARODORTabInNewEmailView Then
                            DRARODORGlob.Ribbon.ActivateTab("COIWriteTabDRARODOR")
                        End If
                        MailJobHelper.MailJobHandler = New COAMailJobHandler
                        ChangeArchivedEmails()
                    End If
                Else
                    DRARODORGlob.WriteSystemLog("m_StartTimer_Elapsed DRARODORGlob.Ribbon is nothing", 2017)
                End If
            Catch err
                ' An error in the initialized branch is logged, and the timer is not re-enabled,
                ' so this branch never retries.
                e2 = err
                Do While e2 IsNot Nothing
                    DRARODORGlob.WriteSystemLog("m_StartTimer_Elapsed, Fehler: " & e2.Message, 25117)
                    e2 = e2.InnerException
                Loop
            End Try
        Else
            DRARODORGlob.WriteSystemLog("m_StartTimer_Elapsed aktiviere Timer", 2018)
            m_StartTimer.Enabled = True
        End If
        DRARODORGlob.WriteSystemLog("m_StartTimer_Elapsed End", 2019)
    End Sub

    Private Sub m_Application_Startup() Handles m_Application.Startup
        DRARODORGlob.WriteSystemLog("m_Application Startup", 2000)
    End Sub

    ''' <summary>
    ''' Keeps ticking every 200 ms until initialization is complete, then disables itself. The tab
    ''' is activated only when ActivateDRARODORTabInMainView is set.
    ''' </summary>
    Private Sub m_activateExplorerTabTimer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles m_activateExplorerTabTimer.Elapsed
        If DRARODORGlob.IsInitalized And Not DRARODORGlob.InitalizeRunning Then
            m_activateExplorerTabTimer.Enabled = False
            If DRARODORGlob.AddInData.ActivateDRARODORTabInMainView Then
                DRARODORGlob.Ribbon.ActivateTab("COIExplorerTabDRARODOR")
            End If
        End If
    End Sub

    ''' <summary>
    ''' An unsent mail gets the write tab when ActivateDRARODORTabInNewEmailView is set. A sent mail
    ''' gets the explorer tab when ActivateDRARODORTabInSingleEmailView is set.
    ''' </summary>
    Private Sub m_activateInspectorTabTimer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles m_activateInspectorTabTimer.Elapsed
        Dim mailitem As Outlook.MailItem
        Dim tmpObject As Object = Nothing

        ' Read only once initialization has finished, after the timer is disabled, and released
        ' at the end of the tick.
        If DRARODORGlob.IsInitalized And Not DRARODORGlob.InitalizeRunning Then
            m_activateInspectorTabTimer.Enabled = False
            ' m_LastInspector is always set before this timer is enabled in NewInspector.
            tmpObject = m_LastInspector.CurrentItem
            If TypeOf tmpObject Is Outlook.MailItem Then
                mailitem = tmpObject
                If Not mailitem.Sent And DRARODORGlob.AddInData.ActivateDRARODORTabInNewEmailView Then
                    DRARODORGlob.Ribbon.ActivateTab("COIWriteTabDRARODOR")
                ElseIf mailitem.Sent And DRARODORGlob.AddInData.ActivateDRARODORTabInSingleEmailView Then
                    DRARODORGlob.Ribbon.ActivateTab("COIExplorerTabDRARODOR")
                End If
            End If
        End If
        If tmpObject IsNot Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(tmpObject) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(tmpObject)
        End If
    End Sub

#End Region

#Region "Inputfolderarchives"

    ''' <summary>
    ''' Any exception raised here is caught so it does not reach Outlook's event source.
    ''' </summary>
    Private Sub m_defaultInputFolder_ItemAdd(ByVal Item As Object) Handles m_defaultInputFolder.ItemAdd
        Try
            If TypeOf Item Is Outlook.MailItem Then
                Dim mail As Outlook.MailItem = CType(Item, Outlook.MailItem)
                Return

            End If
        Catch ex As System.Exception
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Replays stored flag and category changes for archived mails through COAMailArchiver. It
    ''' removes and persists each entry that succeeds and keeps the failed ones for the next run.
    ''' </summary>
    Private Sub ChangeArchivedEmails()
        Dim changeEmail As COAArchiveEmailChangeData
        Dim loopIndex As Integer
        Dim result As Boolean

        DRARODORGlob.ReadEmailArchivingNeededChangings()
        Try
            If DRARODORGlob.ArchivHandlingData.EmailArchivingNeededChangings IsNot Nothing AndAlso DRARODORGlob.ArchivHandlingData.EmailArchivingNeededChangings.Count > 0 Then
                loopIndex = 0
                Do While loopIndex < DRARODORGlob.ArchivHandlingData.EmailArchivingNeededChangings.Count
                    changeEmail = DRARODORGlob.ArchivHandlingData.EmailArchivingNeededChangings(loopIndex)
                    result = True
                    ' Flagged takes precedence over the category. An entry that is neither flagged
                    ' nor has a known category counts as done and is removed.
                    If changeEmail.Flagged Then
                        result = COAMailArchiver.SetEmailFlagged(changeEmail.EmailIdOutlook)
                    ElseIf changeEmail.Category <> COAArchiveCategory.Unknown Then
                        result = COAMailArchiver.SetEmailCategory(changeEmail.EmailIdOutlook, changeEmail.Category)
                    End If
                    If result Then
                        ' The index is not advanced after RemoveAt, because the next entry moves
                        ' into this slot. Example: [A ok, B fails, C ok] removes A, keeps B at
                        ' index 0, moves to index 1 and removes C, leaving [B]. The list is saved
                        ' after each removal.
                        DRARODORGlob.ArchivHandlingData.EmailArchivingNeededChangings.RemoveAt(loopIndex)
                        DRARODORGlob.SaveEmailArchivingNeededChangings()
                    Else
                        loopIndex += 1
                    End If
                Loop
            End If
        Catch ex As System.Exception
            Dim innerEx As System.Exception = ex
            Do While innerEx IsNot Nothing
                DRARODORGlob.WriteLog("ThisAddIn.m_TimerChangeArchivedEmails_Elapsed, Fehler: " & innerEx.Message, 526)
                innerEx = innerEx.InnerException
            Loop
        End Try
    End Sub

#Region "VSTO Designer generated code"

    Friend WithEvents CustomTaskPanes As Global.Microsoft.Office.Tools.CustomTaskPaneCollection

    ''' <summary>
    ''' The host application set in Initialize. ItemSend and ItemLoad are bound to this field, not
    ''' to m_Application.
    ''' </summary>
    Friend WithEvents Application As Global.Microsoft.Office.Interop.Outlook.Application

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        ' Registers the add-in with the VSTO base class and stores the factory that
        ' InitializeControls uses for the task pane collection.
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        Globals.Factory = factory
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' The host Application is obtained before Globals.ThisAddIn is published and before the
        ' cache, controls, components and data are initialized, in that order.
        Me.Application = Me.GetHostItem(Of Global.Microsoft.Office.Interop.Outlook.Application)(GetType(Global.Microsoft.Office.Interop.Outlook.Application), "Application")
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub FinishInitialization()
        ' OnStartup raises the Startup event, which runs ThisAddIn_Startup.
        Me.OnStartup()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub InitializeDataBindings()
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeCachedData()
        ' Cached data is filled only when a data host exists and its cache has been initialized.
        If Me.DataHost IsNot Nothing AndAlso Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub BindToData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Sub StartCaching(ByVal MemberName As String)
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeControls()
        ' Creates the task pane collection through the factory set in the constructor. OnShutdown
        ' disposes it.
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeComponents()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub OnShutdown()
        ' Task panes are disposed before the base shutdown runs.
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub

#End Region
End Class
End Namespace
