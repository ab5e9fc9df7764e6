' Drives an Outlook ribbon tab on an open item's inspector. On load it either labels and shows its
' groups at once or, while DRARODOR is not yet initialized, hides the working groups and polls
' with a timer until initialization is done. Most buttons take one path: check that the function
' is available or the add-in allowed, read the active inspector's item into a COAEmailData,
' validate it with CheckDataOkOrder, then start the messenger with an action switch and an
' /emailList: parameter. The open-order button instead writes the subject to a temporary XML file
' and passes that file's path.
Imports Microsoft.Office.Tools.Ribbon
Imports System.Text

Namespace TorveTra
Partial Public Class RibbonView

    ''' <summary>
    ''' If initialization has already finished, captions and groups are set at once; otherwise the
    ''' working groups stay hidden and TmInitialize_Tick takes over.
    ''' </summary>
    Private Sub RibbonView_Load(sender As Object, e As RibbonUIEventArgs) Handles MyBase.Load
        DRARODOR.WriteLog("RibbonView.RibbonView_Load", 200)
        If DRARODOR.IsInitalized Then
            SetCaptions()
            EnableGroups(DRARODOR.InstallationComplete)

        Else
            EnableGroups(False)
            ' The timer is the only retry path in this class; each tick re-enables it until
            ' IsInitalized becomes true.
            Me.TmInitialize.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Nothing is sent unless the availability check for the info action passes and the inspector
    ''' data passes CheckDataOkOrder; either failure ends the click silently here.
    ''' </summary>
    Private Sub CmdInfo_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdInfo.Click
        Dim eMailData As New COAEmailData
        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_CallInfo, False) Then
            ' The data is read from the active inspector on every click, so the addresses follow
            ' the item currently open rather than any earlier state.
            eMailData.GetDataFromInspector(Globals.ThisAddIn.Application.ActiveInspector)
            If eMailData.CheckDataOkOrder Then
                DRARODOR.WriteLog("RibbonExplorer.CmdInfo_Click E-Mail-Adresses: " & eMailData.ExternalAddressesString, 102)
                ' The addresses from ExternalAddressesString go after the /emailList: switch. The
                ' first argument to StartDRARODORMessenger picks the action.
                Dim paramString As String = "/emailList:" & eMailData.ExternalAddressesString
                DRARODOR.StartDRARODORMessenger("/info", paramString, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This handler is wired to CmdShowArchive, not CmdDoArchive; it follows the info flow with the
    ''' archive-call check, the /archiv action and log code 103, while actual archiving is in
    ''' CmdArchive_Click.
    ''' </summary>
    Private Sub CmdArchiv_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdShowArchive.Click
        Dim eMailData As New COAEmailData
        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_CallArchiv, False) Then
            eMailData.GetDataFromInspector(Globals.ThisAddIn.Application.ActiveInspector)
            If eMailData.CheckDataOkOrder Then
                Dim eMailAdressesString As String = eMailData.ExternalAddressesString
                DRARODOR.WriteLog("RibbonExplorer.CmdArchiv_Click E-Mail-Adresses: " & eMailAdressesString, 103)
                Dim paramString As String = "/emailList:" & eMailAdressesString
                DRARODOR.StartDRARODORMessenger("/archiv", paramString, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the info button, differing only in the function checked, the /order action and
    ''' log code 104; a change to the shared flow has to be repeated in each of these handlers.
    ''' </summary>
    Private Sub CmdOrder_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdOrder.Click
        Dim eMailData As New COAEmailData
        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_NewOrder, False) Then
            eMailData.GetDataFromInspector(Globals.ThisAddIn.Application.ActiveInspector)
            If eMailData.CheckDataOkOrder Then
                Dim eMailAdressesString As String = eMailData.ExternalAddressesString
                DRARODOR.WriteLog("RibbonExplorer.CmdOrder_Click E-Mail-Adresses: " & eMailAdressesString, 104)
                Dim paramString As String = "/emailList:" & eMailAdressesString
                DRARODOR.StartDRARODORMessenger("/order", paramString, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Offer variant of the same flow: COA_FT_NewOffer check, /offer action, log code 105.
    ''' </summary>
    Private Sub CmdOffer_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdOffer.Click
        Dim eMailData As New COAEmailData
        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_NewOffer, False) Then
            eMailData.GetDataFromInspector(Globals.ThisAddIn.Application.ActiveInspector)
            If eMailData.CheckDataOkOrder Then
                Dim eMailAdressesString As String = eMailData.ExternalAddressesString
                DRARODOR.WriteLog("RibbonExplorer.CmdOffer_Click E-Mail-Adresses: " & eMailAdressesString, 105)
                Dim paramString As String = "/emailList:" & eMailAdressesString
                DRARODOR.StartDRARODORMessenger("/offer", paramString, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Letter variant of the same flow: COA_FT_NewLetter check, /letter action, log code 106.
    ''' </summary>
    Private Sub CmdLetter_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdLetter.Click
        Dim eMailData As New COAEmailData
        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_NewLetter, False) Then
            eMailData.GetDataFromInspector(Globals.ThisAddIn.Application.ActiveInspector)
            If eMailData.CheckDataOkOrder Then
                Dim eMailAdressesString As String = eMailData.ExternalAddressesString
                DRARODOR.WriteLog("RibbonExplorer.CmdLetter_Click E-Mail-Adresses: " & eMailAdressesString, 106)
                Dim paramString As String = "/emailList:" & eMailAdressesString
                DRARODOR.StartDRARODORMessenger("/letter", paramString, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The dialog is shown modally, so the click does not return until it is closed.
    ''' </summary>
    Private Sub CmdAbout_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdAbout.Click
        Dim FrmInfo As New FrmInfo
        DRARODOR.WriteLog("RibbonView.CmdAbout_Click", 206)
        FrmInfo.ShowDialog()
    End Sub

    ''' <summary>
    ''' Labels and screen tips are replaced only when installation is complete; otherwise the
    ''' controls keep whatever labels they already had, since nothing else in this class sets them.
    ''' </summary>
    Private Sub SetCaptions()
        If DRARODOR.InstallationComplete Then
            Me.TabDRARODOR.Label = DRARODOR.ShowName
            Me.GroupActions.Label = DRARODOR.GetResourceString("ui.ribbon.action.pl")
            Me.CmdInfo.Label = DRARODOR.GetResourceString("ui.ribbon.info")
            Me.CmdInfo.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.info.toolTip")
            Me.CmdShowArchive.Label = DRARODOR.GetResourceString("ui.ribbon.archiv")
            Me.CmdShowArchive.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.archiv.toolTip")
            Me.CmdOrder.Label = DRARODOR.GetResourceString("ui.ribbon.order")
            Me.CmdOrder.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.order.toolTip")
            Me.CmdOffer.Label = DRARODOR.GetResourceString("ui.ribbon.offer")
            Me.CmdOffer.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.offer.toolTip")
            Me.CmdLetter.Label = DRARODOR.GetResourceString("ui.ribbon.letter")
            Me.CmdLetter.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.letter.toolTip")
            Me.GroupOpen.Label = DRARODOR.GetResourceString("ui.ribbon.openFolder")
            Me.CmdFolderOpenCustomer.Label = DRARODOR.GetResourceString("ui.ribbon.openFolderCustomer")
            Me.CmdFolderOpenCustomer.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.openFolderCustomer.toolTip")
            Me.CmdFolderOpenSupplier.Label = DRARODOR.GetResourceString("ui.ribbon.openFolderSupplier")
            Me.CmdFolderOpenSupplier.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.openFolderSupplier.toolTip")
            Me.CmdFolderOpenOrder.Label = DRARODOR.GetResourceString("ui.ribbon.openFolderOrder")
            Me.CmdFolderOpenOrder.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.openFolderOrder.toolTip")
            Me.GroupArchive.Label = DRARODOR.GetResourceString("ui.ribbon.archive")
            Me.CmdDoArchive.Label = DRARODOR.GetResourceString("ui.ribbon.archive.cmdArchive")
            Me.CmdDoArchive.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.archive.cmdArchive.toolTip")
            Me.GroupSettings.Label = DRARODOR.GetResourceString("ui.ribbon.settings")
            Me.CmdSettings.Label = DRARODOR.GetResourceString("ui.ribbon.settings.cmdSettings")
            Me.CmdSettings.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.settings.cmdSettings.toolTip")
            Me.GroupHelp.Label = DRARODOR.GetResourceString("ui.ribbon.help")
            Me.CmdAbout.Label = DRARODOR.GetResourceString("ui.ribbon.about")
            Me.CmdAbout.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.about.toolTip")
            Me.GroupInfo.Label = DRARODOR.GetResourceString("ui.ribbon.group.info")
            Me.LblVersion.Label = DRARODOR.LocalPath & vbNewLine & vbNewLine & DRARODOR.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString & vbNewLine & System.IO.File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString
        End If

    End Sub

    ''' <summary>
    ''' The help group is always visible, so the about dialog stays reachable even when everything
    ''' else is hidden. Because And is used rather than AndAlso, CheckFunctionAvailible for
    ''' archiving is called even when EnableState is False.
    ''' </summary>
    Private Sub EnableGroups(ByVal EnableState As Boolean)
        Me.GroupActions.Visible = EnableState
        Me.GroupOpen.Visible = EnableState
        Me.GroupArchive.Visible = EnableState And DRARODOR.ArchiveAllowed And DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_Archive, True)
        Me.GroupSettings.Visible = EnableState
        Me.GroupHelp.Visible = True
    End Sub

    Private Sub TmInitialize_Tick(sender As Object, e As EventArgs) Handles TmInitialize.Tick
        ' Disabling first stops further ticks while this one runs; it is re-enabled at the end
        ' only if initialization is still incomplete.
        Me.TmInitialize.Enabled = False
        ' Initialize is started only when neither initialized nor already running, so ticks during
        ' a long initialization just wait and reschedule.
        If DRARODOR.IsInitalized = False And DRARODOR.InitalizeRunning = False Then
            DRARODOR.Initialize()

        End If
        If DRARODOR.IsInitalized Then
            SetCaptions()
            ' Unlike the load path, this path also shows or hides the whole tab according to
            ' AddInAllowed.
            Me.TabDRARODOR.Visible = DRARODOR.AddInAllowed
            EnableGroups(DRARODOR.InstallationComplete)
        Else
            Me.TmInitialize.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Log codes 207, 2071 and 2072 bracket the steps, so a log with 2071 but no 2072 means
    ''' DoArchive did not complete.
    ''' </summary>
    Private Sub CmdArchive_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdDoArchive.Click
        Const ProcedureTitel As String = "RibbonView.CmdArchive_Click"
        DRARODOR.WriteLog(ProcedureTitel, 207)
        If DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_Archive, False) Then
            DRARODOR.WriteLog(ProcedureTitel & " Verfügbar", 2071)
            Dim coaArchiver As New COAMailArchiver
            coaArchiver.MailItem = Globals.ThisAddIn.Application.ActiveInspector.CurrentItem
            ' The timestamp is the current time in the round-trip "o" format, which keeps the
            ' date, time to fractions of a second and the offset.
            coaArchiver.DoArchive(True, COAMailArchiver.COAArchiveOption.aoNormal, Now.ToString("o"), Nothing)
            DRARODOR.WriteLog(ProcedureTitel & " archiviert", 2072)
        End If


    End Sub

    Private Sub CmdSettings_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdSettings.Click
        Dim FrmInfo As New FrmSettings
        DRARODOR.WriteLog("RibbonView.CmdSettings_Click", 208)
        FrmInfo.ShowDialog()
        ' After the dialog closes, groups are shown with EnableState True whatever
        ' InstallationComplete is; the archive group still depends on its own two checks.
        EnableGroups(True)
    End Sub

    ''' <summary>
    ''' Gated by AddInAllowed instead of CheckFunctionAvailible; otherwise the same address flow
    ''' with the /open_folder_customer action.
    ''' </summary>
    Private Sub CmdFolderOpenCustomer_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdFolderOpenCustomer.Click
        Dim paramString As String
        Dim eMailData As New COAEmailData

        If DRARODOR.AddInAllowed Then
            eMailData.GetDataFromInspector(Globals.ThisAddIn.Application.ActiveInspector)
            If eMailData.CheckDataOkOrder Then
                DRARODOR.WriteLog("RibbonView.CmdFolderOpenCustomer_Click E-Mail-Adresses: " & eMailData.ExternalAddressesString, 102)
                paramString = "/emailList:" & eMailData.ExternalAddressesString
                DRARODOR.StartDRARODORMessenger("/open_folder_customer", paramString, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Supplier counterpart of the customer button, with the /open_folder_supplier action and the
    ''' same AddInAllowed gate.
    ''' </summary>
    Private Sub CmdFolderOpenSupplier_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdFolderOpenSupplier.Click
        Dim paramString As String
        Dim eMailData As New COAEmailData
        If DRARODOR.AddInAllowed Then
            eMailData.GetDataFromInspector(Globals.ThisAddIn.Application.ActiveInspector)
            If eMailData.CheckDataOkOrder Then
                DRARODOR.WriteLog("RibbonView.CmdFolderOpenSupplier_Click E-Mail-Adresses: " & eMailData.ExternalAddressesString, 102)
                paramString = "/emailList:" & eMailData.ExternalAddressesString
                DRARODOR.StartDRARODORMessenger("/open_folder_supplier", paramString, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes a file path instead of addresses; the messenger starts only if the XML file exists,
    ''' and the path is wrapped in quotes so a path with spaces stays one value after /email_data:.
    ''' </summary>
    Private Sub CmdFolderOpenOrder_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdFolderOpenOrder.Click
        Dim EMailDataPath As String
        DRARODOR.WriteLog("CmdFolderOpenOrder_Click Start: ", 102)
        If DRARODOR.AddInAllowed AndAlso Globals.ThisAddIn.Application.ActiveInspector.CurrentItem IsNot Nothing Then
            EMailDataPath = WriteEmailDataForOpenOrderFolder(Globals.ThisAddIn.Application.ActiveInspector.CurrentItem)
            If System.IO.File.Exists(EMailDataPath) Then
                DRARODOR.StartDRARODORMessenger("/open_folder_order", "/email_data:""" & EMailDataPath & """", False)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Writes a small XML file with a root DRARODOROpenOrderFolder and a single subject element, and
    ''' returns its path, or "" if the file is not there afterwards.
    ''' </summary>
    Private Function WriteEmailDataForOpenOrderFolder(mi As Microsoft.Office.Interop.Outlook.MailItem) As String

        Dim EMailFilePath As String
        Dim enc As System.Text.UTF8Encoding
        Dim writer As Xml.XmlTextWriter

        ' The name ends in a timestamp down to milliseconds, e.g. a click at 14:03:07.125 gives
        ' EMail_<date>_140307125.xml in LocalTempPath.
        EMailFilePath = DRARODOR.LocalTempPath & "\" & "EMail_" & Now.ToString("yyyyMMdd_HHmmssfff") & ".xml"

        ' A UTF8Encoding built with the default constructor has an empty preamble, so the file is
        ' written without a byte order mark while the XML declaration still names utf-8.
        enc = New System.Text.UTF8Encoding()
        writer = New Xml.XmlTextWriter(EMailFilePath, enc)
        writer.Formatting = Xml.Formatting.Indented
        writer.Indentation = 4
        writer.WriteStartDocument()
        writer.WriteStartElement("DRARODOROpenOrderFolder")
        ' WriteElementString escapes markup characters, so a subject such as "A & B" is stored as
        ' A &amp; B and reads back unchanged.
        writer.WriteElementString("subject", mi.Subject)
        writer.WriteEndElement()
        ' Close flushes the writer and releases the file, which must happen before the existence
        ' check and before the messenger opens it.
        writer.Close()

        ' Returning "" makes the caller's File.Exists check fail, so no messenger is started for a
        ' file that was not written.
        If Not System.IO.File.Exists(EMailFilePath) Then EMailFilePath = ""
        WriteEmailDataForOpenOrderFolder = EMailFilePath

    End Function


End Class
End Namespace
