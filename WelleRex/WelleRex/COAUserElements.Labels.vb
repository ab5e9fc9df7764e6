' Supplies the display text for the add-in's Office ribbon and context-menu controls, so labels
' come from resource strings at runtime instead of being fixed in the ribbon markup. Office passes
' a control to RC_GetLabel, which matches the control's Id against known ids for the explorer
' ribbon, the compose ribbon and the item context menu. Each match is turned into text, usually
' via DRARODORGlob.GetResourceString with a dotted key. The two tab captions and the archive
' button also depend on DRARODORGlob.AddInData.ShowName. An Id with no match gets back its own Id
' string.
Imports Microsoft.Office.Core

Imports DRARODORGlobalsHelper

Namespace WelleRex

    Partial Public Class COAUserElements

#Region "Ribbon"

        ''' <summary>
        ''' Has the shape of a ribbon getLabel callback: it takes the IRibbonControl and returns its
        ''' caption. The Select Case is a flat lookup from control Id to label, with no shared
        ''' state, so it can be called for any control in any order. Adding a control to the ribbon
        ''' markup needs a matching Case here, or its caption will be its raw Id.
        ''' </summary>
        Public Overloads Function RC_GetLabel(control As Microsoft.Office.Core.IRibbonControl) As String
            ' The Id is the fallback label. Any Id not listed below, and any listed Case with an
            ' empty body, returns this value unchanged.
            Dim ret As String = control.Id

            Select Case control.Id
                    ' Explorer
                Case "COIExplorerTabDRARODOR" : ret = DRARODORGlob.AddInData.ShowName
                Case "COIExplorerGroupEmail" : ret = DRARODORGlob.GetResourceString("ui.ribbon.email")
                Case "COIExplorerButtonNewEmail" : ret = DRARODORGlob.GetResourceString("ui.ribbon.newEmail")
                Case "COIExplorerGroupActions" : ret = DRARODORGlob.GetResourceString("ui.ribbon.action.pl")
                Case "COIExplorerGroupGrabberAutomatic" : ret = DRARODORGlob.GetResourceString("ui.ribbon.grabberAutomatic")
                Case "COIExplorerButtonShowInfo" : ret = DRARODORGlob.GetResourceString("ui.ribbon.info")
                Case "COIExplorerButtonShowArchive" : ret = DRARODORGlob.GetResourceString("ui.ribbon.archiv")
                Case "COIExplorerButtonNewOrder" : ret = DRARODORGlob.GetResourceString("ui.ribbon.order")
                Case "COIExplorerButtonNewProcess" : ret = DRARODORGlob.GetResourceString("ui.ribbon.process")
                Case "COIExplorerButtonNewOrderPositions" : ret = DRARODORGlob.GetResourceString("ui.ribbon.orderPositions")
                ' Unlike its neighbours, this label is read through Resource_Description with a
                ' numeric id rather than a dotted key, so renaming resource keys does not affect
                ' it.
                Case "COIExplorerButtonNewOrderPositionsSelvoraWelriRen" : ret = DRARODORGlob.Resource_Description(635408)
                Case "COIExplorerButtonNewProcessPositions" : ret = DRARODORGlob.GetResourceString("ui.ribbon.processPositions")
                Case "COIExplorerButtonNewLetter" : ret = DRARODORGlob.GetResourceString("ui.ribbon.letter")
                Case "COIExplorerButtonNewPhonecall" : ret = DRARODORGlob.GetResourceString("ui.ribbon.phonecall")
                Case "COIExplorerGroupOrder" : ret = DRARODORGlob.GetResourceString("ui.ribbon.groupOrder")
                Case "COIExplorerButtonOpenOrder" : ret = DRARODORGlob.GetResourceString("ui.ribbon.orderEditOrder")
                Case "COIExplorerButtonOpenSchedule" : ret = DRARODORGlob.GetResourceString("ui.ribbon.orderSchedule")
                Case "COIExplorerButtonOpenPrint" : ret = DRARODORGlob.GetResourceString("ui.ribbon.orderPrint")
                ' The folder group and its three buttons use the same keys as the compose-ribbon
                ' folder group further down, so changing one of these keys renames both ribbons.
                Case "COIExplorerGroupOpen" : ret = DRARODORGlob.GetResourceString("ui.ribbon.groupFolder")
                Case "COIExplorerButtonOpenFolderCustomer" : ret = DRARODORGlob.GetResourceString("ui.ribbon.folderCustomer")
                Case "COIExplorerButtonOpenFolderSupplier" : ret = DRARODORGlob.GetResourceString("ui.ribbon.folderSupplier")
                Case "COIExplorerButtonOpenFolderOrder" : ret = DRARODORGlob.GetResourceString("ui.ribbon.folderOrder")
                Case "COIExplorerGroupArchiv" : ret = DRARODORGlob.GetResourceString("ui.ribbon.archive")
                ' The same key also labels the context-menu archive items (MICDoArchive), so
                ' editing its text changes both places.
                Case "COIExplorerButtonArchivEmail" : ret = DRARODORGlob.GetResourceString("ui.ribbon.archive.cmdArchive")
                Case "COIExplorerGroupEmailReminder" : ret = DRARODORGlob.GetResourceString("ui.ribbon.emailReminder")
                ' These two reminder buttons use keys from the "ui.userElements" area, while the
                ' context-menu reminder items below use "ui.userElements.puMenu" and
                ' "ui.popupMenu" keys, so their wording can differ between the ribbon and the
                ' menu.
                Case "COIExplorerButtonEmailReminderCreate" : ret = DRARODORGlob.GetResourceString("ui.userElements.ribEmailReminderCmdEmailReminderCreate")
                Case "COIExplorerButtonEmailReminderAdd" : ret = DRARODORGlob.GetResourceString("ui.userElements.ribEmailReminderCmdEmailReminderCreateAdd")
                Case "COIExplorerButtonEmailReminderOverview" : ret = DRARODORGlob.GetResourceString("ui.ribbon.emailReminder.emailReminderOverview")
                Case "COIExplorerGroupSettings" : ret = DRARODORGlob.GetResourceString("ui.ribbon.settings")
                Case "COIExplorerButtonSettings" : ret = DRARODORGlob.GetResourceString("ui.ribbon.settings.cmdSettings")
                Case "COIExplorerGroupInfo" : ret = DRARODORGlob.GetResourceString("ui.ribbon.help")
                Case "COIExplorerButtonInfo" : ret = DRARODORGlob.GetResourceString("ui.ribbon.about")
                ' The version group on the explorer ribbon and on the compose ribbon both read
                ' "ui.ribbon.group.info".
                Case "COIExplorerGroupVersion" : ret = DRARODORGlob.GetResourceString("ui.ribbon.group.info")
                ' This Case has no body, so the version label keeps the fallback set before the
                ' Select and shows its own Id.
                Case "COIExplorerLabelVersion"
                Case "COIWriteGroupVersion" : ret = DRARODORGlob.GetResourceString("ui.ribbon.group.info")
                ' As on the explorer ribbon, this version label has no assignment and returns its
                ' Id.
                Case "COIWriteLabelVersion"
                ' Single-item and multi-item archive menu entries share this branch and always get
                ' the same caption.
                Case "MICDoArchive", "MICDoArchiveMulti"
                    ' The exact show name "DRARODOR" gives the plain archive text. Any other name
                    ' is appended so the menu shows which add-in performs the archiving.
                    If DRARODORGlob.AddInData.ShowName = "DRARODOR" Then
                        ret = DRARODORGlob.GetResourceString("ui.ribbon.archive.cmdArchive")
                    Else
                        ' Example: if the resource text is "Archive" and ShowName is "Acme", the
                        ' label becomes "Archive Acme", with a single space between them.
                        ret = DRARODORGlob.GetResourceString("ui.ribbon.archive.cmdArchive") & " " & DRARODORGlob.AddInData.ShowName
                    End If

                ' The compose-window tab, like the explorer tab, takes its caption directly from
                ' ShowName and not from resources.
                Case "COIWriteTabDRARODOR" : ret = DRARODORGlob.AddInData.ShowName
                ' The cases from here to the context-menu section cover the message-writing
                ' ribbon, whose ids begin with "COIWrite".
                Case "COIWriteGroupInquiry" : ret = DRARODORGlob.GetResourceString("ui.ribbon.inquiry")
                Case "COIWriteButtonInquirySelectSupplier" : ret = DRARODORGlob.GetResourceString("ui.ribbon.selectSupplier")
                Case "COIWriteButtonInquirySend" : ret = DRARODORGlob.GetResourceString("ui.ribbon.sendInquiry")
                Case "COIWriteGroupNewsletter" : ret = DRARODORGlob.GetResourceString("ui.ribbon.newsletter")
                Case "COIWriteButtonSendNewsletter" : ret = DRARODORGlob.GetResourceString("ui.ribbon.sendNewsletter")
                Case "COIWriteGroupInsert" : ret = DRARODORGlob.GetResourceString("ui.ribbon.insert")
                Case "COIWriteButtonInsertSalutation" : ret = DRARODORGlob.GetResourceString("ui.ribbon.insert.salutation")
                Case "COIWriteGroupBoilerPlateTexts" : ret = DRARODORGlob.GetResourceString("ui.ribbon.boilerPlateTexts")
                Case "COIWriteButtonInsertTextBlock" : ret = DRARODORGlob.GetResourceString("ui.ribbon.boilerPlateTextInsert")
                Case "COIWriteButtonImportTextBlocks" : ret = DRARODORGlob.GetResourceString("ui.ribbon.boilerPlateTextsImport")
                Case "COIWriteGroupOpen" : ret = DRARODORGlob.GetResourceString("ui.ribbon.groupFolder")
                Case "COIWriteButtonOpenFolderCustomer" : ret = DRARODORGlob.GetResourceString("ui.ribbon.folderCustomer")
                Case "COIWriteButtonOpenFolderSupplier" : ret = DRARODORGlob.GetResourceString("ui.ribbon.folderSupplier")
                Case "COIWriteButtonOpenFolderOrder" : ret = DRARODORGlob.GetResourceString("ui.ribbon.folderOrder")
                Case "COIWriteGroupMailJob" : ret = DRARODORGlob.GetResourceString("ui.ribbon.groupMailJob")
                Case "COIWriteButtonMailJobDemo" : ret = DRARODORGlob.GetResourceString("ui.ribbon.mailJobDemo")
                Case "COIWriteButtonMailJobTemplate" : ret = DRARODORGlob.GetResourceString("ui.ribbon.mailJobTemplate")
                Case "COIWriteGroupInfo" : ret = DRARODORGlob.GetResourceString("ui.ribbon.help")
                ' Help and About reuse the explorer ribbon's keys, so both ribbons share that
                ' text.
                Case "COIWriteButtonInfo" : ret = DRARODORGlob.GetResourceString("ui.ribbon.about")

                    ' Context Menu
                Case "MICEmailReminderCreate" : ret = DRARODORGlob.GetResourceString("ui.userElements.puMenu.emailReminderCmdEmailReminderCreate")
                ' Context-menu ids begin with "MIC" and come from the same callback, so one method
                ' serves both the ribbons and the menus.
                Case "MICEmailReminderAdd" : ret = DRARODORGlob.GetResourceString("ui.userElements.puMenu.emailReminderCmdEmailReminderAdd")
                Case "MICEmailReminderOverview" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderOverview")
                Case "MICEmailReminderSetBack" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack")
                ' Each snooze interval has its own key, so adding an interval means adding both a
                ' new Id and a new resource entry; there is no computed "N minutes" text.
                Case "MICEmailReminderSetBack15Min" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack15Minutes")
                Case "MICEmailReminderSetBack30Min" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack30Minutes")
                Case "MICEmailReminderSetBack45Min" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack45Minutes")
                Case "MICEmailReminderSetBack1Day" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack1Day")
                Case "MICEmailReminderSetBack7Days" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack7Days")
                Case "MICEmailReminderSetBack14Days" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack14Days")
                ' The three project-management entries have separate keys, so the plain, mask and
                ' clipboard variants can be worded independently.
                Case "MICEmailToProjectManagement" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.emailToProjectManagement")
                Case "MICEmailToProjectManagementByMask" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.emailToProjectManagementByMask")
                Case "MICEmailToProjectManagementByClipboard" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.emailToProjectManagementByClipboard")
                Case "MICCrmByMailAddress" : ret = DRARODORGlob.GetResourceString("ui.popupMenu.crmByEmailAddress")
            End Select

            ' ret always holds text: a resource string, ShowName, the archive text with or without
            ' the suffix, or the control's Id.
            Return ret

        End Function

#End Region

    End Class

End Namespace
