' Supplies ribbon screentip text and group images by matching the Id of the IRibbonControl that
' the ribbon passes in. RC_GetScreentip resolves tooltip text through DRARODORGlob resource
' lookups, and RibbonGroup_GetImage picks a bitmap from the project's My.Resources. The two
' functions share no state, so the ribbon may call them in any order and as often as it likes for
' each control. An Id that no Case matches falls through to the starting value: an empty string
' for screentips and Nothing for images. To add a control, add a Case under the matching ribbon
' section heading and make sure the resource key or image exists.
Imports Microsoft.Office.Core
Imports Office = Microsoft.Office.Core
Imports DRARODORGlobalsHelper
Namespace WelleRex
Partial Public Class COAUserElements
    Implements Microsoft.Office.Core.IRibbonExtensibility



#Region "RibbonKomponente(S) - OnGetLabel(S)"

#End Region

#Region "RibbonKomponente - OnGetScreentip"

    ''' <summary>
    ''' Screentip callback: a single Select Case on control.Id assigns the tooltip for the first
    ''' matching Case, and the text comes from the resource layer. Ids are compared under the
    ''' project's Option Compare setting, so an Id has to match the ribbon definition exactly as it
    ''' is written.
    ''' </summary>
    Public Function RC_GetScreentip(ByVal control As Office.IRibbonControl) As String

        ' Starting from an empty string means a control with no Case still gets a valid String
        ' back, not Nothing.
        Dim st As String = ""

        ' A Nothing control would fail here on the Id access. The ribbon passes the control that
        ' is asking for its screentip.
        Select Case control.Id

            ' -------------------------
            ' 1. Explorer/ribbonMail
            ' --------------------------------

            Case "COIExplorerButtonNewEmail" : st = DRARODORGlob.GetResourceString("ui.ribbon.newEmail.toolTip")

            Case "COIExplorerButtonShowInfo" : st = DRARODORGlob.GetResourceString("ui.ribbon.info.toolTip")

            Case "COIExplorerButtonShowArchive" : st = DRARODORGlob.GetResourceString("ui.ribbon.archiv.toolTip")

            Case "COIExplorerButtonNewOrder" : st = DRARODORGlob.GetResourceString("ui.ribbon.order.toolTip")

            Case "COIExplorerButtonNewProcess" : st = DRARODORGlob.GetResourceString("ui.ribbon.process.toolTip")

            Case "COIExplorerButtonNewOrderPositions" : st = DRARODORGlob.GetResourceString("ui.ribbon.orderPositions.toolTip")

            ' This case, unlike the others, fetches its text through Resource_Description with a
            ' numeric key rather than through GetResourceString with a named key. Changing its
            ' wording therefore means editing a different resource entry.
            Case "COIExplorerButtonNewOrderPositionsSelvoraWelriRen" : st = DRARODORGlob.Resource_Description(635409)

            Case "COIExplorerButtonNewProcessPositions" : st = DRARODORGlob.GetResourceString("ui.ribbon.processPositions.toolTip")

            Case "COIExplorerButtonNewLetter" : st = DRARODORGlob.GetResourceString("ui.ribbon.letter.toolTip")

            Case "COIExplorerButtonNewPhonecall" : st = DRARODORGlob.GetResourceString("ui.ribbon.phonecall.toolTip")

            Case "COIExplorerButtonOpenFolderCustomer" : st = DRARODORGlob.GetResourceString("ui.ribbon.folderCustomer.toolTip")

            Case "COIExplorerButtonOpenFolderSupplier" : st = DRARODORGlob.GetResourceString("ui.ribbon.folderSupplier.toolTip")

            Case "COIExplorerButtonOpenFolderOrder" : st = DRARODORGlob.GetResourceString("ui.ribbon.folderOrder.toolTip")

            Case "COIExplorerButtonOpenSchedule" : st = DRARODORGlob.GetResourceString("ui.ribbon.orderSchedule.toolTip")

            Case "COIExplorerButtonOpenOrder" : st = DRARODORGlob.GetResourceString("ui.ribbon.orderEditOrder.toolTip")

            Case "COIExplorerButtonOpenPrint" : st = DRARODORGlob.GetResourceString("ui.ribbon.orderPrint.toolTip")

            Case "COIExplorerButtonArchivEmail" : st = DRARODORGlob.GetResourceString("ui.ribbon.archive.cmdArchive.toolTip")

            ' The Create button and the Add button on the next line use the same resource key.
            ' Their screentips are identical unless one of them gets its own key.
            Case "COIExplorerButtonEmailReminderCreate" : st = DRARODORGlob.GetResourceString("ui.ribbon.emailReminder.emailReminder.toolTip")
            Case "COIExplorerButtonEmailReminderAdd" : st = DRARODORGlob.GetResourceString("ui.ribbon.emailReminder.emailReminder.toolTip")
            Case "COIExplorerButtonEmailReminderOverview" : st = DRARODORGlob.GetResourceString("ui.ribbon.emailReminder.emailReminderOverview.toolTip")

            Case "COIExplorerButtonSettings" : st = DRARODORGlob.GetResourceString("ui.ribbon.settings.cmdSettings.toolTip")

            ' The two popup archive Ids reuse the archive key of COIExplorerButtonArchivEmail.
            ' Editing that resource text changes all three tooltips.
            Case "MICDoArchive", "MICDoArchiveMulti" : st = DRARODORGlob.GetResourceString("ui.ribbon.archive.cmdArchive.toolTip")

                ' -------------------------
                ' 2. Explorer/ribbonInfoAbout
                ' --------------------------------

            Case "COIExplorerButtonInfo" : st = DRARODORGlob.GetResourceString("ui.ribbon.about.toolTip")

                ' --------------------------
                ' 5. Write/ribbonInquiry
                ' --------------------------------

            Case "COIWriteButtonInquirySelectSupplier" : st = DRARODORGlob.GetResourceString("ui.ribbon.selectSupplier.toolTip")

            Case "COIWriteButtonInquirySend" : st = DRARODORGlob.GetResourceString("ui.ribbon.sendInquiry.toolTip")

                ' --------------------------
                ' 6. Write/ribbonNewsletter
                ' --------------------------------

            Case "COIWriteButtonSendNewsletter" : st = DRARODORGlob.GetResourceString("ui.ribbon.sendNewsletter.toolTip")

                ' ----------------------------
                ' 7. Write/ribbonMessageInsert
                ' ----------------------------

            Case "COIWriteButtonInsertSalutation" : st = DRARODORGlob.GetResourceString("ui.ribbon.insert.salutation.toolTip")

            Case "COIWriteButtonInsertTextBlock" : st = DRARODORGlob.GetResourceString("ui.ribbon.boilerPlateTextInsert.toolTip")

            Case "COIWriteButtonImportTextBlocks" : st = DRARODORGlob.GetResourceString("ui.ribbon.boilerPlateTextsImport.toolTip")

            ' The Write-window folder buttons reuse the Explorer folder keys. One resource edit
            ' updates both ribbons.
            Case "COIWriteButtonOpenFolderCustomer" : st = DRARODORGlob.GetResourceString("ui.ribbon.folderCustomer.toolTip")

            Case "COIWriteButtonOpenFolderSupplier" : st = DRARODORGlob.GetResourceString("ui.ribbon.folderSupplier.toolTip")

            Case "COIWriteButtonOpenFolderOrder" : st = DRARODORGlob.GetResourceString("ui.ribbon.folderOrder.toolTip")

            Case "COIWriteButtonMailJobDemo" : st = DRARODORGlob.GetResourceString("ui.ribbon.mailJobDemo.toolTip")

            Case "COIWriteButtonMailJobTemplate" : st = DRARODORGlob.GetResourceString("ui.ribbon.mailJobTemplate.toolTip")

                ' --------------------------
                ' 8. Write/ribbonInfoAbout
                ' --------------------------------

            Case "COIWriteButtonInfo" : st = DRARODORGlob.GetResourceString("ui.ribbon.about.toolTip")

                ' --------------------------
                ' popup menu
                ' --------------------------

            Case "MICEmailReminderCreate", "MICEmailReminderAdd" : st = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminder.toolTip")
            ' Popup menu entries use keys under ui.popupMenu rather than ui.ribbon. A reminder
            ' action can therefore read differently in the context menu than on the ribbon.
            Case "MICEmailReminderOverview" : st = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderOverview.toolTip")

            Case "MICEmailReminderSetBack" : st = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack.toolTip")
            ' Each snooze interval has its own key, so the tooltip can name the exact delay. A new
            ' interval needs both a Case and a resource entry.
            Case "MICEmailReminderSetBack15Min" : st = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack15Minutes.toolTip")
            Case "MICEmailReminderSetBack30Min" : st = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack30Minutes.toolTip")
            Case "MICEmailReminderSetBack45Min" : st = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack45Minutes.toolTip")
            Case "MICEmailReminderSetBack1Day" : st = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack1Day.toolTip")
            Case "MICEmailReminderSetBack7Days" : st = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack7Days.toolTip")
            Case "MICEmailReminderSetBack14Days" : st = DRARODORGlob.GetResourceString("ui.popupMenu.emailReminderSetBack14Days.toolTip")

            ' All three project-management variants (plain, by mask, by clipboard) share one
            ' tooltip. Give a variant its own key if its description must differ.
            Case "MICEmailToProjectManagement", "MICEmailToProjectManagementByMask", "MICEmailToProjectManagementByClipboard" : st = DRARODORGlob.GetResourceString("ui.popupMenu.emailToProjectManagement.toolTip")
            Case "MICCrmByMailAddress" : st = DRARODORGlob.GetResourceString("ui.popupMenu.crmByEmailAddress.toolTip")

        End Select

        ' The returned value is either the looked-up text or the empty string from the start.
        Return st

    End Function

#End Region

#Region "RibbonKomponente - OnGetImage"

    ''' <summary>
    ''' Image callback for ribbon groups. It matches control.Id the same way as RC_GetScreentip and
    ''' returns a System.Drawing.Bitmap from My.Resources. Only group Ids are listed, so button Ids
    ''' reach no Case here.
    ''' </summary>
    Public Function RibbonGroup_GetImage(ByVal control As Office.IRibbonControl) As System.Drawing.Bitmap

        ' Starting from Nothing means an unmatched group gets no image from this callback.
        Dim bm As System.Drawing.Bitmap = Nothing

        Select Case control.Id
            ' -------------------------
            ' 1. Explorer/ribbonMail
            ' --------------------------------

            Case "COIExplorerGroupEmail" : bm = My.Resources.neue_email

            ' The Actions group uses the info_32 icon.
            Case "COIExplorerGroupActions" : bm = My.Resources.info_32

            Case "COIExplorerGroupGrabberAutomatic" : bm = My.Resources.Angebot
            Case "COIExplorerGroupOrder" : bm = My.Resources.Vorgang_bearbeiten
            ' The Explorer and Write Open groups both use the Kundenordner bitmap. Replacing that
            ' resource changes both groups.
            Case "COIExplorerGroupOpen" : bm = My.Resources.Kundenordner
            Case "COIExplorerGroupArchiv" : bm = My.Resources.In_DRARODOR_archivieren
            Case "COIExplorerGroupEmailReminder" : bm = My.Resources.undo_blue_32

            Case "COIExplorerGroupSettings" : bm = My.Resources.settings_32

            ' The Info and Version groups share fragezeichen_32. The Write-window pair further
            ' down uses the same bitmap.
            Case "COIExplorerGroupInfo" : bm = My.Resources.fragezeichen_32
            Case "COIExplorerGroupVersion" : bm = My.Resources.fragezeichen_32

                ' --------------------------
                ' 5. Write/ribbonInquiry
                ' --------------------------------

            Case "COIWriteGroupInquiry" : bm = My.Resources.favorit

                ' --------------------------
                ' 6. Write/ribbonNewsletter
                ' --------------------------------

            Case "COIWriteGroupNewsletter" : bm = My.Resources.Kunden_Newsletter_senden

                ' ----------------------------
                ' 7. Write/ribbonMessageInsert
                ' ----------------------------

            Case "COIWriteGroupInsert" : bm = My.Resources.Anrede_einfügen

            ' The boilerplate-text group and the mail-job group below it each use their own
            ' resource image.
            Case "COIWriteGroupBoilerPlateTexts" : bm = My.Resources.Textbaustein
            Case "COIWriteGroupOpen" : bm = My.Resources.Kundenordner

            Case "COIWriteGroupMailJob" : bm = My.Resources.Email_Archiv

                ' --------------------------
                ' 8. Write/ribbonInfoAbout
                ' --------------------------------

            Case "COIWriteGroupInfo" : bm = My.Resources.fragezeichen_32
            Case "COIWriteGroupVersion" : bm = My.Resources.fragezeichen_32

        End Select

        ' The returned value is either the selected bitmap or Nothing when no Case matched the Id.
        Return bm

    End Function

#End Region

End Class
End Namespace
