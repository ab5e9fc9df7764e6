' Outlook calls these methods to get the ribbon XML, to ask for each button's icon and visibility,
' and to report clicks. Most click handlers read the control's Context (a Selection, Explorer or
' Inspector), narrow it to the selected mail items and pass them on to helpers for archiving,
' email reminders, project management or CRM lookup. Visibility callbacks mostly read the global
' flags DRARODORGlob.DrarodorApp.AddInAllowed and ArchiveAllowed, so button state follows that
' global state. Ribbon_Load must run before the stored ribbon reference holds anything.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.VisualBasic.Logging
Imports DRARODOR.Common.Core
Imports DRARODOR.WebCommunication.Data
Imports VelteRix
Imports DRARODOR.WebCommunication.Communicator
Imports DRARODORGlobalsHelper

Namespace WelleRex
    <Runtime.InteropServices.ComVisible(True)>
    Partial Public Class COAUserElements
        Implements Office.IRibbonExtensibility

        ''' <summary>
        ''' Holds the IRibbonUI that Office passes to Ribbon_Load; it stays Nothing until that
        ''' callback has run.
        ''' </summary>
        Private ribbon As IRibbonUI
        Private m_RecipientsFilePath As String
        ''' <summary>
        ''' This collection is created in the constructor, while the two below are created at
        ''' declaration, so all three are non-null once New has finished.
        ''' </summary>
        Private m_SupplierRecipients As Collection
        Private m_CustomerRecipients As New Collection()
        Private m_ErrorRecipients As New Collection()
        Private m_CustNewletterReciversFilePath As String
        Private m_okCount As Long
        Private m_errorCount As Long
        Private m_frmProgress As FrmProgress
        Private m_actionDescription As String
        Private m_countMask As String
        Private m_speedMask As String
        Private m_maxCount As Integer
        Private m_dataDoneShown As Integer
        Private m_dataDone As Integer
        Private m_currentSpeed As Double
        Private m_timeStepStart As DateTime
        Private m_alpha As Double
        Private m_frmEmailReminderOverview As FrmEmailReminderOverview

        ''' <summary>
        ''' setzt die Klasse zurück
        ''' </summary>
        Public Sub New()

            DRARODORGlob.WriteLog("COAUserElements.New Start", 1001)

            ' The two path fields start as empty strings, so code that reads them before they are
            ' assigned gets "" rather than Nothing.
            m_RecipientsFilePath = ""
            m_SupplierRecipients = New Collection()
            m_CustNewletterReciversFilePath = ""

            DRARODORGlob.WriteLog("COAUserElements.New End", 1002)

        End Sub

        ''' <summary>
        ''' Gibt das Ribbon-Layout zurück
        ''' </summary>
        ''' <param name="ribbonID">ribbonID</param>
        ''' <returns>Ribbon-Layout</returns>
        Public Function GetCustomUI(ByVal ribbonID As String) As String Implements IRibbonExtensibility.GetCustomUI

            DRARODORGlob.WriteLog("COAUserElements.GetCustomUI Start", 1005)

            ' The ribbonID argument is ignored, so every ribbon Outlook asks for gets the same
            ' embedded XML, looked up by its full resource name.
            Return Me.GetResourceText("WelleRex.COAUserElements.xml")

        End Function


        ''' <summary>
        ''' Wird beim Load des Ribbons aufgerufen, setzt die ribbonUI
        ''' </summary>
        ''' <param name="ribbonUI">IRibbonUI Instanz</param>
        Public Sub Ribbon_Load(ByVal ribbonUI As IRibbonUI)

            DRARODORGlob.WriteLog("COAUserElements.Ribbon_Load Start", 1010)

            Me.ribbon = ribbonUI
            ' The ribbon instance is also kept in DRARODORGlob, which makes it reachable outside
            ' this class.
            DRARODORGlob.Ribbon = ribbonUI

        End Sub

        ''' <summary>
        ''' gibt abhängig vom Button das jeweilige Icon zurück
        ''' </summary>
        ''' <param name="control">Instanz des IRibbonControl</param>
        ''' <returns>Icon</returns>
        Public Function MICButton_GetImage(control As IRibbonControl) As Drawing.Bitmap

            ' The cases must match the control IDs declared in the ribbon XML; an ID with no case
            ' reaches the final Return Nothing and the control gets no image.
            Select Case control.Id
                Case "MICDoArchive", "MICDoArchiveMulti"
                    Return My.Resources.In_DRARODOR_archivieren
                Case "MICEmailReminderCreate"
                    Return My.Resources.undo_blue_16
                Case "MICEmailReminderAdd"
                    Return My.Resources.undo_blue_16
                Case "MICEmailReminderOverview"
                    Return My.Resources.undo_blue_16
                Case "MICEmailReminderSetBack"
                    Return My.Resources.undo_blue_16
                Case "MICEmailReminderSetBack15Min"
                    Return My.Resources.undo_blue_16
                Case "MICEmailReminderSetBack30Min"
                    Return My.Resources.undo_blue_16
                Case "MICEmailReminderSetBack45Min"
                    Return My.Resources.undo_blue_16
                ' The 1, 7 and 14 day set-back buttons use the orange icon, while the minute-based
                ' ones and the other reminder buttons use the blue one.
                Case "MICEmailReminderSetBack1Day"
                    Return My.Resources.undo_orange_16
                Case "MICEmailReminderSetBack7Days"
                    Return My.Resources.undo_orange_16
                Case "MICEmailReminderSetBack14Days"
                    Return My.Resources.undo_orange_16
                Case "MICEmailToProjectManagement", "MICEmailToProjectManagementByMask", "MICEmailToProjectManagementByClipboard"
                    Return My.Resources.pm_16x16
                Case "MICCrmByMailAddress"
                    Return My.Resources.LogoCRMonPhone_16

            End Select

            Return Nothing

        End Function

        ''' <summary>
        ''' nach Klick auf den ArchivButton bzw. auf den ArchivButton für die Einliefererkorrespondenz
        ''' </summary>
        ''' <param name="control">Instanz des IRibbonControl</param>
        Public Sub MICDoArchive_OnClick(ByVal control As IRibbonControl)

            ' True for the first mail that is read successfully and False for every later one; a
            ' mail that fails to read leaves it True for the next candidate.
            Dim mailitemAdded As Boolean
            Dim mailItem As MailItem
            Dim mail As COAEmailDataForArchiving
            Dim mailList As New List(Of COAEmailDataForArchiving)
            Dim mailItemNumber As Int64
            Dim mailItemNumberString As String
            Dim Result As Int64 = 0

            ' One round-trip ("o") timestamp is shared by every mail archived in this click, so
            ' the numbers come out as "<timestamp>_1", "<timestamp>_2" and so on.
            Dim ArchiveDateTimeStr As String = Now().ToString("o")

            DRARODORGlob.WriteLog("COAUserElements.MICDoArchive_OnClick Start", 1030)

            mailItemNumber = 0
            mailItemNumberString = ""

            Dim app As Application = Nothing

            ' Result records why nothing was collected: -1 when the context is not a Selection, -2
            ' when the selection is empty, and 0 otherwise.
            If TypeOf control.Context Is Selection Then

                Dim objSel As Selection
                objSel = control.Context
                app = objSel.Application
                If objSel.Count > 0 Then
                    mailitemAdded = True
                    For Each item As Object In objSel
                        If TypeOf item Is MailItem Then

                            mailItem = TryCast(item, MailItem)
                            Dim entryID As String = mailItem.EntryID

                            If Not String.IsNullOrEmpty(entryID) Then

                                ' The counter goes up before the read check, so a mail that fails
                                ' to read still uses a number: if mails 1 and 3 read and mail 2
                                ' fails, the list holds _1 and _3.
                                mailItemNumber += 1
                                mailItemNumberString = $"{ArchiveDateTimeStr}_{mailItemNumber}"
                                mail = New COAEmailDataForArchiving(entryID, mailItemNumberString, Nothing, mailitemAdded, 0)
                                ' Only mails whose data could be read are added to the list that
                                ' gets archived; the others are dropped without a message.
                                If (mail.ReadDataFromMailItem(objSel.Application, True, True)) Then

                                    mailList.Add(mail)
                                    mailitemAdded = False

                                End If

                            End If
                        End If
                    Next
                Else ' wenn nichts markiert ist, wird nichts gemacht
                    Result = -2
                End If
            Else
                Result = -1
            End If

            ' A non-zero Result and an empty list (for example a selection that holds only
            ' appointments) both end in the same "no email selected" message.
            If Result = 0 AndAlso app IsNot Nothing AndAlso mailList.Count > 0 Then

                DoArchivExistingEmails(app, mailList)

            Else
                MsgBox(DRARODORGlob.GetResourceString("ui.message.noEmailSelected"), MsgBoxStyle.Information)
            End If

        End Sub

        ''' <summary>
        ''' setzt die Sichtbarkeit für den Button E-Mail-Erinnerung anlegen
        ''' </summary>
        ''' <param name="control">Instanz des IRibbonControl</param>
        ''' <returns>ist der Button sichtbar</returns>
        Public Function MICEmailReminderCreate_GetVisible(control As IRibbonControl) As Boolean

            ' result becomes True only when exactly one MailItem is selected and
            ' CheckForReminderEmail accepts it; any other selection leaves it False.
            Dim result As Boolean

            result = False

            If TypeOf control.Context Is Selection Then

                Dim sel As Selection
                sel = control.Context

                If sel.Count = 1 Then

                    Dim selObj = sel(1)

                    If TypeOf selObj Is MailItem Then

                        result = CheckForReminderEmail(selObj)

                    End If


                End If

            End If

            ' The button is hidden when the add-in is not allowed or when the single selected mail
            ' is itself a reminder mail.
            Return (DRARODORGlob.DrarodorApp.AddInAllowed) And (Not result)

        End Function

        ''' <summary>
        ''' setzt die Sichtbarkeit für den Button E-Mail-Erinnerung hinzufügen
        ''' </summary>
        ''' <param name="control">Instanz des IRibbonControl</param>
        ''' <returns>ist der Button sichtbar</returns>
        Public Function MICEmailReminderAdd_GetVisible(control As IRibbonControl) As Boolean

            ' Same rule as MICEmailReminderCreate_GetVisible: the add button is hidden for a
            ' reminder mail and shown for any other selection while the add-in is allowed.
            Dim result As Boolean

            result = False

            If TypeOf control.Context Is Selection Then

                Dim sel As Selection
                sel = control.Context

                If sel.Count = 1 Then

                    Dim selObj = sel(1)

                    If TypeOf selObj Is MailItem Then

                        result = CheckForReminderEmail(selObj)

                    End If


                End If

            End If

            Return (DRARODORGlob.DrarodorApp.AddInAllowed) And (Not result)

        End Function

        ''' <summary>
        ''' setzt die Sichtbarkeit für den Button E-Mail-Erinnerung Übersicht
        ''' </summary>
        ''' <param name="control">Instanz des IRibbonControl</param>
        ''' <returns>ist der Button sichtbar</returns>
        Public Function MICEmailReminderOverview_GetVisible(ByVal control As IRibbonControl) As Boolean

            Return DRARODORGlob.DrarodorApp.AddInAllowed

        End Function

        ''' <summary>
        ''' nach Klick auf den Button E-Mail-Erinnerung anlegen
        ''' </summary>
        ''' <param name="control">Instanz des IRibbonControls</param>
        Public Sub MICEmailReminderCreate_OnClick(control As IRibbonControl)

            DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderCreate_OnClick Start", 1040)

            ' The reminder is started only for exactly one selected MailItem; every other case is
            ' only written to the log, and the user gets no message.
            If TypeOf control.Context Is Selection Then

                DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderCreate_OnClick richtiger context", 1041)

                Dim sel As Selection
                sel = control.Context

                If sel.Count = 1 Then

                    DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderCreate_OnClick richtiger ein element ausgewählt", 1042)

                    Dim selObj = sel(1)

                    If TypeOf selObj Is MailItem Then

                        DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderCreate_OnClick E-Mail ausgewählt", 1043)

                        StartEmailReminder(selObj)

                        DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderCreate_OnClick nach StartEmailReminder", 1044)

                    Else

                        DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderCreate_OnClick es ist keine E-Mail ausgewählt", 1045)

                    End If

                Else

                    DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderCreate_OnClick Es ist nicht genau 1 Element ausgewählt", 1046)

                End If

            Else

                DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderCreate_OnClick falscher Context", 1047)

            End If

            DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderCreate_OnClick Ende", 1048)

        End Sub

        ''' <summary>
        ''' nach Klick auf den Button E-Mail-Erinnerung hinzufügen
        ''' </summary>
        ''' <param name="control">Instanz des IRibbonControls</param>
        Public Sub MICEmailReminderAdd_OnClick(control As IRibbonControl)

            DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderAdd_OnClick Start", 1040)

            ' Same guard chain as the create handler, but the single selected mail goes to
            ' AddToEmailReminder.
            If TypeOf control.Context Is Selection Then

                DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderAdd_OnClick richtiger context", 1041)

                Dim sel As Selection
                sel = control.Context

                If sel.Count = 1 Then

                    DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderAdd_OnClick richtiger ein element ausgewählt", 1042)

                    Dim selObj = sel(1)

                    If TypeOf selObj Is MailItem Then

                        DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderAdd_OnClick E-Mail ausgewählt", 1043)

                        AddToEmailReminder(selObj)

                        DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderAdd_OnClick nach StartEmailReminder", 1044)

                    Else

                        DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderAdd_OnClick es ist keine E-Mail ausgewählt", 1045)

                    End If

                Else

                    DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderAdd_OnClick Es ist nicht genau 1 Element ausgewählt", 1046)

                End If

            Else

                DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderAdd_OnClick falscher Context", 1047)

            End If

            DRARODORGlob.WriteLog("COAUserElements.MICEmailReminderAdd_OnClick Ende", 1048)

        End Sub

        ''' <summary>
        ''' nach Klick auf den Button E-Mail-Erinnerung Übersicht
        ''' </summary>
        ''' <param name="control">Instanz des IRibbonControls</param>
        Public Sub MICEmailReminderOverview_OnClick(ByVal control As IRibbonControl)

            OpenEmailReminderOverview()

        End Sub

        Public Sub MICEmailReminderSetBack_OnClick(ByVal control As IRibbonControl)

            ' TimeSpan.MinValue marks "no known button"; an ID that matches no case leaves it
            ' unchanged, and the check below then skips all work.
            Dim StartOver As TimeSpan = TimeSpan.MinValue

            ' Example: the ID "MICEmailReminderSetBack7Days" sets StartOver to 7 days, and that
            ' span is passed with the selected mail to EmailReminderSetBack.
            Select Case control.Id

                Case "MICEmailReminderSetBack15Min"

                    StartOver = TimeSpan.FromMinutes(15)

                Case "MICEmailReminderSetBack30Min"

                    StartOver = TimeSpan.FromMinutes(30)

                Case "MICEmailReminderSetBack45Min"

                    StartOver = TimeSpan.FromMinutes(45)

                Case "MICEmailReminderSetBack1Day"

                    StartOver = TimeSpan.FromDays(1)

                Case "MICEmailReminderSetBack7Days"

                    StartOver = TimeSpan.FromDays(7)

                Case "MICEmailReminderSetBack14Days"

                    StartOver = TimeSpan.FromDays(14)

            End Select

            If (StartOver > TimeSpan.MinValue) Then

                ' As with the other reminder actions, the set-back applies only to exactly one
                ' selected MailItem and is skipped silently otherwise.
                If TypeOf control.Context Is Selection Then

                    Dim sel As Selection
                    sel = control.Context

                    If sel.Count = 1 Then

                        Dim selObj = sel(1)

                        If TypeOf selObj Is MailItem Then

                            EmailReminderSetBack(selObj, StartOver)

                        End If

                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' These Explorer reminder controls depend only on AddInAllowed, not on what is selected.
        ''' </summary>
        Public Function COIExplorerGroupEmailReminder_GetVisible(ByVal control As IRibbonControl) As Boolean

            Return DRARODORGlob.DrarodorApp.AddInAllowed

        End Function

        Public Function COIExplorerButtonEmailReminderCreate_GetVisible(ByVal control As IRibbonControl) As Boolean

            Return DRARODORGlob.DrarodorApp.AddInAllowed

        End Function

        Public Function COIExplorerButtonEmailReminderAdd_GetVisible(ByVal control As IRibbonControl) As Boolean

            Return DRARODORGlob.DrarodorApp.AddInAllowed

        End Function

        Public Function COIExplorerButtonEmailReminderOverview_GetVisible(ByVal control As IRibbonControl) As Boolean

            Return DRARODORGlob.DrarodorApp.AddInAllowed

        End Function

        Public Sub COIExplorerButtonEmailReminderCreate_OnClick(ByVal control As IRibbonControl)

            ' Unlike the MIC create button, which is hidden for reminder mails, this button stays
            ' visible and shows an information message instead of creating a reminder from a
            ' reminder mail.
            If RibbonCheckIsReminderEmail(control) Then

                MsgBox(DRARODORGlob.GetResourceString("ui.userElements.emailReminder.noReminderFromReminderEmail"), MsgBoxStyle.Information, "DRARODOR E-Mail Reminder")

            Else

                DoEmailReminderFromRibbon(control)

            End If

        End Sub

        Public Sub COIExplorerButtonEmailReminderAdd_OnClick(ByVal control As IRibbonControl)

            ' No reminder-mail check is made here; the Ribbon helper receives the control as it
            ' is.
            AddToEmailReminderFromRibbon(control)

        End Sub

        Public Sub COIExplorerButtonEmailReminderOverview_OnClick(ByVal control As IRibbonControl)

            OpenEmailReminderOverview()

        End Sub

        ''' <summary>
        ''' wird nach Klick auf Button "E-Mail-Verzeichnis" bzw. auf "E-Mail verknüpfen" aufgerufen, öffnet (bei entsprechender Verfügbarkeit) den Verknüpfungs-Dialog
        ''' </summary>
        ''' <param name="control">Instanz des IRibbonControls</param>
        Public Sub MICEmailToProjectManagement_OnClick(control As IRibbonControl)

            DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick Start", 1100)

            ' The availability check comes before the selection is read, so without project
            ' management the user sees the missing-function dialog whatever is selected.
            If Not DRARODORGlob.ProjectManagementSettings.ProjectManagamentAvailable Then

                DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick ProjektManagement nicht verfügbar", 1101)

                Dim dlg As New FrmFunctionMissing(FunctionMissingShowType.ProjectManagement)
                dlg.ShowDialog()
                Exit Sub

            End If

            DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick ProjektManagement verfügbar", 1102)

            If TypeOf control.Context Is Selection Then

                DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick richtiger Kontext", 1103)

                Dim sel As Selection
                sel = control.Context

                Dim app As Microsoft.Office.Interop.Outlook.Application = sel.Application

                If sel.Count = 1 Then

                    DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick ein Eintrag markiert", 1104)

                    Dim selObj = sel(1)

                    If TypeOf selObj Is MailItem Then

                        DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick Eintrag ist E-Mail", 1105)

                        Dim mailitem As MailItem

                        mailitem = selObj

                        If mailitem IsNot Nothing Then

                            DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick Verknüpfungs-Dialog starten", 1106)

                            ' Only these two IDs lead to an action; for any other control ID the
                            ' method only writes its log entries.
                            Select Case control.Id
                                Case "MICEmailToProjectManagementByMask"

                                    DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick Verknüpfungs-Dialog starten", 1106)

                                    ' start connect form
                                    Dim dlg As New FrmConnectToProjectManagement With {
                                        .MailItem = mailitem
                                    }
                                    ' ShowDialog is modal, so the handler returns only after the
                                    ' connect form is closed.
                                    dlg.ShowDialog()

                                Case "MICEmailToProjectManagementByClipboard"

                                    DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick E-Mail in die Zwischenablage", 1106)

                                    ' E-Mail über einen Button direkt in die Zwischenablage zu kopieren und damit die Projektakte zu öffnen
                                    ProjectManagamentDataHandler.EMailToProjectManagementByClipboard(mailitem)

                            End Select

                        Else

                            DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick E-Mail existiert nicht", 1107)


                        End If


                    Else

                        DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick Eintrag ist keine E-Mail", 1108)

                    End If

                Else

                    DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick nicht genau ein Eintrag markiert", 1109)

                End If

            Else

                DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick falscher Kontext", 1110)

            End If

            DRARODORGlob.WriteLog("COAUserElements.MICEmailToProjectManagement_OnClick Ende", 1111)

        End Sub

        Public Sub MICCrmByMailAddress_OnClick(control As IRibbonControl)

            ' Without CRM the user only sees the missing-function dialog and the selection is not
            ' read.
            If Not (DRARODORGlob.DrarodorCrmAvailable) Then

                Dim dlg As New FrmFunctionMissing(FunctionMissingShowType.Crm)
                dlg.ShowDialog()

            Else

                Dim app As Application = Nothing
                Dim mailItem As MailItem


                If TypeOf control.Context Is Selection Then


                    Dim objSel As Selection
                    objSel = control.Context
                    app = objSel.Application

                    ' get outlook configured mail addresses 
                    Dim accountAdressen As New List(Of String)
                    ' Outlook's Accounts collection is 1-based; the addresses are stored in lower
                    ' case so the comparison below ignores case.
                    For i As Int32 = 1 To app.Session.Accounts.Count
                        accountAdressen.Add(app.Session.Accounts(i).SmtpAddress.ToLower)
                    Next

                    If objSel.Count = 1 Then

                        Dim selObj = objSel(1)
                        If TypeOf selObj Is MailItem Then
                            mailItem = selObj
                            If mailItem IsNot Nothing Then
                                Dim emailData As New COAEmailData

                                ' Any exception in this block, including a sender address that is
                                ' Nothing when ToLower is called on it, ends in the "addresses
                                ' cannot be found" message.
                                Try

                                    Dim emailAddress As String

                                    emailData.GetDataFromMailItem(mailItem)

                                    emailAddress = emailData.SenderAddress

                                    ' check if email address is one of the "own" email addresses
                                    If accountAdressen.Contains(emailAddress.ToLower) Then

                                        ' first recipient address
                                        emailAddress = emailData.FirstRecipientAddress

                                    End If

                                    ' CallCrmByMailAddress returning False is shown as a critical
                                    ' message, apart from the exception case below.
                                    If Not DRARODORGlob.CallCrmByMailAddress(emailAddress) Then

                                        MsgBox(DRARODORGlob.GetResourceString("ui.callCrmByEmailAddress.crmCannotBeOpened"), MsgBoxStyle.Critical, "WelleRex")

                                    End If

                                Catch ex As Exception

                                    MsgBox(DRARODORGlob.GetResourceString("ui.callCrmByEmailAddress.emailAddressesCannotBeFound"), MsgBoxStyle.Information, "WelleRex")

                                End Try

                            End If

                        End If

                    End If

                End If
            End If


        End Sub

        Public Function COIExplorerTabDRARODOR_GetVisible(ByVal control As IRibbonControl) As Boolean

            DRARODORGlob.WriteSystemLog("COAUserElements.COIExplorerTabDRARODOR_GetVisible Start", 25100)

            Dim result As Boolean = False

            Try

                DRARODORGlob.WriteSystemLog($"COAUserElements.COIExplorerTabDRARODOR_GetVisible refreshFromTimer:{DRARODORGlob.refreshFromTimer}", 25101)

                ' The flag is reset at once, so the initialization check runs only on the first
                ' visibility call after it has been set; Initialize runs only if DRARODORGlob is
                ' not initialized yet.
                If (DRARODORGlob.refreshFromTimer) Then
                    DRARODORGlob.refreshFromTimer = False

                    DRARODORGlob.WriteSystemLog($"COAUserElements.COIExplorerTabDRARODOR_GetVisible IsInitalized:{DRARODORGlob.IsInitalized}", 25102)

                    If Not (DRARODORGlob.IsInitalized) Then
                        DRARODORGlob.Initialize()

                        DRARODORGlob.WriteSystemLog($"COAUserElements.COIExplorerTabDRARODOR_GetVisible nach DRARODORGlob.Initialize()", 25103)

                    End If


                End If

                DRARODORGlob.WriteSystemLog($"COAUserElements.COIExplorerTabDRARODOR_GetVisible AddInAllowed:{DRARODORGlob.DrarodorApp.AddInAllowed}, InstallationComplete:{DRARODORGlob.DrarodorApp.InstallationComplete}", 25104)

                ' Both flags must be True; otherwise result stays False and the tab is hidden in
                ' every window.
                If DRARODORGlob.DrarodorApp.AddInAllowed And DRARODORGlob.DrarodorApp.InstallationComplete Then

                    ' In an Explorer the tab is always shown; in an Inspector only for a mail that
                    ' has already been sent, so compose windows and non-mail items do not show it.
                    If TypeOf control.Context Is Explorer Then

                        DRARODORGlob.WriteSystemLog($"COAUserElements.COIExplorerTabDRARODOR_GetVisible Exlorer", 25105)
                        result = True
                    ElseIf TypeOf control.Context Is Inspector Then

                        DRARODORGlob.WriteSystemLog($"COAUserElements.COIExplorerTabDRARODOR_GetVisible Inspector", 25106)

                        Dim selItem As Object

                        selItem = CType(control.Context, Inspector).CurrentItem

                        If TypeOf selItem Is MailItem Then

                            DRARODORGlob.WriteSystemLog($"COAUserElements.COIExplorerTabDRARODOR_GetVisible Mail item", 25107)

                            If CType(selItem, MailItem).Sent Then

                                DRARODORGlob.WriteSystemLog($"COAUserElements.COIExplorerTabDRARODOR_GetVisible bereits gesendet", 25108)

                                result = True

                            End If

                        End If

                        ' The CurrentItem reference is released as soon as the check is done so
                        ' that this callback does not keep the Outlook item's COM object alive.
                        If selItem IsNot Nothing Then If System.Runtime.InteropServices.Marshal.IsComObject(selItem) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(selItem)

                    End If

                End If



            Catch ex As Exception

                ' Logs the message of the exception and of each InnerException down the chain;
                ' result keeps the value it had when the exception occurred, which is False if it
                ' was thrown before any assignment.
                Dim exNext As Exception

                exNext = ex

                While exNext IsNot Nothing

                    DRARODORGlob.WriteSystemLog("COAUserElements.COIExplorerTabDRARODOR_GetVisible, Fehler: " + exNext.Message, 25109)

                    exNext = exNext.InnerException

                End While

            End Try

            DRARODORGlob.WriteSystemLog($"COAUserElements.COIExplorerTabDRARODOR_GetVisible Ende:{result}", 25109)


            Return result

        End Function

        ''' <summary>
        ''' The email and settings groups are shown only in Explorer windows and stay hidden in
        ''' Inspectors, without checking AddInAllowed.
        ''' </summary>
        Public Function COIExplorerGroupEmail_GetVisible(ByVal control As IRibbonControl) As Boolean

            If TypeOf control.Context Is Explorer Then

                Return True

            Else

                Return False

            End If

        End Function

        Public Function COIExplorerGroupSettings_GetVisible(ByVal control As IRibbonControl) As Boolean

            If TypeOf control.Context Is Explorer Then

                Return True

            Else

                Return False

            End If

        End Function

        ''' <summary>
        ''' The archive group depends only on ArchiveAllowed, regardless of AddInAllowed or the
        ''' window type.
        ''' </summary>
        Public Function COIExplorerGroupArchiv_GetVisible(ByVal control As IRibbonControl) As Boolean

            Return DRARODORGlob.DrarodorApp.ArchiveAllowed

        End Function

    End Class
End Namespace
