' Shows a window that links one Outlook mail item to a row in a project-management system, with
' the mail's date, sender, recipients and subject at the top and the row groups and their rows
' below. On load, a single BackgroundWorker runs a fixed chain of jobs (users, then row groups,
' then rows), and each job's End step on the UI thread starts the next. ShowProgress,
' ShowProjectManagement and ShowResult decide which of three percent-sized rows of the main table
' gets the space. Choosing an existing row, or creating one through FrmProjectManagementNewRow,
' saves the mail as a .msg file and hands its path, its subject and the row id to the shared data
' handler in a further worker job. Results travel between the worker and the UI through form
' fields. A successful connect closes the form through a two-second timer, and the clipboard
' button closes it without using the worker.
Imports System.ComponentModel
Imports DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
Imports DRARODOR.UI.Globals
Imports DRARODOR.UI.WindowsFormsElements
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.TableLayout
Imports System.IO

Namespace WelleRex
''' <summary>
''' The caller sets MailItem before showing the form. Load leaves the mail labels empty when it is
''' Nothing, but the connect path calls SaveAs on it, so without a mail item that call throws and
''' the exception is reported in a message box.
''' </summary>
Public Class FrmConnectToProjectManagement

#Region "members"

    ' Outlook E-Mail
    Private m_mailItem As Microsoft.Office.Interop.Outlook.MailItem

    ' Schriftarten
    Private m_fontSettings As Font
    ''' <summary>
    ''' Both fonts are built in the constructor from the form's own font family. The 10 pt settings
    ''' font is used for labels, list entries and buttons; this 12 pt font is used only for the
    ''' result message.
    ''' </summary>
    Private m_fontResult As Font

    ' Farben
    Private m_rowCountBackColor As Color

    ' Statusleiste
    Private m_statusBar As RibbonStatusBar
    ''' <summary>
    ''' The left item shows the executable's file name. The right item shows the version and the
    ''' last write date of the executable.
    ''' </summary>
    Private m_statusLabelApplicaiton As BarStaticItem
    Private m_statusLabelVersion As BarStaticItem

    ' Gruppen
    Private m_tlpMain As DRARODORTableLayoutPanelMain

    ''' <summary>
    ''' Each header label pairs with a value label in the same row. Headers sit in column 1 and
    ''' values in column 3, in rows 1, 3, 5 and 7 of m_tlpInfoEmail; the rows in between are 2-pixel
    ''' spacers.
    ''' </summary>
    Private m_groupControlInfoEmail As DRARODORDevExGroupControl
    Private m_tlpInfoEmail As DRARODORTableLayoutPanelSub
    Private m_labelEmailDateHeader As DRARODORDevExLabelDataHeader
    Private m_labelEmailDate As DRARODORDevExLabelDataHeader
    Private m_labelEmailSenderHeader As DRARODORDevExLabelDataHeader
    Private m_labelEmailSender As DRARODORDevExLabelDataHeader
    Private m_labelEmailRecipientsHeader As DRARODORDevExLabelDataHeader
    Private m_labelEmailRecipients As DRARODORDevExLabelDataHeader
    Private m_labelEmailSubjectHeader As DRARODORDevExLabelDataHeader
    Private m_labelEmailSubject As DRARODORDevExLabelDataHeader

    Private m_groupControlProjectManagement As DRARODORDevExGroupControl
    Private m_tlpProjectManagement As DRARODORTableLayoutPanelSub

    ''' <summary>
    ''' This is the index of the m_tlpMain row that holds the project-management group. Together
    ''' with m_rowIndexProgress and m_rowIndexResult, the three Show methods use it to give height
    ''' 100 to exactly one of rows 3, 4 and 5 and height 0 to the other two.
    ''' </summary>
    Private m_rowIndexProjectManagemet As Integer = 0

    Private m_labelProjectManagementRowGroupHeader As DRARODORDevExLabelDataHeader
    ''' <summary>
    ''' Declared WithEvents so that CustomizeItem can fill the templated cells and
    ''' SelectedIndexChanged can refill the row list for the chosen group.
    ''' </summary>
    Private WithEvents m_listBoxProjectManagementRowGroup As DRARODORDevExImageListBox

    ''' <summary>
    ''' This template and its three elements are set up once in the constructor. DoScaling later
    ''' reaches the same columns again through Templates(0).
    ''' </summary>
    Private m_listBoxProjectManagementRowGroupTemplate As ItemTemplateBase
    Private m_listBoxProjectManagementRowGroupTemplateElementImage As TemplatedItemElement
    Private m_listBoxProjectManagementRowGroupTemplateElementName As TemplatedItemElement
    ''' <summary>
    ''' The element shows the number of rows counted for the group in DoReadProjectManagementRows.
    ''' </summary>
    Private m_listBoxProjectManagementRowGroupTemplateElementRowsCount As TemplatedItemElement

    Private m_labelProjectManagementRowHeader As DRARODORDevExLabelDataHeader
    ''' <summary>
    ''' Declared WithEvents so that CustomizeItem can put each row's subject and user image into the
    ''' template cells.
    ''' </summary>
    Private WithEvents m_listBoxProjectManagementRow As DRARODORDevExImageListBox

    Private m_listBoxProjectManagementRowTemplate As ItemTemplateBase
    Private m_listBoxProjectManagementRowTemplateElementName As TemplatedItemElement
    Private m_listBoxProjectManagementRowTemplateElementImage As TemplatedItemElement

    ''' <summary>
    ''' Declared WithEvents so that the Click handlers below are wired. The three project-management
    ''' buttons live inside the group control, so they are hidden whenever ShowProgress or
    ''' ShowResult hides that group.
    ''' </summary>
    Private WithEvents m_buttonConnectToNewProjectManagementRow As DRARODORDevExButton
    Private WithEvents m_buttonConnectToSelectedProjectManagementRow As DRARODORDevExButton
    Private WithEvents m_buttonCopyToClipboard As DRARODORDevExButton

    Private m_tlpProgress As DRARODORTableLayoutPanelSub
    Private m_progressPanelProgress As DRARODORDevProgressPanel
    ''' <summary>
    ''' Row 4 of m_tlpMain; the constructor gives it 100 percent, so the progress panel is the first
    ''' thing the user sees.
    ''' </summary>
    Private m_rowIndexProgress As Integer = 0

    Private m_tlpResult As DRARODORTableLayoutPanelSub
    Private m_labelResult As DRARODORDevExLabel
    ''' <summary>
    ''' Row 5 of m_tlpMain; it only gets space in ShowResult after a successful connect.
    ''' </summary>
    Private m_rowIndexResult As Integer = 0

    Private m_tlpButtons As DRARODORTableLayoutPanelSub
    ''' <summary>
    ''' This button opens the configured project-management URL. It sits in m_tlpButtons, outside
    ''' the three swapped rows, so it stays visible in every state.
    ''' </summary>
    Private WithEvents m_buttonOpenPm As DRARODORDevExButton

    ' Background-Worker
    Private WithEvents m_bgw As BackgroundWorker
    ''' <summary>
    ''' The values are passed as the RunWorkerAsync argument and dispatched in both DoWork and
    ''' RunWorkerCompleted. wjNothing has no case in either Select Case, so a worker started with it
    ''' would do nothing and end nothing.
    ''' </summary>
    Private Enum WorkerJobs
        wjNothing
        wjReadUsers = 21
        wjReadProjectManagementRowGroups = 31
        wjReadProjectManagementRows = 32
        wjConnectEmailToRow = 51
    End Enum
    ''' <summary>
    ''' DoWork writes this on the worker thread, and RunWorkerCompleted reads it afterwards on the
    ''' UI thread. Jobs are only started from an End step or a button handler while no other job
    ''' runs, so the value always belongs to the job that just finished.
    ''' </summary>
    Private m_activeWorkerJob As WorkerJobs

    ' Timer, um Ergebnis zu zeigen
    Private WithEvents m_timerShowResult As System.Windows.Forms.Timer

    ''' <summary>
    ''' The Do methods set these fields on the worker thread, and the End methods read them on the
    ''' UI thread. RunWorkerCompleted overwrites them with False and the exception message when
    ''' DoWork threw, so an exception is reported like a failure from the handler.
    ''' </summary>
    Private m_dataHandlingResult As Boolean
    Private m_dataHandlingErrortext As String

    ''' <summary>
    ''' While True, SelectedIndexChanged on the group list does not call ShowRows, so list changes
    ''' made by code do not trigger a refill.
    ''' </summary>
    Private m_initialHandling As Boolean = False

    ''' <summary>
    ''' Filled by DoReadUsers through DRARODORGlob.ReadDrarodorUsers during the first worker job.
    ''' </summary>
    Private m_drarodorUsers As ProjectManagementDrarodorUsers = Nothing
    ''' <summary>
    ''' These hold the complete lists from the data handler. ShowRowGroups and ShowRows only filter
    ''' them for display, and DoReadProjectManagementRows writes each group's RowCount from m_rows.
    ''' </summary>
    Private m_rowGroups As IEnumerable(Of ProjectManagementRowGroupModel) = Nothing
    Private m_rows As IEnumerable(Of ProjectManagementRow) = Nothing

    ''' <summary>
    ''' Set by StartConnectEmailToRow on the UI thread before the worker starts, and read by
    ''' DoConnectEmailToRow on the worker thread.
    ''' </summary>
    Private m_rowId As Integer

    ''' <summary>
    ''' The path of the .msg file written by StartConnectEmailToRow. The worker passes it, together
    ''' with the subject copied into m_emailSubject, to ConnectEmailToRow, so it never touches the
    ''' Outlook item itself.
    ''' </summary>
    Private m_emailFilePath As String
    Private m_emailSubject As String

    ''' <summary>
    ''' Shared, so the first form instance in the process creates it from the global settings and
    ''' later instances reuse it. It is also handed to FrmProjectManagementNewRow.
    ''' </summary>
    Private Shared m_pmDataHandler As ProjectManagamentDataHandler = Nothing

#End Region

#Region "properties"

    ''' <summary>
    ''' This is the Outlook item being linked. It has to be set before Load runs, because Load only
    ''' reads it once to fill the labels.
    ''' </summary>
    Public Property MailItem As Microsoft.Office.Interop.Outlook.MailItem
        Get
            Return m_mailItem
        End Get
        Set(value As Microsoft.Office.Interop.Outlook.MailItem)
            m_mailItem = value
        End Set
    End Property

#End Region

#Region "construction and initializing"

    ''' <summary>
    ''' All controls are built in code here, not in the designer file. The main table is sized from
    ''' the status bar, so the status bar is created and added first. Every pixel size given here is
    ''' the 100 percent value that DoScaling multiplies later.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Skin setzen
        DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(DevExpress.LookAndFeel.SkinStyle.Office2019White)

        ' Allgemeines Setup zum Formular
        Icon = My.Resources.pm
        ShowInTaskbar = True
        BackColor = Color.White
        ' These base sizes of 1024 x 700 and the 960 x 640 minimum are repeated in DoScaling;
        ' change both places together.
        Width = 1024
        Height = 700
        MinimumSize = New Drawing.Size(960, 640)
        StartPosition = FormStartPosition.CenterScreen

        ' Both sizes are in points and are not scaled in DoScaling, since Windows already scales
        ' point-based fonts with the DPI.
        m_fontSettings = New Font(Font.FontFamily, 10, FontStyle.Regular)
        m_fontResult = New Font(Font.FontFamily, 12, FontStyle.Regular)

        ' Used as the text colour of the row count in the group list, and applied only when the
        ' count is above zero.
        m_rowCountBackColor = Color.FromArgb(41, 113, 162)

        Text = DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.header")

        ' StatusBar
        Dim ribbon = New RibbonControl
        m_statusBar = New RibbonStatusBar
        m_statusBar.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        m_statusBar.Dock = DockStyle.Bottom
        m_statusBar.ShowSizeGrip = False
        m_statusBar.Ribbon = ribbon

        ' Add to the Status Bar's ItemLinks
        m_statusLabelApplicaiton = New BarStaticItem
        m_statusLabelApplicaiton.Caption = IO.Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
        m_statusBar.ItemLinks.Add(m_statusLabelApplicaiton)
        m_statusLabelVersion = New BarStaticItem
        ' The caption is the resource label, the file version of the executable, and the
        ' executable's last write time as a short date, joined with a dash.
        m_statusLabelVersion.Caption = $"{DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.version")} {DRARODOR.UI.Globals.Globals.GetFileVersionInfo(System.Windows.Forms.Application.ExecutablePath).ToString} - {IO.File.GetLastWriteTime(System.Windows.Forms.Application.ExecutablePath).ToShortDateString}"
        ' Add returns the new item link, so the right alignment is set directly on the link.
        m_statusBar.ItemLinks.Add(m_statusLabelVersion).UserAlignment = BarItemLinkAlignment.Right

        ' The status bar is added before the main table is created, because m_statusBar.Top is
        ' read in the next statement.
        Controls.Add(m_statusBar)

        ' Main
        m_tlpMain = New DRARODORTableLayoutPanelMain(ClientRectangle.Width, m_statusBar.Top, 3, 8)
        m_tlpMain.Left = 0
        m_tlpMain.Top = 0
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))

        ' Rows from top to bottom: a 16 px spacer, 168 px for the mail details, a 16 px spacer,
        ' then the three swapped percent rows (project management, progress, result), a 16 px
        ' spacer and 38 px for the button strip. Rows 3 to 5 start at 0/100/0, so progress shows
        ' first.
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 168))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 0))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 0))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 38))

        Controls.Add(m_tlpMain)

        ' Details zur E-Mail
        m_groupControlInfoEmail = New DRARODORDevExGroupControl(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.infoEmail.header"), 0)
        m_groupControlInfoEmail.AppearanceCaption.Font = New Font(Font.FontFamily, 16, FontStyle.Regular)
        m_tlpMain.Controls.Add(m_groupControlInfoEmail, 1, 1)

        ' Five columns and nine rows: margins of 16 px surround a 96 px header column and a value
        ' column that takes the rest. Four 24 px data rows alternate with 2 px spacers, and a
        ' final percent row takes any leftover height.
        m_tlpInfoEmail = New DRARODORTableLayoutPanelSub(5, 9)
        m_tlpInfoEmail.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 16))
        m_tlpInfoEmail.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 96))
        m_tlpInfoEmail.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 16))
        m_tlpInfoEmail.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        m_tlpInfoEmail.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 16))

        m_tlpInfoEmail.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))
        m_tlpInfoEmail.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpInfoEmail.RowStyles.Add(New RowStyle(SizeType.Absolute, 2))
        m_tlpInfoEmail.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpInfoEmail.RowStyles.Add(New RowStyle(SizeType.Absolute, 2))
        m_tlpInfoEmail.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpInfoEmail.RowStyles.Add(New RowStyle(SizeType.Absolute, 2))
        m_tlpInfoEmail.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpInfoEmail.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        m_groupControlInfoEmail.Controls.Add(m_tlpInfoEmail)
        m_tlpInfoEmail.Dock = DockStyle.Fill

        m_labelEmailDateHeader = New DRARODORDevExLabelDataHeader(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.infoEmail.dateHeader"), m_fontSettings, HorzAlignment.Default)
        m_tlpInfoEmail.Controls.Add(m_labelEmailDateHeader, 1, 1)
        ' The value labels start empty; Load fills them from the mail item.
        m_labelEmailDate = New DRARODORDevExLabelDataHeader("", m_fontSettings, HorzAlignment.Default)
        m_tlpInfoEmail.Controls.Add(m_labelEmailDate, 3, 1)

        m_labelEmailSenderHeader = New DRARODORDevExLabelDataHeader(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.infoEmail.senderHeader"), m_fontSettings, HorzAlignment.Default)
        m_tlpInfoEmail.Controls.Add(m_labelEmailSenderHeader, 1, 3)
        m_labelEmailSender = New DRARODORDevExLabelDataHeader("", m_fontSettings, HorzAlignment.Default)
        m_tlpInfoEmail.Controls.Add(m_labelEmailSender, 3, 3)

        m_labelEmailRecipientsHeader = New DRARODORDevExLabelDataHeader(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.infoEmail.recipientsHeader"), m_fontSettings, HorzAlignment.Default)
        m_tlpInfoEmail.Controls.Add(m_labelEmailRecipientsHeader, 1, 5)
        m_labelEmailRecipients = New DRARODORDevExLabelDataHeader("", m_fontSettings, HorzAlignment.Default)
        m_tlpInfoEmail.Controls.Add(m_labelEmailRecipients, 3, 5)

        m_labelEmailSubjectHeader = New DRARODORDevExLabelDataHeader(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.infoEmail.subjectHeader"), m_fontSettings, HorzAlignment.Default)
        m_tlpInfoEmail.Controls.Add(m_labelEmailSubjectHeader, 1, 7)
        m_labelEmailSubject = New DRARODORDevExLabelDataHeader("", m_fontSettings, HorzAlignment.Default)
        m_tlpInfoEmail.Controls.Add(m_labelEmailSubject, 3, 7)

        ' Projekt-Verwaltung
        m_groupControlProjectManagement = New DRARODORDevExGroupControl(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.projectManagement.header"), 0)
        m_groupControlProjectManagement.AppearanceCaption.Font = New Font(Font.FontFamily, 16, FontStyle.Regular)
        m_groupControlProjectManagement.Visible = False
        m_tlpMain.Controls.Add(m_groupControlProjectManagement, 1, 3)
        ' Must equal the row used in the Add call above, because ShowProgress,
        ' ShowProjectManagement and ShowResult resize the row by this index.
        m_rowIndexProjectManagemet = 3

        ' Six columns: a 16 px margin, 240 px for the group list, a 32 px gap, the row list taking
        ' the rest, 280 px for the buttons and a 16 px margin. Of the eleven rows, row 3 stretches
        ' and rows 5, 7 and 9 hold the 24 px buttons.
        m_tlpProjectManagement = New DRARODORTableLayoutPanelSub(6, 11)
        m_tlpProjectManagement.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 16))
        m_tlpProjectManagement.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 240))
        m_tlpProjectManagement.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 32))
        m_tlpProjectManagement.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        m_tlpProjectManagement.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 280))
        m_tlpProjectManagement.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 16))

        m_tlpProjectManagement.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))
        m_tlpProjectManagement.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpProjectManagement.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
        m_tlpProjectManagement.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        m_tlpProjectManagement.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
        m_tlpProjectManagement.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpProjectManagement.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
        m_tlpProjectManagement.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpProjectManagement.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
        m_tlpProjectManagement.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpProjectManagement.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))

        m_groupControlProjectManagement.Controls.Add(m_tlpProjectManagement)
        m_tlpProjectManagement.Dock = DockStyle.Fill

        m_labelProjectManagementRowGroupHeader = New DRARODORDevExLabelDataHeader(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.projectManagement.rowGroupHeader"), m_fontSettings, HorzAlignment.Default)
        m_tlpProjectManagement.Controls.Add(m_labelProjectManagementRowGroupHeader, 1, 1)

        ' The group list starts at row 3 and spans seven rows, down to row 9. It therefore runs
        ' beside both the row list and the three buttons below it.
        m_listBoxProjectManagementRowGroup = New DRARODORDevExImageListBox()
        m_tlpProjectManagement.Controls.Add(m_listBoxProjectManagementRowGroup, 1, 3)
        m_tlpProjectManagement.SetRowSpan(m_listBoxProjectManagementRowGroup, 7)
        m_listBoxProjectManagementRowGroup.ItemHeight = 32

        ' Attribut-Template für Row-Group erstellen
        m_listBoxProjectManagementRowGroupTemplate = New ItemTemplateBase()
        m_listBoxProjectManagementRowGroupTemplate.Name = "templateRowGroup"

        ' Definition Spaltenaufteilung
        Dim tcd As TableColumnDefinition = New TableColumnDefinition
        tcd.Length.Type = TableDefinitionLengthType.Pixel
        tcd.PaddingLeft = 4
        tcd.PaddingRight = 4
        tcd.Length.Value = 36
        m_listBoxProjectManagementRowGroupTemplate.Columns.Add(tcd)

        tcd = New TableColumnDefinition
        tcd.Length.Value = 168
        tcd.PaddingLeft = 8
        m_listBoxProjectManagementRowGroupTemplate.Columns.Add(tcd)
        tcd = New TableColumnDefinition
        tcd.Length.Value = 36
        tcd.PaddingRight = 8
        m_listBoxProjectManagementRowGroupTemplate.Columns.Add(tcd)

        ' Definition Zeilenaufteilung
        Dim trd As TableRowDefinition = New TableRowDefinition()
        m_listBoxProjectManagementRowGroupTemplate.Rows.Add(trd)

        ' Element für Abteilungsname erstellen
        m_listBoxProjectManagementRowGroupTemplateElementImage = New TemplatedItemElement()
        m_listBoxProjectManagementRowGroupTemplateElementImage.FieldName = "Image"

        m_listBoxProjectManagementRowGroupTemplateElementImage.Text = ""
        m_listBoxProjectManagementRowGroupTemplateElementImage.ImageOptions.ImageAlignment = TileItemContentAlignment.MiddleCenter
        m_listBoxProjectManagementRowGroupTemplateElementImage.ImageOptions.ImageScaleMode = TileItemImageScaleMode.Squeeze
        ' ColumnIndex and RowIndex place the element into the template's grid; here that is the 36
        ' px image column.
        m_listBoxProjectManagementRowGroupTemplateElementImage.ColumnIndex = 0
        m_listBoxProjectManagementRowGroupTemplateElementImage.RowIndex = 0

        ' Element für Abteilungsname erstellen
        m_listBoxProjectManagementRowGroupTemplateElementName = New TemplatedItemElement()
        m_listBoxProjectManagementRowGroupTemplateElementName.Appearance.Normal.Font = m_fontSettings
        m_listBoxProjectManagementRowGroupTemplateElementName.Appearance.Normal.Options.UseFont = True
        m_listBoxProjectManagementRowGroupTemplateElementName.FieldName = "RowGroupName"

        m_listBoxProjectManagementRowGroupTemplateElementName.TextAlignment = TileItemContentAlignment.MiddleLeft
        m_listBoxProjectManagementRowGroupTemplateElementName.Text = ""
        m_listBoxProjectManagementRowGroupTemplateElementName.ColumnIndex = 1
        m_listBoxProjectManagementRowGroupTemplateElementName.RowIndex = 0

        ' Element für Abteilungsname erstellen
        m_listBoxProjectManagementRowGroupTemplateElementRowsCount = New TemplatedItemElement()
        m_listBoxProjectManagementRowGroupTemplateElementRowsCount.Appearance.Normal.Font = m_fontSettings
        m_listBoxProjectManagementRowGroupTemplateElementRowsCount.Appearance.Normal.Options.UseFont = True
        m_listBoxProjectManagementRowGroupTemplateElementRowsCount.FieldName = "RowsCount"

        m_listBoxProjectManagementRowGroupTemplateElementRowsCount.TextAlignment = TileItemContentAlignment.MiddleCenter
        m_listBoxProjectManagementRowGroupTemplateElementRowsCount.Text = ""
        m_listBoxProjectManagementRowGroupTemplateElementRowsCount.ColumnIndex = 2
        m_listBoxProjectManagementRowGroupTemplateElementRowsCount.RowIndex = 0

        m_listBoxProjectManagementRowGroupTemplate.Elements.Add(m_listBoxProjectManagementRowGroupTemplateElementImage)
        m_listBoxProjectManagementRowGroupTemplate.Elements.Add(m_listBoxProjectManagementRowGroupTemplateElementName)
        m_listBoxProjectManagementRowGroupTemplate.Elements.Add(m_listBoxProjectManagementRowGroupTemplateElementRowsCount)
        ' The list uses its first template for every item, which is why DoScaling can address it
        ' as Templates(0).
        m_listBoxProjectManagementRowGroup.Templates.Add(m_listBoxProjectManagementRowGroupTemplate)

        m_labelProjectManagementRowHeader = New DRARODORDevExLabelDataHeader(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.projectManagement.rowHeader"), m_fontSettings, HorzAlignment.Default)
        m_tlpProjectManagement.Controls.Add(m_labelProjectManagementRowHeader, 3, 1)

        ' The row list sits in row 3, column 3, and spans columns 3 and 4. It therefore reaches
        ' the right edge above the three buttons in column 4.
        m_listBoxProjectManagementRow = New DRARODORDevExImageListBox()
        m_tlpProjectManagement.Controls.Add(m_listBoxProjectManagementRow, 3, 3)
        m_tlpProjectManagement.SetColumnSpan(m_listBoxProjectManagementRow, 2)
        m_listBoxProjectManagementRow.ItemHeight = 32

        ' Attribut-Template für Row-Group erstellen
        m_listBoxProjectManagementRowTemplate = New ItemTemplateBase()
        m_listBoxProjectManagementRowTemplate.Name = "templateRow"

        ' Definition Spaltenaufteilung
        tcd = New TableColumnDefinition
        tcd.PaddingLeft = 8
        m_listBoxProjectManagementRowTemplate.Columns.Add(tcd)
        tcd = New TableColumnDefinition
        tcd.Length.Type = TableDefinitionLengthType.Pixel
        tcd.PaddingLeft = 4
        tcd.PaddingRight = 4
        tcd.Length.Value = 36
        m_listBoxProjectManagementRowTemplate.Columns.Add(tcd)

        ' Definition Zeilenaufteilung
        trd = New TableRowDefinition()
        m_listBoxProjectManagementRowTemplate.Rows.Add(trd)

        ' Element erstellen
        m_listBoxProjectManagementRowTemplateElementName = New TemplatedItemElement()
        m_listBoxProjectManagementRowTemplateElementName.Appearance.Normal.Font = m_fontSettings
        m_listBoxProjectManagementRowTemplateElementName.Appearance.Normal.Options.UseFont = True
        m_listBoxProjectManagementRowTemplateElementName.FieldName = "RowName"

        m_listBoxProjectManagementRowTemplateElementName.TextAlignment = TileItemContentAlignment.MiddleLeft
        m_listBoxProjectManagementRowTemplateElementName.Text = ""
        m_listBoxProjectManagementRowTemplateElementName.ColumnIndex = 0
        m_listBoxProjectManagementRowTemplateElementName.RowIndex = 0

        ' Element erstellen
        m_listBoxProjectManagementRowTemplateElementImage = New TemplatedItemElement()
        m_listBoxProjectManagementRowTemplateElementImage.FieldName = "Image"

        m_listBoxProjectManagementRowTemplateElementImage.Text = ""
        m_listBoxProjectManagementRowTemplateElementImage.ImageOptions.ImageAlignment = TileItemContentAlignment.MiddleCenter
        m_listBoxProjectManagementRowTemplateElementImage.ImageOptions.ImageScaleMode = TileItemImageScaleMode.Squeeze
        ' The image element takes column 1, the fixed 36 px column; CustomizeItem puts the user's
        ' name there when no image is available.
        m_listBoxProjectManagementRowTemplateElementImage.ColumnIndex = 1
        m_listBoxProjectManagementRowTemplateElementImage.RowIndex = 0

        m_listBoxProjectManagementRowTemplate.Elements.Add(m_listBoxProjectManagementRowTemplateElementName)
        m_listBoxProjectManagementRowTemplate.Elements.Add(m_listBoxProjectManagementRowTemplateElementImage)
        m_listBoxProjectManagementRow.Templates.Add(m_listBoxProjectManagementRowTemplate)

        ' The buttons are placed in column 4 in rows 5, 7 and 9, in the order connect-to-selected,
        ' connect-to-new, copy-to-clipboard. A font of Nothing is passed and m_fontSettings is
        ' assigned afterwards.
        m_buttonConnectToSelectedProjectManagementRow = New DRARODORDevExButton(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.buttonConnectToSelectedProjectManagementRow"), CType(Nothing, Drawing.Font))
        m_buttonConnectToSelectedProjectManagementRow.Font = m_fontSettings
        m_buttonConnectToSelectedProjectManagementRow.Padding = New Padding(0)
        m_buttonConnectToSelectedProjectManagementRow.Margin = New Padding(0)
        m_tlpProjectManagement.Controls.Add(m_buttonConnectToSelectedProjectManagementRow, 4, 5)

        m_buttonConnectToNewProjectManagementRow = New DRARODORDevExButton(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.buttonConnectToNewProjectManagementRow"), CType(Nothing, Drawing.Font))
        m_buttonConnectToNewProjectManagementRow.Font = m_fontSettings
        m_buttonConnectToNewProjectManagementRow.Padding = New Padding(0)
        m_buttonConnectToNewProjectManagementRow.Margin = New Padding(0)
        m_tlpProjectManagement.Controls.Add(m_buttonConnectToNewProjectManagementRow, 4, 7)

        m_buttonCopyToClipboard = New DRARODORDevExButton(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.buttonCopyToClipboard"), CType(Nothing, Drawing.Font))
        m_buttonCopyToClipboard.Font = m_fontSettings
        m_buttonCopyToClipboard.Padding = New Padding(0)
        m_buttonCopyToClipboard.Margin = New Padding(0)
        m_tlpProjectManagement.Controls.Add(m_buttonCopyToClipboard, 4, 9)

        ' Progress
        m_tlpProgress = New DRARODORTableLayoutPanelSub(3, 3)
        m_tlpProgress.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        m_tlpProgress.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 360))
        m_tlpProgress.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        m_tlpProgress.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        m_tlpProgress.RowStyles.Add(New RowStyle(SizeType.Absolute, 40))
        m_tlpProgress.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        m_tlpMain.Controls.Add(m_tlpProgress, 1, 4)
        m_rowIndexProgress = 4

        ' The initial texts are replaced by every ShowProgress call before the panel becomes
        ' visible.
        m_progressPanelProgress = New DRARODORDevProgressPanel(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.progress.loadDataHeader"), DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.progress.loadDataInfoRowGroups"))
        m_progressPanelProgress.Width = 360
        m_tlpProgress.Controls.Add(m_progressPanelProgress, 1, 1)

        ' Mitteilung
        m_tlpResult = New DRARODORTableLayoutPanelSub(3, 3)
        m_tlpResult.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        m_tlpResult.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 640))
        m_tlpResult.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        m_tlpResult.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        m_tlpResult.RowStyles.Add(New RowStyle(SizeType.Absolute, 40))
        m_tlpResult.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        m_tlpMain.Controls.Add(m_tlpResult, 1, 5)
        m_rowIndexResult = 5

        ' The text is set once from a resource and never changed in the code here. ShowResult only
        ' makes the label visible.
        m_labelResult = New DRARODORDevExLabel(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.connectEmail.ready"), m_fontResult)
        m_labelResult.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        m_labelResult.Appearance.TextOptions.VAlignment = VertAlignment.Center
        m_labelResult.Visible = False

        m_tlpResult.Controls.Add(m_labelResult, 1, 1)

        ' Buttons bei Ergebnis-Anzeige
        m_tlpButtons = New DRARODORTableLayoutPanelSub(7, 5)
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 0))
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 200))
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 280))
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 280))
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 0))
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 0))
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 0))
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 0))
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 22))
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        m_tlpMain.Controls.Add(m_tlpButtons, 1, 7)

        m_buttonOpenPm = New DRARODORDevExButton(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.buttonOpenProjectManagement"), CType(Nothing, Drawing.Font))
        m_buttonOpenPm.Font = m_fontSettings
        m_buttonOpenPm.Padding = New Padding(0)
        m_buttonOpenPm.Margin = New Padding(0)
        m_tlpButtons.Controls.Add(m_buttonOpenPm, 1, 3)

        ' Background-Worker
        m_bgw = New BackgroundWorker()
        m_bgw.WorkerSupportsCancellation = True
        m_activeWorkerJob = WorkerJobs.wjNothing

        ' Timer, um Ergebnis zu zeigen
        m_timerShowResult = New System.Windows.Forms.Timer()
        m_timerShowResult.Enabled = False
        m_timerShowResult.Interval = 2000

        ' The handler is created only when none exists yet, so changes to the settings made after
        ' the first form instance do not reach later instances.
        If m_pmDataHandler Is Nothing Then m_pmDataHandler = New ProjectManagamentDataHandler(DRARODORGlob.ProjectManagementSettings.ProjectManagamentUrl,
                                                                                               DRARODORGlob.ProjectManagementSettings.ProjectManagamentUser,
                                                                                               DRARODORGlob.ProjectManagementSettings.ProjectManagamentPassword,
                                                                                               DRARODORGlob.GetLogFilePath())

        ' The tab order follows the workflow: group list, row list, the three action buttons, then
        ' the open button. The Enter-to-Tab handling in KeyDown walks this order.
        m_listBoxProjectManagementRowGroup.TabIndex = 0
        m_listBoxProjectManagementRow.TabIndex = 1
        m_buttonConnectToSelectedProjectManagementRow.TabIndex = 2
        m_buttonConnectToNewProjectManagementRow.TabIndex = 3
        m_buttonCopyToClipboard.TabIndex = 4
        m_buttonOpenPm.TabIndex = 5
        ' KeyPreview lets the form's KeyDown see Enter before the focused control does.
        KeyPreview = True

    End Sub

    ''' <summary>
    ''' Load runs once the form is about to show: it scales the layout, fills the mail labels, and
    ''' only then starts the worker chain.
    ''' </summary>
    Private Sub FrmConnectToProjectManagement_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Skalierung
        Dim sf = m_labelEmailDateHeader.ScaleDpiWidth
        If sf <> 1.0 Then
            DoScaling(sf)
        End If

        If m_mailItem IsNot Nothing Then
            ' Date and time are formatted with the current culture, the short date and short time
            ' separated by one space.
            m_labelEmailDate.Text = $"{m_mailItem.ReceivedTime.ToShortDateString} {m_mailItem.ReceivedTime.ToShortTimeString}"

            ' Sender
            Dim ch As New COAEmailAddressHelper
            Dim senderAddress = ch.GetSenderAddress(m_mailItem)
            m_labelEmailSender.Text = $"{senderAddress.Name} <{senderAddress.Address}>"

            ' Empfänger
            Dim lRecip As Integer
            ' Each recipient is formatted the same way as the sender. A separator ", " is inserted
            ' before every entry except the first, for example "Name1 <Address1>, Name2
            ' <Address2>".
            Dim lst = ch.GetRecipientAddresses(m_mailItem, lRecip)
            Dim sRecip = ""
            For Each rc In lst
                If Not String.IsNullOrWhiteSpace(sRecip) Then
                    sRecip += ", "
                End If
                sRecip += $"{rc.Name} <{rc.Address}>"
            Next
            m_labelEmailRecipients.Text = sRecip
            ' The tooltip repeats the full text, because a long recipient list does not fit into
            ' the one-line label.
            m_labelEmailRecipients.ToolTip = sRecip

            m_labelEmailSubject.Text = m_mailItem.Subject
            m_labelEmailSubject.ToolTip = m_mailItem.Subject

        End If

        ' This starts the chain: users, then groups (from EndReadUsers), then rows (from
        ' EndReadProjectManagementRowGroups).
        StartReadUsers()

    End Sub

    ''' <summary>
    ''' Pressing Enter moves the focus to the next control in tab order instead of reaching the
    ''' focused control. Suppressing the key stops, for example, a focused button from also being
    ''' clicked.
    ''' </summary>
    Private Sub FrmConnectToProjectManagement_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            e.Handled = True
            SendKeys.Send("{TAB}")
        End If

    End Sub

#End Region

#Region "eventhandler"

    ''' <summary>
    ''' The handler copies the group model's values into the template cells of each drawn item.
    ''' Items whose value is not a ProjectManagementRowGroupModel are left unchanged.
    ''' </summary>
    Private Sub m_listBoxProjectManagementRowGroup_CustomizeItem(sender As Object, e As CustomizeTemplatedItemEventArgs) Handles m_listBoxProjectManagementRowGroup.CustomizeItem
        ' Muss implementiert sein, sonst bleibt die Listbox leer und ein Anzeigefehler der Template-Einträge tritt auf!
        ' Visual Studio Bug: https://www.devexpress.com/Support/Center/Question/Details/Q607895/xtralistboxcontrol-not-working-its-items-appear-empty
        If e.DataItem IsNot Nothing Then
            Dim data = TryCast(e.Value, ProjectManagementRowGroupModel)
            If data IsNot Nothing Then
                Try
                    e.TemplatedItem.Elements("RowGroupName").Text = data.Title
                    ' A count of zero shows an empty cell rather than "0"; only positive counts
                    ' get the coloured text.
                    If data.RowCount > 0 Then
                        e.TemplatedItem.Elements("RowsCount").Text = data.RowCount.ToString
                        e.TemplatedItem.Elements("RowsCount").Appearance.Normal.ForeColor = m_rowCountBackColor
                    Else
                        e.TemplatedItem.Elements("RowsCount").Text = ""
                    End If

                    e.TemplatedItem.Elements("Image").Image = data.MainUserImage
                    e.TemplatedItem.Elements("Image").Text = ""
                    ' With ShowImageBorder, a single-colour border in the group's own colour is
                    ' drawn around the image; otherwise the border is switched off explicitly.
                    ' Without that, a recycled item could keep a previous border.
                    If data.ShowImageBorder Then
                        e.TemplatedItem.Elements("Image").ImageBorder = TileItemElementImageBorderMode.SingleColor
                        e.TemplatedItem.Elements("Image").ImageBorderColor = data.Color
                    Else
                        e.TemplatedItem.Elements("Image").ImageBorder = TileItemElementImageBorderMode.None
                    End If

                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Picking another group refills the row list with that group's rows, unless m_initialHandling
    ''' is set.
    ''' </summary>
    Private Sub m_listBoxProjectManagementRowGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_listBoxProjectManagementRowGroup.SelectedIndexChanged

        If Not m_initialHandling Then
            ShowRows()
        End If

    End Sub

    ''' <summary>
    ''' The handler fills each row item with its subject and either the user image or, as a
    ''' fallback, the user's name.
    ''' </summary>
    Private Sub m_listBoxProjectManagementRow_CustomizeItem(sender As Object, e As CustomizeTemplatedItemEventArgs) Handles m_listBoxProjectManagementRow.CustomizeItem

        ' Muss implementiert sein, sonst bleibt die Listbox leer und ein Anzeigefehler der Template-Einträge tritt auf!
        ' Visual Studio Bug: https://www.devexpress.com/Support/Center/Question/Details/Q607895/xtralistboxcontrol-not-working-its-items-appear-empty
        If Not e.DataItem Is Nothing Then
            Dim data = TryCast(e.Value, ProjectManagementRow)
            If Not data Is Nothing Then
                Try
                    e.TemplatedItem.Elements("RowName").Text = data.Subject
                    ' When there is no image, the image is cleared and the user name is written as
                    ' text into the 36 px image cell, so every row still shows who it belongs to.
                    If data.UserImage IsNot Nothing Then
                        e.TemplatedItem.Elements("Image").Image = data.UserImage
                        e.TemplatedItem.Elements("Image").Text = ""
                    Else
                        e.TemplatedItem.Elements("Image").Image = Nothing
                        e.TemplatedItem.Elements("Image").Text = data.User
                    End If

                Catch ex As Exception

                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Nothing happens when no URL is configured. Otherwise the URL is handed to the shell, which
    ''' opens it with the system's default handler.
    ''' </summary>
    Private Sub m_buttonOpenPm_Click(sender As Object, e As EventArgs) Handles m_buttonOpenPm.Click

        If Not String.IsNullOrWhiteSpace(DRARODORGlob.ProjectManagementSettings.ProjectManagamentUrl) Then
            Process.Start(DRARODORGlob.ProjectManagementSettings.ProjectManagamentUrl)
        End If

    End Sub

    ''' <summary>
    ''' This creates a new row in the selected group through a modal dialog and then connects the
    ''' mail to that new row.
    ''' </summary>
    Private Sub m_buttonConnectToNewProjectManagementRow_Click(sender As Object, e As EventArgs) Handles m_buttonConnectToNewProjectManagementRow.Click

        ' GetType Is checks for the exact model type, so a subclass instance would fail the check
        ' and lead to the "choose a group" message.
        If m_listBoxProjectManagementRowGroup.SelectedItem IsNot Nothing AndAlso m_listBoxProjectManagementRowGroup.SelectedItem.Value IsNot Nothing AndAlso m_listBoxProjectManagementRowGroup.SelectedItem.Value.GetType Is GetType(ProjectManagementRowGroupModel) Then
            Dim rowgroup = TryCast(m_listBoxProjectManagementRowGroup.SelectedItem.Value, ProjectManagementRowGroup)

            ' ShowDialog blocks until the dialog closes. The shared data handler and the selected
            ' group are passed in, so the new row is created with the same connection.
            Dim pm = New FrmProjectManagementNewRow(m_pmDataHandler, rowgroup)
            pm.ShowDialog()

            ' Only when the dialog reports a created row does the connect job start, with that
            ' row's id; closing the dialog without a row just returns to the lists.
            Dim row = pm.PmRowCreated
            If row IsNot Nothing Then
                StartConnectEmailToRow(row.id)
            End If
        Else
            MsgBox(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.projectAdd.askRowGroup"), vbInformation, DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.msgBoxHeader"))
        End If

    End Sub

    ''' <summary>
    ''' This connects the mail to the row selected in the row list. Every step is logged, and any
    ''' exception ends in a message box instead of escaping the handler.
    ''' </summary>
    Private Sub m_buttonConnectToSelectedProjectManagementRow_Click(sender As Object, e As EventArgs) Handles m_buttonConnectToSelectedProjectManagementRow.Click

        drarodorGlob.WriteLog("FrmConnectToProjectManagement.m_buttonConnectToPm_Click Start", 11100)

        Try
            ' As with groups, the exact type is required. A missing selection falls through to the
            ' "choose a row" message.
            If m_listBoxProjectManagementRow.SelectedItem IsNot Nothing AndAlso m_listBoxProjectManagementRow.SelectedItem.Value IsNot Nothing AndAlso m_listBoxProjectManagementRow.SelectedItem.Value.GetType Is GetType(ProjectManagementRow) Then
                drarodorGlob.WriteLog("FrmConnectToProjectManagement.m_buttonConnectToPm_Click richtige Auswahl", 11111)
                Dim pm = TryCast(m_listBoxProjectManagementRow.SelectedItem.Value, ProjectManagementRow)
                StartConnectEmailToRow(pm.id)
            Else
                drarodorGlob.WriteLog("FrmConnectToProjectManagement.m_buttonConnectToPm_Click Auswah des Projektes unvollständig", 11117)
                MsgBox(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.connectEmail.askRow"), vbInformation, DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.msgBoxHeader"))
            End If
        Catch ex As Exception
            ' The loop walks the InnerException chain and logs each message. The message box shows
            ' only the outermost one.
            Dim ie As Exception = ex
            Do While ie IsNot Nothing
                drarodorGlob.WriteLog("FrmConnectToProjectManagement.m_buttonConnectToPm_Click Fehler: " & ie.Message, 11118)
                ie = ie.InnerException
            Loop
            MsgBox("FrmConnectToProjectManagement.m_buttonConnectToPm_Click: " & ex.Message, vbOKOnly, "WelleRex")
        End Try

        drarodorGlob.WriteLog("FrmConnectToProjectManagement.m_buttonConnectToPm_Click Ende", 11101)

    End Sub

    ''' <summary>
    ''' This route does not use the worker or the data handler instance: the shared method receives
    ''' the mail item, and the form closes right after.
    ''' </summary>
    Private Sub m_buttonCopyToClipboard_Click(sender As Object, e As EventArgs) Handles m_buttonCopyToClipboard.Click

        ProjectManagamentDataHandler.EMailToProjectManagementByClipboard(m_mailItem)

        Me.Close()

    End Sub

    Private Sub m_timerShowResult_Tick(sender As Object, e As EventArgs) Handles m_timerShowResult.Tick

        ' The timer is switched off first so that it fires only once even if closing is delayed.
        m_timerShowResult.Enabled = False
        Me.Close()

    End Sub

#End Region

#Region "background worker"

    ''' <summary>
    ''' Runs on a worker thread. Each Do method only fills form fields; controls are touched only
    ''' later, in RunWorkerCompleted on the UI thread.
    ''' </summary>
    Private Sub m_bgw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles m_bgw.DoWork

        ' The boxed argument is converted back to WorkerJobs through late binding and stored for
        ' RunWorkerCompleted.
        m_activeWorkerJob = e.Argument
        Select Case m_activeWorkerJob
            Case WorkerJobs.wjReadUsers
                DoReadUsers()
            Case WorkerJobs.wjReadProjectManagementRowGroups
                DoReadProjectManagementRowGroups()
            Case WorkerJobs.wjReadProjectManagementRows
                DoReadProjectManagementRows()
            Case WorkerJobs.wjConnectEmailToRow
                DoConnectEmailToRow()
        End Select

    End Sub

    ''' <summary>
    ''' Raised on the UI thread once DoWork has returned or thrown. It dispatches to the matching
    ''' End method, which may start the next job.
    ''' </summary>
    Private Sub m_bgw_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_bgw.RunWorkerCompleted

        ' An exception from DoWork is turned into a regular failure, so each End method only has
        ' to check m_dataHandlingResult and m_dataHandlingErrortext.
        If e.Error IsNot Nothing Then
            m_dataHandlingResult = False
            m_dataHandlingErrortext = e.Error.Message
        End If

        Select Case m_activeWorkerJob
            Case WorkerJobs.wjReadUsers
                EndReadUsers()
            Case WorkerJobs.wjReadProjectManagementRowGroups
                EndReadProjectManagementRowGroups()
            Case WorkerJobs.wjReadProjectManagementRows
                EndReadProjectManagementRows()
            Case WorkerJobs.wjConnectEmailToRow
                EndConnectEmailToRow()
        End Select

    End Sub

#End Region

#Region "read data"

    ''' <summary>
    ''' Shows the progress panel with the "loading users" text, then starts the first worker job.
    ''' </summary>
    Private Sub StartReadUsers()

        ShowProgress(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.progress.loadDataHeader"), DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.progress.loadDataInfoUsers"))
        m_bgw.RunWorkerAsync(WorkerJobs.wjReadUsers)

    End Sub

    Private Sub DoReadUsers()

        ' This job sets no result or error fields. EndReadUsers therefore continues the same way
        ' whether or not users were found, unless the call threw.
        m_drarodorUsers = DRARODORGlob.ReadDrarodorUsers()

    End Sub

    ''' <summary>
    ''' The project-management panel is shown only briefly: StartReadProjectManagementRowGroups
    ''' switches straight back to the progress panel.
    ''' </summary>
    Private Sub EndReadUsers()

        ShowProjectManagement()
        StartReadProjectManagementRowGroups()

    End Sub

#End Region

#Region "read project management rowgroups"

    Private Sub StartReadProjectManagementRowGroups()

        ShowProgress(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.progress.loadDataHeader"), DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.progress.loadDataInfoRowGroups"))
        m_bgw.RunWorkerAsync(WorkerJobs.wjReadProjectManagementRowGroups)

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. The handler returns a tuple of success flag, error text and group
    ''' list, which is split into the three form fields here.
    ''' </summary>
    Private Sub DoReadProjectManagementRowGroups()

        ' Neu einlesen
        Dim rg = m_pmDataHandler.ReadRowGroups(True)
        m_dataHandlingResult = rg.Item1
        m_dataHandlingErrortext = rg.Item2
        m_rowGroups = rg.Item3

    End Sub

    ''' <summary>
    ''' On failure the user sees either the handler's error text or, if that text is empty, the
    ''' "function missing" dialog, and the form is then closed.
    ''' </summary>
    Private Sub EndReadProjectManagementRowGroups()

        If m_dataHandlingResult Then
            m_initialHandling = True

            m_initialHandling = False
        Else
            ' An empty error text together with a failure flag is treated as "project management
            ' not available", which is logged and explained by a separate dialog instead of a
            ' plain message.
            If Not String.IsNullOrWhiteSpace(m_dataHandlingErrortext) Then
                MsgBox(m_dataHandlingErrortext, vbCritical, DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.msgBoxHeader"))
            Else
                DRARODORGlob.WriteLog("FrmConnectToProjectManagement.EndReadProjectManagementRowGroups ProjektManagement nicht verfügbar", 1101)
                Dim fm = New FrmFunctionMissing(FunctionMissingShowType.ProjectManagement)
                fm.ShowDialog()
            End If
            Me.Close()
        End If

        ' This runs on both paths. The rows are only requested after a success, so a failed read
        ' never starts a second job.
        ShowProjectManagement()

        If m_dataHandlingResult Then
            StartReadProjectManagementRows()
        End If

    End Sub

#End Region

#Region "read project management rows"

    ''' <summary>
    ''' Shows the progress panel with the "loading rows" text and starts the third worker job.
    ''' </summary>
    Private Sub StartReadProjectManagementRows()

        ShowProgress(DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.progress.loadDataHeader"), DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.progress.loadDataInfoRows"))
        m_bgw.RunWorkerAsync(WorkerJobs.wjReadProjectManagementRows)

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Besides storing the rows, it writes each group's RowCount, which
    ''' the group list later shows in its count cell.
    ''' </summary>
    Private Sub DoReadProjectManagementRows()

        ' Neu einlesen
        Dim r = m_pmDataHandler.ReadRows(True)
        m_dataHandlingResult = r.Item1
        m_dataHandlingErrortext = r.Item2
        m_rows = r.Item3

        ' A group's count is the number of non-null rows whose GroupId equals the group's Name,
        ' ignoring case. For example, for a group named "abc" and rows with GroupId "ABC", "abc"
        ' and "xyz", RowCount becomes 2. ShowRows uses the same rule, so the count matches the
        ' rows listed.
        If m_rows IsNot Nothing And m_rowGroups IsNot Nothing Then
            For Each rg In m_rowGroups
                rg.RowCount = m_rows.Where(Function(x) x IsNot Nothing AndAlso x.GroupId IsNot Nothing AndAlso x.GroupId.Equals(rg.Name, StringComparison.InvariantCultureIgnoreCase)).Count
            Next

        End If

    End Sub

    ''' <summary>
    ''' On success the group list is filled first, then ShowRows fills the rows of whichever group
    ''' is now selected. On failure only the error is shown and the lists stay empty.
    ''' </summary>
    Private Sub EndReadProjectManagementRows()

        If m_dataHandlingResult Then
            ShowRowGroups()
            ShowRows()
        Else
            MsgBox(m_dataHandlingErrortext, vbCritical, DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.msgBoxHeader"))
        End If

        ShowProjectManagement()
        ' Focus goes to the group list so that keyboard navigation starts at the first step of the
        ' workflow.
        m_listBoxProjectManagementRowGroup.Select()

    End Sub

#End Region

#Region "connect email to project managementrow"

    ''' <summary>
    ''' This saves the mail to a unique temporary .msg file on the UI thread, where the Outlook
    ''' object is used, and then hands the path, subject and row id to the worker.
    ''' </summary>
    Private Sub StartConnectEmailToRow(rowIdSet As Integer)

        drarodorGlob.WriteLog("FrmConnectToProjectManagement.StartConnectEmailToProject Start", 11110)

        Try
            m_rowId = rowIdSet
            drarodorGlob.WriteLog($"FrmConnectToProjectManagement.StartConnectEmailToProject Row ID: {m_rowId}", 11112)
            m_emailFilePath = Path.Combine(drarodorGlob.DrarodorApp.DRARODORLocalTempPath, "WelleRexEmails")
            ' Each attempt builds the name "EMail_" plus the current time to the millisecond, plus
            ' "_n" from the second attempt on. n is 0 on the first pass and is incremented
            ' afterwards, so the suffixes run _1, _2 and so on until no file of that name exists.
            ' Now is read again on every pass.
            Dim n As Long = 0
            Do
                Dim msg As String
                If n > 0 Then
                    msg = $"EMail_{Now.ToString("yyyyMMdd_HHmmssfff")}_{n}.msg"
                Else
                    msg = $"EMail_{Now.ToString("yyyyMMdd_HHmmssfff")}.msg"
                End If
                m_emailFilePath = Path.Combine(drarodorGlob.DrarodorApp.DRARODORLocalTempPath, "WelleRexEmails", msg)
                n += 1
            Loop While File.Exists(m_emailFilePath)
            drarodorGlob.WriteLog($"FrmConnectToProjectManagement.StartConnectEmailToProject Zieldatei: {m_emailFilePath}", 11113)
            ' The temp subfolder is created on first use; SaveAs would fail without it.
            If Not Directory.Exists(Path.GetDirectoryName(m_emailFilePath)) Then
                drarodorGlob.WriteLog($"FrmConnectToProjectManagement.StartConnectEmailToProject Zielverzeichnis existiert nicht.", 11113)
                Directory.CreateDirectory(Path.GetDirectoryName(m_emailFilePath))
                drarodorGlob.WriteLog($"FrmConnectToProjectManagement.StartConnectEmailToProject Zielverzeichnis erstellt.", 11113)
            End If
            ' The mail is written in Outlook's MSG format. An exception here lands in the catch
            ' below, before any worker job has started.
            m_mailItem.SaveAs(m_emailFilePath, Microsoft.Office.Interop.Outlook.OlSaveAsType.olMSG)
            drarodorGlob.WriteLog($"FrmConnectToProjectManagement.StartConnectEmailToProject E-Mail gespeichert", 11114)

            ' The subject is copied into a field so that the worker only reads strings and the row
            ' id.
            m_emailSubject = m_mailItem.Subject

            ShowProgress(drarodorGlob.GetResourceString("ui.frmConnectToProjectManagement.progress.writeDataHeader"), drarodorGlob.GetResourceString("ui.frmConnectToProjectManagement.progress.writeDataConnectEmailToRow"))
            drarodorGlob.WriteLog($"FrmConnectToProjectManagement.StartConnectEmailToProject Progress angezeigt", 11115)
            ' The progress panel is shown before the worker starts, which hides the buttons and
            ' keeps a second connect from being started.
            m_bgw.RunWorkerAsync(WorkerJobs.wjConnectEmailToRow)
            drarodorGlob.WriteLog($"FrmConnectToProjectManagement.StartConnectEmailToProject Thread gestartet", 11116)
        Catch ex As Exception
            Dim ie As Exception = ex
            Do While ie IsNot Nothing
                drarodorGlob.WriteLog("FrmConnectToProjectManagement.StartConnectEmailToProject Fehler: " & ie.Message, 11118)
                ie = ie.InnerException
            Loop
            MsgBox("FrmConnectToProjectManagement.StartConnectEmailToProject: " & ex.Message, vbOKOnly, "WelleRex")
        End Try

        drarodorGlob.WriteLog("FrmConnectToProjectManagement.StartConnectEmailToProject Ende", 11119)

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. The handler returns a success flag and an error text, which
    ''' EndConnectEmailToRow evaluates.
    ''' </summary>
    Private Sub DoConnectEmailToRow()

        drarodorGlob.WriteLog($"FrmConnectToProjectManagement.DoConnectEmailToProject Start", 11130)

        Dim res = m_pmDataHandler.ConnectEmailToRow(m_rowId, m_emailFilePath, m_emailSubject)
        m_dataHandlingResult = res.Item1
        m_dataHandlingErrortext = res.Item2

        drarodorGlob.WriteLog($"FrmConnectToProjectManagement.DoConnectEmailToProject Ende: {m_dataHandlingResult} {m_dataHandlingErrortext}", 11131)

    End Sub

    ''' <summary>
    ''' On success the result message is shown and the timer closes the form after its interval
    ''' (2000 ms). On failure the error text is shown and the task lists come back for another try.
    ''' </summary>
    Private Sub EndConnectEmailToRow()

        If m_dataHandlingResult Then
            ShowResult()

            ' Fenster nach kurzer Zeit schließen
            m_timerShowResult.Enabled = True
        Else
            MsgBox(m_dataHandlingErrortext, vbCritical, DRARODORGlob.GetResourceString("ui.frmConnectToProjectManagement.msgBoxHeader"))
            ' The lists are not reread; the groups and rows loaded earlier are simply shown again.
            ShowProjectManagement()

        End If

    End Sub

#End Region

#Region "methods"

    ''' <summary>
    ''' The list is rebuilt from m_rowGroups, keeping its order and skipping groups whose IsVisible
    ''' is False. With no groups loaded, it stays empty.
    ''' </summary>
    Private Sub ShowRowGroups()

        ' Anzeigeliste löschen
        m_listBoxProjectManagementRowGroup.Items.Clear()
        If m_rowGroups IsNot Nothing Then
            For Each rg In m_rowGroups
                If rg.IsVisible Then
                    ' Datei hinzufügen
                    m_listBoxProjectManagementRowGroup.Items.Add(rg)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' The row list is rebuilt for the selected group. Errors are only logged, so the form stays
    ''' usable even if the list cannot be filled.
    ''' </summary>
    Private Sub ShowRows()

        Try

            ' Anzeigeliste löschen
            m_listBoxProjectManagementRow.Items.Clear()
            ' If no group is selected, reading SelectedItem.Value throws, and the catch below logs
            ' it. The row list has already been cleared at that point, so it stays empty.
            Dim rg = TryCast(m_listBoxProjectManagementRowGroup.SelectedItem.Value, ProjectManagementRowGroupModel)
            If rg IsNot Nothing Then
                If m_rows IsNot Nothing Then
                    For Each r In m_rows
                        If r IsNot Nothing Then
                            If r.GroupId IsNot Nothing Then
                                ' Matching compares the group's Name with the row's GroupId,
                                ' ignoring case, the same rule that produced RowCount. Rows
                                ' without a GroupId never appear under any group.
                                If rg.Name.Equals(r.GroupId, StringComparison.InvariantCultureIgnoreCase) Then
                                    ' Datei hinzufügen
                                    m_listBoxProjectManagementRow.Items.Add(r)
                                End If
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            Dim ie As Exception = ex
            Do While ie IsNot Nothing
                drarodorGlob.WriteLog("FrmConnectToProjectManagement.ShowProjects, Fehler: " & ie.Message, 43)
                ie = ie.InnerException
            Loop
        End Try

    End Sub

    ''' <summary>
    ''' This makes the progress row the only one of rows 3 to 5 with height 100, then sets the
    ''' panel's caption and description. The visibility flags are set along with the heights so that
    ''' hidden controls cannot take focus.
    ''' </summary>
    Private Sub ShowProgress(headerTextSet As String, infoTextSet As String)

        ' Zeilen anpassen
        m_tlpMain.RowStyles(m_rowIndexProjectManagemet).Height = 0

        m_groupControlProjectManagement.Visible = False

        m_tlpMain.RowStyles(m_rowIndexProgress).Height = 100

        m_progressPanelProgress.Visible = True
        m_progressPanelProgress.Caption = headerTextSet
        m_progressPanelProgress.Description = infoTextSet

        m_tlpMain.RowStyles(m_rowIndexResult).Height = 0

        m_labelResult.Visible = False

    End Sub

    ''' <summary>
    ''' Gives the project-management row the space and hides progress and result. It is called after
    ''' each read and after a failed connect.
    ''' </summary>
    Private Sub ShowProjectManagement()

        m_tlpMain.RowStyles(m_rowIndexProjectManagemet).Height = 100

        m_groupControlProjectManagement.Visible = True

        m_tlpMain.RowStyles(m_rowIndexProgress).Height = 0

        m_progressPanelProgress.Visible = False

        m_tlpMain.RowStyles(m_rowIndexResult).Height = 0

        m_labelResult.Visible = False

    End Sub

    ''' <summary>
    ''' Gives the result row the space and shows the label. It is only called after a successful
    ''' connect, before the close timer starts.
    ''' </summary>
    Private Sub ShowResult()

        m_tlpMain.RowStyles(m_rowIndexProjectManagemet).Height = 0

        m_groupControlProjectManagement.Visible = False

        m_tlpMain.RowStyles(m_rowIndexProgress).Height = 0

        m_progressPanelProgress.Visible = False

        m_tlpMain.RowStyles(m_rowIndexResult).Height = 100

        m_labelResult.Visible = True

    End Sub

    ''' <summary>
    ''' Multiplies each absolute pixel size set in the constructor by the factor sf. Percent columns
    ''' and rows keep their values, because they are already relative. For example, with sf = 1.5
    ''' the form becomes 1536 x 1050 and the 168 px mail row becomes 252 px. The Double products are
    ''' converted to Integer where the property needs one.
    ''' </summary>
    Private Sub DoScaling(sf As Double)

        ' Form
        Width = 1024 * sf
        Height = 700 * sf

        MinimumSize = New Drawing.Size(960 * sf, 640 * sf)
        StartPosition = FormStartPosition.CenterScreen

        ' Main
        m_tlpMain.ColumnStyles(0).Width = 8 * sf
        m_tlpMain.ColumnStyles(2).Width = 8 * sf

        ' Rows 3 to 5 are left out on purpose: they are the percent rows swapped by the Show
        ' methods.
        m_tlpMain.RowStyles(0).Height = 16 * sf
        m_tlpMain.RowStyles(1).Height = 168 * sf
        m_tlpMain.RowStyles(2).Height = 16 * sf
        m_tlpMain.RowStyles(6).Height = 16 * sf
        m_tlpMain.RowStyles(7).Height = 38 * sf

        ' Details zur E-Mail
        m_tlpInfoEmail.ColumnStyles(0).Width = 16 * sf
        m_tlpInfoEmail.ColumnStyles(1).Width = 96 * sf
        m_tlpInfoEmail.ColumnStyles(2).Width = 16 * sf
        m_tlpInfoEmail.ColumnStyles(4).Width = 16 * sf

        m_tlpInfoEmail.RowStyles(0).Height = 16 * sf
        m_tlpInfoEmail.RowStyles(1).Height = 24 * sf
        m_tlpInfoEmail.RowStyles(2).Height = 2 * sf
        m_tlpInfoEmail.RowStyles(3).Height = 24 * sf
        m_tlpInfoEmail.RowStyles(4).Height = 2 * sf
        m_tlpInfoEmail.RowStyles(5).Height = 24 * sf
        m_tlpInfoEmail.RowStyles(6).Height = 2 * sf
        m_tlpInfoEmail.RowStyles(7).Height = 24 * sf

        ' Projekt-Verwaltung
        m_tlpProjectManagement.ColumnStyles(0).Width = 16 * sf
        ' Column 3 is the percent column for the row list, so it is not scaled.
        m_tlpProjectManagement.ColumnStyles(1).Width = 240 * sf
        m_tlpProjectManagement.ColumnStyles(2).Width = 32 * sf
        m_tlpProjectManagement.ColumnStyles(4).Width = 280 * sf
        m_tlpProjectManagement.ColumnStyles(5).Width = 16 * sf

        m_tlpProjectManagement.RowStyles(0).Height = 16 * sf
        m_tlpProjectManagement.RowStyles(1).Height = 24 * sf
        m_tlpProjectManagement.RowStyles(2).Height = 8 * sf
        m_tlpProjectManagement.RowStyles(4).Height = 8 * sf
        m_tlpProjectManagement.RowStyles(5).Height = 24 * sf
        m_tlpProjectManagement.RowStyles(6).Height = 8 * sf
        m_tlpProjectManagement.RowStyles(7).Height = 24 * sf
        m_tlpProjectManagement.RowStyles(8).Height = 8 * sf
        m_tlpProjectManagement.RowStyles(9).Height = 24 * sf
        m_tlpProjectManagement.RowStyles(10).Height = 16 * sf

        ' The item heights and the fixed template columns (the group list's image and count
        ' columns and the row list's image column) follow the same factor, so the 36 px cells keep
        ' their proportion to 32 px items.
        m_listBoxProjectManagementRowGroup.ItemHeight = 32 * sf
        m_listBoxProjectManagementRowGroup.Templates(0).Columns(0).Length.Value = 36 * sf
        m_listBoxProjectManagementRowGroup.Templates(0).Columns(2).Length.Value = 36 * sf

        m_listBoxProjectManagementRow.ItemHeight = 32 * sf
        m_listBoxProjectManagementRow.Templates(0).Columns(1).Length.Value = 36 * sf

        ' Fortschritt-Form
        m_tlpProgress.ColumnStyles(1).Width = 360 * sf
        m_tlpProgress.RowStyles(1).Height = 40 * sf

        ' Ergebnis-Form
        m_tlpResult.ColumnStyles(1).Width = 640 * sf
        m_tlpResult.RowStyles(1).Height = 40 * sf

        ' Buttons bei Anzeige von Ergebnissen
        m_tlpButtons.ColumnStyles(0).Width = 0 * sf
        m_tlpButtons.ColumnStyles(1).Width = 200 * sf
        m_tlpButtons.ColumnStyles(3).Width = 280 * sf
        m_tlpButtons.ColumnStyles(4).Width = 8 * sf
        m_tlpButtons.ColumnStyles(5).Width = 280 * sf
        m_tlpButtons.ColumnStyles(6).Width = 0 * sf

        m_tlpButtons.RowStyles(0).Height = 0 * sf
        m_tlpButtons.RowStyles(1).Height = 0 * sf
        m_tlpButtons.RowStyles(2).Height = 0 * sf
        m_tlpButtons.RowStyles(3).Height = 22 * sf

    End Sub

#End Region

End Class
End Namespace
