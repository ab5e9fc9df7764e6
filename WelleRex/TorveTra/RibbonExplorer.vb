' Connects the buttons of the add-in's Outlook explorer ribbon to their actions and keeps the
' ribbon's captions and group visibility in step with the add-in's initialization state. On load,
' or later from a polling timer until DRARODOR reports it is initialized, SetCaptions fills the
' labels from resources and EnableGroups decides which groups are shown. Most action buttons
' follow one path: check the function or AddInAllowed, collect external addresses from the active
' explorer's selection through COAEmailData, validate them with CheckDataOkOrder, log, and start
' the messenger with a command switch and an "/emailList:" argument. Archiving works on the first
' selected mail inside Outlook, and the order-folder button hands the messenger a data file
' instead of addresses.
Imports Microsoft.Office.Interop.Outlook

Namespace TorveTra
''' <summary>
''' Hauptklasse Ribbon der WelleRex
''' 
''' </summary>
''' <remarks>
''' </remarks>
Public Class RibbonExplorer

    ''' <summary>
    ''' If DRARODOR is already initialized, captions are set and groups are shown according to
    ''' InstallationComplete. Otherwise every group but Help is hidden, because EnableGroups keeps
    ''' GroupHelp visible, and the timer is started to finish the setup later.
    ''' </summary>
    Private Sub Ribbon1_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load
        DRARODOR.WriteLog("RibbonExplorer.Ribbon1_Load", 100)
        If DRARODOR.IsInitalized Then
            SetCaptions()
            EnableGroups(DRARODOR.InstallationComplete)
        Else
            EnableGroups(False)
            ' From here TmInitialize_Tick takes over and keeps re-arming itself until IsInitalized
            ' becomes True.
            TmInitialize.Enabled = True
        End If
    End Sub


    Private Sub CmdInfo_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdInfo.Click
        Dim EmailData As New COAEmailData

        ' The second argument is False here, while EnableGroups passes True for the archive check.
        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_CallInfo, False) Then
            EmailData.GetDataFromExplorer(Globals.ThisAddIn.Application.Explorers.Application.ActiveExplorer)
            If EmailData.CheckDataOkOrder Then
                DRARODOR.WriteLog("RibbonExplorer.CmdInfo_Click E-Mail-Adresses: " & EmailData.ExternalAddressesString, 102)
                Dim ParameterString As String = "/emailList:" & EmailData.ExternalAddressesString
                DRARODOR.StartDRARODORMessenger("/info", ParameterString, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This follows the same pattern as CmdInfo_Click, gated by the archive-call function and
    ''' started with the "/archiv" switch. It is distinct from CmdArchive_Click, which archives a
    ''' mail itself.
    ''' </summary>
    Private Sub CmdArchiv_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdShowArchive.Click
        Dim EmailData As New COAEmailData

        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_CallArchiv, False) Then
            EmailData.GetDataFromExplorer(Globals.ThisAddIn.Application.Explorers.Application.ActiveExplorer)
            If EmailData.CheckDataOkOrder Then
                Dim EMailAddresses As String = EmailData.ExternalAddressesString
                DRARODOR.WriteLog("RibbonExplorer.CmdArchiv_Click E-Mail-Adresses: " & EMailAddresses, 103)
                EMailAddresses = "/emailList:" & EMailAddresses
                DRARODOR.StartDRARODORMessenger("/archiv", EMailAddresses, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This follows the same pattern with the new-order function and the "/order" switch. Log code
    ''' 104 identifies this button in the log.
    ''' </summary>
    Private Sub CmdOrder_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdOrder.Click
        Dim EmailData As New COAEmailData

        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_NewOrder, False) Then
            EmailData.GetDataFromExplorer(Globals.ThisAddIn.Application.Explorers.Application.ActiveExplorer)
            If EmailData.CheckDataOkOrder Then
                Dim EMailAddresses As String = EmailData.ExternalAddressesString
                DRARODOR.WriteLog("RibbonExplorer.CmdOrder_Click E-Mail-Adresses: " & EMailAddresses, 104)
                EMailAddresses = "/emailList:" & EMailAddresses
                DRARODOR.StartDRARODORMessenger("/order", EMailAddresses, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This follows the same pattern with the new-offer function and the "/offer" switch. Log code
    ''' 105 identifies this button in the log.
    ''' </summary>
    Private Sub CmdOffer_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdOffer.Click
        Dim EmailData As New COAEmailData

        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_NewOffer, False) Then
            EmailData.GetDataFromExplorer(Globals.ThisAddIn.Application.Explorers.Application.ActiveExplorer)
            If EmailData.CheckDataOkOrder Then
                Dim EMailAddresses As String = EmailData.ExternalAddressesString
                DRARODOR.WriteLog("RibbonExplorer.CmdOffer_Click E-Mail-Adresses: " & EMailAddresses, 105)
                EMailAddresses = "/emailList:" & EMailAddresses
                DRARODOR.StartDRARODORMessenger("/offer", EMailAddresses, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This follows the same pattern with the new-letter function and the "/letter" switch. Log
    ''' code 106 identifies this button in the log.
    ''' </summary>
    Private Sub CmdLetter_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdLetter.Click
        Dim EmailData As New COAEmailData

        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_NewLetter, False) Then
            EmailData.GetDataFromExplorer(Globals.ThisAddIn.Application.Explorers.Application.ActiveExplorer)
            If EmailData.CheckDataOkOrder Then
                Dim EMailAddresses As String = EmailData.ExternalAddressesString
                DRARODOR.WriteLog("RibbonExplorer.CmdLetter_Click E-Mail-Adresses: " & EMailAddresses, 106)
                EMailAddresses = "/emailList:" & EMailAddresses
                DRARODOR.StartDRARODORMessenger("/letter", EMailAddresses, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' No availability or initialization check is made, so the About dialog opens in every state,
    ''' matching the always-visible Help group.
    ''' </summary>
    Private Sub CmdAbout_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdAbout.Click
        Dim FrmInfo As New FrmInfo()

        DRARODOR.WriteLog("RibbonExplorer.CmdAbout_Click", 107)
        FrmInfo.ShowDialog()
    End Sub

    ''' <summary>
    ''' Labels are only replaced when InstallationComplete is True; otherwise they keep the texts
    ''' they had before. The method is called from Load and from the timer once initialization has
    ''' succeeded.
    ''' </summary>
    Private Sub SetCaptions()
        If DRARODOR.InstallationComplete Then
            'Lokale Ressourcen lesen
            TabDRARODOR.Label = DRARODOR.ShowName

            GroupActions.Label = DRARODOR.GetResourceString("ui.ribbon.action.pl")

            CmdInfo.Label = DRARODOR.GetResourceString("ui.ribbon.info")
            CmdInfo.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.info.toolTip")
            CmdShowArchive.Label = DRARODOR.GetResourceString("ui.ribbon.archiv")
            CmdShowArchive.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.archiv.toolTip")
            CmdOrder.Label = DRARODOR.GetResourceString("ui.ribbon.order")
            CmdOrder.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.order.toolTip")
            CmdOffer.Label = DRARODOR.GetResourceString("ui.ribbon.offer")
            CmdOffer.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.offer.toolTip")
            CmdLetter.Label = DRARODOR.GetResourceString("ui.ribbon.letter")
            CmdLetter.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.letter.toolTip")

            GroupOpen.Label = DRARODOR.GetResourceString("ui.ribbon.openFolder")
            CmdFolderOpenCustomer.Label = DRARODOR.GetResourceString("ui.ribbon.openFolderCustomer")
            CmdFolderOpenCustomer.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.openFolderCustomer.toolTip")
            CmdFolderOpenSupplier.Label = DRARODOR.GetResourceString("ui.ribbon.openFolderSupplier")
            CmdFolderOpenSupplier.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.openFolderSupplier.toolTip")
            CmdFolderOpenOrder.Label = DRARODOR.GetResourceString("ui.ribbon.openFolderOrder")
            CmdFolderOpenOrder.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.openFolderOrder.toolTip")

            GroupArchive.Label = DRARODOR.GetResourceString("ui.ribbon.archive")
            CmdDoArchive.Label = DRARODOR.GetResourceString("ui.ribbon.archive.cmdArchive")
            CmdDoArchive.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.archive.cmdArchive.toolTip")

            GroupSettings.Label = DRARODOR.GetResourceString("ui.ribbon.settings")
            CmdSettings.Label = DRARODOR.GetResourceString("ui.ribbon.settings.cmdSettings")
            CmdSettings.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.settings.cmdSettings.toolTip")

            GroupHelp.Label = DRARODOR.GetResourceString("ui.ribbon.help")
            CmdAbout.Label = DRARODOR.GetResourceString("ui.ribbon.about")
            CmdAbout.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.about.toolTip")

            CmdNewEmail.Label = DRARODOR.GetResourceString("ui.ribbon.newEmail")
            CmdNewEmail.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.newEmail.toolTip")

            GroupInfo.Label = DRARODOR.GetResourceString("ui.ribbon.group.info")
            ' The info label stacks LocalPath, a blank line, the localized version caption with
            ' the assembly version, and the last write time of the add-in DLL in AppPath. If that
            ' DLL is not found, File.GetLastWriteTime returns the earliest file-time value rather
            ' than throwing.
            LblVersion.Label = DRARODOR.LocalPath & vbCrLf & vbCrLf & DRARODOR.GetResourceString("ui.ribbon.group.info.label.version") & ": " _
                & My.Application.Info.Version.ToString & vbCrLf _
                & IO.File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString
        End If
    End Sub

    ''' <summary>
    ''' GroupHelp is shown whatever EnableState is. The Archive group needs both EnableState and the
    ''' archive function; for example, EnableState True with archiving unavailable shows every group
    ''' except Archive.
    ''' </summary>
    Private Sub EnableGroups(ByVal EnableState As Boolean)
        GroupActions.Visible = EnableState
        GroupOpen.Visible = EnableState
        ' VB's And does not short-circuit, so CheckFunctionAvailible is called even when
        ' EnableState is False.
        GroupArchive.Visible = EnableState And DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_Archive, True)
        GroupSettings.Visible = EnableState
        GroupHelp.Visible = True
    End Sub

    ''' <summary>
    ''' The timer is switched off first, so no further tick fires while Initialize runs. Initialize
    ''' is only started when the add-in is neither initialized nor already initializing, and a
    ''' still-uninitialized state re-arms the timer for another attempt.
    ''' </summary>
    Private Sub TmInitialize_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmInitialize.Tick
        TmInitialize.Enabled = False
        If DRARODOR.IsInitalized = False And DRARODOR.InitalizeRunning = False Then
            DRARODOR.Initialize()
        End If
        If DRARODOR.IsInitalized Then
            SetCaptions()
            ' Tab visibility is set only on this path; Ribbon1_Load leaves TabDRARODOR.Visible
            ' unchanged.
            TabDRARODOR.Visible = DRARODOR.AddInAllowed
            EnableGroups(DRARODOR.InstallationComplete)
        Else
            TmInitialize.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Each nested check writes its own log code, 1081 through 1084, so the log shows how far
    ''' archiving got before a condition failed.
    ''' </summary>
    Private Sub CmdArchive_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdDoArchive.Click
        Dim MailItem As Microsoft.Office.Interop.Outlook.MailItem
        Dim MailArch As New COAMailArchiver()

        DRARODOR.WriteLog("RibbonExplorer.CmdArchive_Click", 108)
        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_Archive, False) Then
            DRARODOR.WriteLog("RibbonExplorer.CmdArchive_Click Verfügbar", 1081)
            Dim MyExplorer As Microsoft.Office.Interop.Outlook.Explorer = Globals.ThisAddIn.Application.Explorers.Application.ActiveExplorer
            If MyExplorer IsNot Nothing Then
                DRARODOR.WriteLog("RibbonExplorer.CmdArchive_Click Explorer gefunden", 1082)
                If MyExplorer.Selection.Count > 0 Then
                    DRARODOR.WriteLog("RibbonExplorer.CmdArchive_Click E-Mail ausgewählt", 1083)
                    ' Outlook collections are 1-based. Only the first selected item is archived,
                    ' and only if it is a MailItem; other item types are skipped.
                    MailItem = TryCast(MyExplorer.Selection(1), Microsoft.Office.Interop.Outlook.MailItem)
                    If MailItem IsNot Nothing Then
                        MailArch.MailItem = MailItem

                        ' The timestamp uses the round-trip "o" format, which includes fractional
                        ' seconds and the time-zone offset.
                        MailArch.DoArchive(True, COAMailArchiver.COAArchiveOption.aoNormal, Now.ToString("o"), Nothing)
                        DRARODOR.WriteLog("RibbonExplorer.CmdArchive_Click E-Mail archiviert", 1084)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the modal settings dialog closes, EnableGroups(True) runs unconditionally, so the
    ''' groups become visible regardless of InstallationComplete. Captions are not refreshed here.
    ''' </summary>
    Private Sub CmdSettings_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdSettings.Click
        Dim FrmSettings As New FrmSettings()

        DRARODOR.WriteLog("RibbonExplorer.CmdSettings_Click", 109)
        FrmSettings.ShowDialog()
        EnableGroups(True)
    End Sub

    Private Sub CmdNewEmail_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdNewEmail.Click
        ' The Drafts folder is looked up before anything is logged, so a failure to get the
        ' namespace or folder leaves no log entry from this handler.
        Dim objOutlook As Microsoft.Office.Interop.Outlook.NameSpace = Globals.ThisAddIn.Application.GetNamespace("MAPI")
        Dim objFolder As Microsoft.Office.Interop.Outlook.MAPIFolder = objOutlook.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderDrafts)
        Dim objMailItem As Microsoft.Office.Interop.Outlook.MailItem

        DRARODOR.WriteLog("RibbonExplorer.CmdNewEmail_Click", 101)
        ' The mail is created through the Drafts folder's item collection and only displayed.
        ' Nothing here saves or sends it.
        objMailItem = objFolder.Items.Add(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem)
        objMailItem.Display()
    End Sub

    ''' <summary>
    ''' This is gated by AddInAllowed rather than CheckFunctionAvailible; otherwise it follows the
    ''' address path with the "/open_folder_customer" switch. It reuses log code 102 from
    ''' CmdInfo_Click.
    ''' </summary>
    Private Sub CmdFolderOpenCustomer_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdFolderOpenCustomer.Click
        Dim EmailData As New COAEmailData

        If DRARODOR.AddInAllowed Then
            EmailData.GetDataFromExplorer(Globals.ThisAddIn.Application.Explorers.Application.ActiveExplorer)
            If EmailData.CheckDataOkOrder Then
                DRARODOR.WriteLog("RibbonExplorer.CmdFolderOpenCustomer_Click E-Mail-Adresses: " & EmailData.ExternalAddressesString, 102)
                Dim ParameterString As String = "/emailList:" & EmailData.ExternalAddressesString
                DRARODOR.StartDRARODORMessenger("/open_folder_customer", ParameterString, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This matches the customer-folder handler, but uses the "/open_folder_supplier" switch.
    ''' </summary>
    Private Sub CmdFolderOpenSupplier_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdFolderOpenSupplier.Click
        Dim EmailData As New COAEmailData

        If DRARODOR.AddInAllowed Then
            EmailData.GetDataFromExplorer(Globals.ThisAddIn.Application.Explorers.Application.ActiveExplorer)
            If EmailData.CheckDataOkOrder Then
                DRARODOR.WriteLog("RibbonExplorer.CmdFolderOpenSupplier_Click E-Mail-Adresses: " & EmailData.ExternalAddressesString, 102)
                Dim ParameterString As String = "/emailList:" & EmailData.ExternalAddressesString
                DRARODOR.StartDRARODORMessenger("/open_folder_supplier", ParameterString, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Instead of collecting addresses, this hands the first selected item, of any item type, to
    ''' WriteEmailDataForOpenOrderFolder, which returns a file path. The messenger starts only if
    ''' that file exists.
    ''' </summary>
    Private Sub CmdFolderOpenOrder_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdFolderOpenOrder.Click
        Dim EmailDataFile As String
        Dim MyExplorer As Microsoft.Office.Interop.Outlook.Explorer

        If DRARODOR.AddInAllowed Then
            MyExplorer = Globals.ThisAddIn.Application.Explorers.Application.ActiveExplorer
            If MyExplorer IsNot Nothing Then
                DRARODOR.WriteLog("RibbonExplorer.CmdFolderOpenOrder_Click Explorer gefunden", 1082)
                If MyExplorer.Selection.Count > 0 Then
                    If MyExplorer.Selection(1) IsNot Nothing Then
                        EmailDataFile = DRARODOR.WriteEmailDataForOpenOrderFolder(MyExplorer.Selection(1))
                        ' File.Exists returns False for a null or empty path, so a failed write
                        ' simply ends the handler.
                        If IO.File.Exists(EmailDataFile) Then
                            ' The path is wrapped in double quotes so that spaces stay inside one
                            ' argument, for example /email_data:"C:\Temp\a b.xml".
                            DRARODOR.StartDRARODORMessenger("/open_folder_order", "/email_data:""" & EmailDataFile & """", False)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Class
End Namespace
