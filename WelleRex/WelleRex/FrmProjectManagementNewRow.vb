' Shows a dialog for adding a new row to one project management row group, and exposes the row the
' data handler returns through PmRowCreated. On load it scales the layout by DPI and shows a
' progress panel while a BackgroundWorker reads the user list. When the read completes, the owner
' combo box and the shared-with checked list are filled and the input group appears. Add builds a
' ProjectManagementRow from the subject, the selected user and the checked users, then runs the
' create call on the same worker. On success a result label is shown and a one-second timer closes
' the form; on failure the error is shown and the input view returns. One worker serves both jobs,
' and m_activeWorkerJob tells the completion handler which End step to run.
Option Infer On
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports DRARODOR.Common.Core.Constants
Imports DRARODOR.PipeCommunications.GarnoDor
Imports DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
Imports DRARODOR.UI.WindowsFormsElements
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraWaitForm

Imports Microsoft.Office.Interop

Namespace WelleRex
Public Class FrmProjectManagementNewRow
#Region "Class WorkerJobs"
    ''' <summary>
    ''' Values are passed as the BackgroundWorker argument and stored in m_activeWorkerJob, which
    ''' routes both DoWork and RunWorkerCompleted; wjNothing (0) matches neither Select Case branch,
    ''' so nothing runs for it.
    ''' </summary>
    Private Enum WorkerJobs
        wjNothing
        wjReadUsersData = 21
        wjCreateNewRow = 41
    End Enum
#End Region

#Region "Class members"
    Private m_mailItem As Outlook.MailItem

    Private m_fontSettings As Drawing.Font
    Private m_fontResult As Drawing.Font

    Private m_statusBar As Ribbon.RibbonStatusBar

    Private m_statusLabelApplicaiton As BarStaticItem
    Private m_statusLabelVersion As BarStaticItem

    ''' <summary>
    ''' Main layout rows: 1 holds the input group, 2 the progress panel, 3 the result label and 5
    ''' the buttons; rows 1 to 3 are percent rows whose heights the Show methods switch between 0
    ''' and 100.
    ''' </summary>
    Private m_tlpMain As DRARODORTableLayoutPanelMain

    Private m_groupControlRowAdd As DRARODORDevExGroupControl
    Private m_tlpRowAdd As DRARODORTableLayoutPanelSub
    Private m_labelRowAddInfo As DRARODORDevExLabelInfo
    Private m_labelRowAddRowGroupHeader As DRARODORDevExLabelDataHeader
    Private m_labelRowAddRowGroup As DRARODORDevExLabelDataHeader
    Private m_labelRowAddRowHeader As DRARODORDevExLabelDataHeader
    Private WithEvents m_editRowAddRow As DRARODORDevExTextEdit
    Private m_labelRowAddUserHeader As DRARODORDevExLabelDataHeader
    Private WithEvents m_comboBoxRowAddUser As DRARODORDevExComboBoxList
    Private m_labelRowAddSharedWithHeader As DRARODORDevExLabelInfoHeader
    Private WithEvents m_listBoxRowAddSharedWith As DRARODORDevExCheckedListBox

    Private m_tlpProgress As DRARODORTableLayoutPanelSub
    Private m_progressPanelProgress As DRARODORDevProgressPanel
    Private m_tlpResult As DRARODORTableLayoutPanelSub
    Private m_labelResult As DRARODORDevExLabel

    Private m_tlpButtons As DRARODORTableLayoutPanelSub
    Private WithEvents m_buttonAdd As DRARODORDevExButton
    Private WithEvents m_buttonCancel As DRARODORDevExButton

    ''' <summary>
    ''' Hold the main-layout row of each switchable panel, set where the panel is added in the
    ''' constructor; ShowProgress, ShowRowAdd and ShowResult index RowStyles with them, so they must
    ''' match the row given to Controls.Add.
    ''' </summary>
    Private m_rowIndexRowAdd As Integer = 0
    Private m_rowIndexProgress As Integer = 0
    Private m_rowIndexResult As Integer = 0

    ''' <summary>
    ''' A single worker runs both the user read and the row creation, one at a time; RunWorkerAsync
    ''' throws if called while IsBusy is still true.
    ''' </summary>
    Private WithEvents m_bgw As BackgroundWorker
    Private m_activeWorkerJob As WorkerJobs
    ''' <summary>
    ''' Started only after a successful create; its Tick closes the form.
    ''' </summary>
    Private WithEvents m_timerShowResult As Timer

    Private m_pmDataHandler As ProjectManagamentDataHandler = Nothing
    ''' <summary>
    ''' Written on the worker thread by DoCreateNewRow, or by RunWorkerCompleted when DoWork threw,
    ''' and read on the UI thread by EndCreateNewRow.
    ''' </summary>
    Private m_dataHandlingResult As Boolean
    Private m_dataHandlingErrortext As String

    Private m_initialHandling As Boolean = False
    Private m_drarodorUsers As ProjectManagementDrarodorUsers = Nothing
    Private m_pmRowGroup As ProjectManagementRowGroup = Nothing
    Private m_pmRowToCreate As ProjectManagementRow = Nothing
    ''' <summary>
    ''' Stays Nothing until a create succeeds; cancel and failed creates reset it to Nothing.
    ''' </summary>
    Private m_pmRowCreated As ProjectManagementRow = Nothing
#End Region

    ''' <summary>
    ''' Lets the caller read the created row after the dialog closes; Nothing means no row was
    ''' created.
    ''' </summary>
    Public ReadOnly Property PmRowCreated As ProjectManagementRow
        Get
            Return m_pmRowCreated
        End Get
    End Property


    ''' <summary>
    ''' Builds every control in code after InitializeComponent, using unscaled sizes that DoScaling
    ''' replaces in Load. pmRowGroupSet must not be Nothing, because its Title is read here and its
    ''' Name is read in CreateNewRow.
    ''' </summary>
    Public Sub New(ByVal pmDataHandlerSet As ProjectManagamentDataHandler,
                   ByVal pmRowGroupSet As ProjectManagementRowGroup)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        m_initialHandling = True

        m_pmDataHandler = pmDataHandlerSet
        m_pmRowGroup = pmRowGroupSet

        ' UserLookAndFeel.Default is the process-wide default, so this skin also applies to other
        ' DevExpress forms that use the default look and feel.
        DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(DevExpress.LookAndFeel.SkinStyle.Office2019White)

        Me.Icon = My.Resources.pm
        Me.ShowInTaskbar = True
        Me.BackColor = Drawing.Color.White
        Me.Width = 1024
        Me.Height = 400
        Me.MinimumSize = New Drawing.Size(960, 360)
        Me.StartPosition = FormStartPosition.CenterScreen

        m_fontSettings = New Drawing.Font(Me.Font.FontFamily, 10, Drawing.FontStyle.Regular)
        m_fontResult = New Drawing.Font(Me.Font.FontFamily, 12, Drawing.FontStyle.Regular)

        Me.Text = DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.header")

        ' Lets the form's KeyDown handler see Return before the focused control does, so Enter can
        ' be turned into Tab.
        Me.KeyPreview = True

        ' Leisten
        Dim ribbonControl As New Ribbon.RibbonControl
        m_statusBar = New Ribbon.RibbonStatusBar
        m_statusBar.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        m_statusBar.Dock = DockStyle.Bottom
        m_statusBar.ShowSizeGrip = False
        ' A RibbonStatusBar needs a Ribbon owner; this RibbonControl only serves as that owner and
        ' is not added to the form.
        m_statusBar.Ribbon = ribbonControl
        '
        m_statusLabelApplicaiton = New BarStaticItem
        m_statusLabelApplicaiton.Caption = IO.Path.GetFileName(Application.ExecutablePath)
        m_statusBar.ItemLinks.Add(m_statusLabelApplicaiton)
        '
        m_statusLabelVersion = New BarStaticItem
        ' The caption combines the resource label, the executable's file version and the
        ' executable's last-write date in short date format.
        m_statusLabelVersion.Caption = String.Format("{0} {1} - {2}", DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.version"), DRARODOR.UI.Globals.Globals.GetFileVersionInfo(Application.ExecutablePath).ToString, System.IO.File.GetLastWriteTime(Application.ExecutablePath).ToShortDateString)
        m_statusBar.ItemLinks.Add(m_statusLabelVersion).UserAlignment = BarItemLinkAlignment.Right
        '
        Me.Controls.Add(m_statusBar)

        ' Hauptlayout
        m_tlpMain = New DRARODORTableLayoutPanelMain(Me.ClientRectangle.Width, m_statusBar.Top, 3, 6)
        m_tlpMain.Left = 0
        m_tlpMain.Top = 0
        Me.Controls.Add(m_tlpMain)

        ' Neue Zeile
        m_groupControlRowAdd = New DRARODORDevExGroupControl(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.newRow.header"), 0)
        m_groupControlRowAdd.AppearanceCaption.Font = New Drawing.Font(Me.Font.FontFamily, 16, Drawing.FontStyle.Regular)
        m_tlpMain.Controls.Add(m_groupControlRowAdd, 1, 1)
        m_rowIndexRowAdd = 1
        '
        m_tlpRowAdd = New DRARODORTableLayoutPanelSub(5, 11)
        m_groupControlRowAdd.Controls.Add(m_tlpRowAdd)
        m_tlpRowAdd.Dock = DockStyle.Fill
        '
        m_labelRowAddInfo = New DRARODORDevExLabelInfo(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.newRow.info"), m_fontSettings)
        m_tlpRowAdd.Controls.Add(m_labelRowAddInfo, 1, 1)
        m_tlpRowAdd.SetColumnSpan(m_labelRowAddInfo, 3)
        '
        m_labelRowAddRowGroupHeader = New DRARODORDevExLabelDataHeader(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.newRow.rowGroupHeader"), m_fontSettings, DevExpress.Utils.HorzAlignment.Default)
        m_tlpRowAdd.Controls.Add(m_labelRowAddRowGroupHeader, 1, 3)
        m_labelRowAddRowGroup = New DRARODORDevExLabelDataHeader(m_pmRowGroup.Title, m_fontSettings, DevExpress.Utils.HorzAlignment.Default)
        m_tlpRowAdd.Controls.Add(m_labelRowAddRowGroup, 3, 3)
        '
        m_labelRowAddRowHeader = New DRARODORDevExLabelDataHeader(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.newRow.rowHeader"), m_fontSettings, DevExpress.Utils.HorzAlignment.Default)
        m_tlpRowAdd.Controls.Add(m_labelRowAddRowHeader, 1, 5)
        m_editRowAddRow = New DRARODORDevExTextEdit(m_fontSettings)
        m_editRowAddRow.Padding = New Padding(0)
        m_editRowAddRow.Margin = New Padding(0)
        m_tlpRowAdd.Controls.Add(m_editRowAddRow, 3, 5)
        '
        m_labelRowAddUserHeader = New DRARODORDevExLabelDataHeader(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.newRow.userHeader"), m_fontSettings, DevExpress.Utils.HorzAlignment.Default)
        m_tlpRowAdd.Controls.Add(m_labelRowAddUserHeader, 1, 7)
        m_comboBoxRowAddUser = New DRARODORDevExComboBoxList(Nothing, m_fontSettings, DevExpress.Utils.HorzAlignment.Near)
        m_tlpRowAdd.Controls.Add(m_comboBoxRowAddUser, 3, 7)
        '
        m_labelRowAddSharedWithHeader = New DRARODORDevExLabelInfoHeader(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.newRow.sharedWithHeader"), m_fontSettings)
        m_labelRowAddSharedWithHeader.Padding = New Padding(0, 4, 0, 0)
        m_tlpRowAdd.Controls.Add(m_labelRowAddSharedWithHeader, 1, 9)
        ' Casting Nothing to Drawing.Font selects the constructor overload that takes a Font; the
        ' real font is assigned on the next line.
        m_listBoxRowAddSharedWith = New DRARODORDevExCheckedListBox(CType(Nothing, Drawing.Font))
        m_listBoxRowAddSharedWith.Font = m_fontSettings
        m_tlpRowAdd.Controls.Add(m_listBoxRowAddSharedWith, 3, 9)

        ' Fortschritt
        m_tlpProgress = New DRARODORTableLayoutPanelSub(3, 3)
        m_tlpMain.Controls.Add(m_tlpProgress, 1, 2)
        m_rowIndexProgress = 2
        '
        m_progressPanelProgress = New DRARODORDevProgressPanel(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.progress.loadDataHeader"), DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.progress.loadDataInfoUsers"))
        ' The unscaled width matches the 360 * sf middle column that DoScaling gives
        ' m_tlpProgress.
        m_progressPanelProgress.Width = 360
        m_tlpProgress.Controls.Add(m_progressPanelProgress, 1, 1)

        ' Ergebnis
        m_tlpResult = New DRARODORTableLayoutPanelSub(3, 3)
        m_tlpMain.Controls.Add(m_tlpResult, 1, 3)
        m_rowIndexResult = 3
        '
        m_labelResult = New DRARODORDevExLabel(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.result.rowCreated"), m_fontResult)
        m_labelResult.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        m_labelResult.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' Stays hidden until ShowResult makes it visible after a successful create.
        m_labelResult.Visible = False
        m_tlpResult.Controls.Add(m_labelResult, 1, 1)

        ' Buttons
        m_tlpButtons = New DRARODORTableLayoutPanelSub(5, 2)
        ' Buttons sit in columns 1 and 3, separated by the spacer column 2; column 0 takes 100
        ' percent and pushes them to the right edge.
        m_tlpMain.Controls.Add(m_tlpButtons, 1, 5)
        '
        m_buttonAdd = New DRARODORDevExButton(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.button.add"), CType(Nothing, Drawing.Font))
        m_buttonAdd.Font = m_fontSettings
        m_buttonAdd.Padding = New Padding(0)
        m_buttonAdd.Margin = New Padding(0)
        m_tlpButtons.Controls.Add(m_buttonAdd, 1, 0)
        '
        m_buttonCancel = New DRARODORDevExButton(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.button.cancel"), CType(Nothing, Drawing.Font))
        m_buttonCancel.Font = m_fontSettings
        m_buttonCancel.Padding = New Padding(0)
        m_buttonCancel.Margin = New Padding(0)
        m_tlpButtons.Controls.Add(m_buttonCancel, 3, 0)

        ' BackgroundWorker
        m_bgw = New BackgroundWorker
        m_bgw.WorkerSupportsCancellation = True
        m_activeWorkerJob = WorkerJobs.wjNothing

        ' Timer
        m_timerShowResult = New Timer
        m_timerShowResult.Enabled = False
        ' 1000 ms, so after a successful create the result label stays visible for about one
        ' second before Tick closes the form.
        m_timerShowResult.Interval = 1000

        ' TabIndex
        m_editRowAddRow.TabIndex = 0
        m_comboBoxRowAddUser.TabIndex = 1
        m_listBoxRowAddSharedWith.TabIndex = 2
        m_buttonAdd.TabIndex = 3
        m_buttonCancel.TabIndex = 4
    End Sub

    ''' <summary>
    ''' Fills the combo box and the checked list with the same user objects, in the order of
    ''' m_drarodorUsers.Users. It preselects the user whose UserCode matches the configured project
    ''' management user code, ignoring case. Example: with users A, B and C and a configured code
    ''' equal to B's code in any casing, selectedIndex becomes 1. With no match, index 0 is kept;
    ''' with several matches, the last one wins.
    ''' </summary>
    Private Sub ShowUsers()
        Dim selectedIndex As Integer = 0
        Dim itemCollection As ComboBoxItemCollection = m_comboBoxRowAddUser.Properties.Items
        ' BeginUpdate is paired with EndUpdate in Finally, so the combo box leaves update mode
        ' even when filling throws; only the combo box is bracketed, not the checked list.
        m_comboBoxRowAddUser.Properties.BeginUpdate()
        Try
            itemCollection.Clear()

            ' The counter is a Long and is narrowed with CInt when stored, which Option Strict On
            ' requires.
            Dim i As Long = 0
            m_listBoxRowAddSharedWith.Items.Clear()
            For Each drarodorUser As ProjectManagementDrarodorUserData In m_drarodorUsers.Users
                If drarodorUser.UserCode.Equals(DRARODORGlobalsHelper.DRARODORGlob.ProjectManagementSettings.ProjectManagamentUserCode, StringComparison.InvariantCultureIgnoreCase) Then
                    selectedIndex = CInt(i)
                End If
                itemCollection.Add(drarodorUser)
                m_listBoxRowAddSharedWith.Items.Add(drarodorUser)
                i += 1
            Next
        Catch ex As Exception
            Dim exStack As Exception = ex
            ' Logs each exception in the inner-exception chain, outermost first. This also covers
            ' m_drarodorUsers being Nothing after a failed read; the lists then stay partly or
            ' fully empty.
            Do While Not exStack Is Nothing
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("FrmProjectManagementNewRow.ShowUsers, Fehler: " & exStack.Message, DRARODORCommonCoreConstants.LogType.Outlook)
                exStack = exStack.InnerException
            Loop
        Finally
            m_comboBoxRowAddUser.Properties.EndUpdate()
        End Try


        ' Set after EndUpdate, once the items are committed.
        m_comboBoxRowAddUser.SelectedIndex = selectedIndex
    End Sub

    ''' <summary>
    ''' sf is the DPI width factor read in Load, and every absolute size here is multiplied by it.
    ''' Example: with sf = 1.5 the form becomes 1536 x 600, the minimum size 1440 x 540, each button
    ''' column 144 wide and the button row 33 high.
    ''' </summary>
    Private Sub DoScaling(ByVal sf As Double)

        ' Size
        Me.Width = CInt(1024 * sf)
        Me.Height = CInt(400 * sf)
        Me.MinimumSize = New Drawing.Size(CInt(960 * sf), CInt(360 * sf))
        ' Set again after resizing so the scaled form is still centered when it is first shown.
        Me.StartPosition = FormStartPosition.CenterScreen

        ' TableLayoutPanel TlpMain
        m_tlpMain.ColumnStyles.Clear()
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(8 * sf)))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(8 * sf)))

        m_tlpMain.RowStyles.Clear()
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(16 * sf)))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        ' Rows 2 and 3 start at 0 percent, so the input row fills the space until a Show method
        ' redistributes the three percent rows.
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 0))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 0))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(16 * sf)))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(38 * sf)))

        ' TableLayoutPanel TlpRowAdd
        m_tlpRowAdd.ColumnStyles.Clear()
        m_tlpRowAdd.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(16 * sf))) ' Spacer
        m_tlpRowAdd.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(120 * sf))) ' Label
        m_tlpRowAdd.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(16 * sf))) ' Spacer
        m_tlpRowAdd.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100)) ' Edit, ComboBox, List
        m_tlpRowAdd.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(16 * sf))) ' Spacer
        m_tlpRowAdd.RowStyles.Clear()

        m_tlpRowAdd.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(24 * sf))) ' spacer
        m_tlpRowAdd.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(24 * sf))) ' labelRowAddInfo
        m_tlpRowAdd.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(8 * sf))) ' spacer
        m_tlpRowAdd.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(24 * sf))) ' labelRowAddRowGroupHeader, labelRowAddRowGroup
        m_tlpRowAdd.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(8 * sf))) ' spacer
        m_tlpRowAdd.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(24 * sf))) ' labelRowAddRowHeader, editRowAddRow
        m_tlpRowAdd.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(8 * sf))) ' spacer
        m_tlpRowAdd.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(24 * sf))) ' labelRowAddUserHeader, comboboxRowAddUser
        m_tlpRowAdd.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(8 * sf))) ' spacer
        m_tlpRowAdd.RowStyles.Add(New RowStyle(SizeType.Percent, 100)) ' labelRowAddSharedWithHeader, listRowAddSharedWith
        m_tlpRowAdd.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(8 * sf))) ' spacer

        ' The bottom margin is the row height minus the editor height, so the label takes the same
        ' height as the editor in the same row. Example: with sf = 1 and an editor 20 high, the
        ' margin is 24 - 20 = 4. RowStyles(5) and RowStyles(7) depend on the order of the Add
        ' calls above.
        m_labelRowAddRowHeader.Margin = New Padding(0, 0, 0, CInt(m_tlpRowAdd.RowStyles(5).Height - m_editRowAddRow.Height))
        m_labelRowAddUserHeader.Margin = New Padding(0, 0, 0, CInt(m_tlpRowAdd.RowStyles(7).Height - m_comboBoxRowAddUser.Height))

        ' TableLayoutpanel TlpProgress
        m_tlpProgress.ColumnStyles.Clear()
        m_tlpProgress.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        ' Two 50 percent columns around a fixed 360 * sf column keep the progress panel centered
        ' horizontally; the 50 percent rows below do the same vertically.
        m_tlpProgress.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(360 * sf)))
        m_tlpProgress.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))

        m_tlpProgress.RowStyles.Clear()
        m_tlpProgress.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        m_tlpProgress.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(40 * sf)))
        m_tlpProgress.RowStyles.Add(New RowStyle(SizeType.Percent, 50))

        ' TableLayoutpanel TlpResult
        m_tlpResult.ColumnStyles.Clear()
        m_tlpResult.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        ' The result label gets a centered 640 * sf by 40 * sf cell.
        m_tlpResult.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(640 * sf)))
        m_tlpResult.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))

        m_tlpResult.RowStyles.Clear()
        m_tlpResult.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        m_tlpResult.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(40 * sf)))
        m_tlpResult.RowStyles.Add(New RowStyle(SizeType.Percent, 50))

        ' TableLayoutpanel TlpButtons
        m_tlpButtons.ColumnStyles.Clear()
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(96 * sf)))
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(8 * sf)))
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(96 * sf)))
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(0 * sf)))

        m_tlpButtons.RowStyles.Clear()
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(22 * sf)))
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

    End Sub

    ''' <summary>
    ''' Gives the progress row 100 percent and collapses the input and result rows to 0. Because
    ''' they are the only percent rows, the progress row takes all the remaining height. ShowRowAdd
    ''' and ShowResult follow the same pattern, so only one of the three panels is visible at a
    ''' time.
    ''' </summary>
    Private Sub ShowProgress(ByVal headerTextSet As String, ByVal infoTextSet As String)
        m_tlpMain.RowStyles(m_rowIndexRowAdd).Height = 0
        m_groupControlRowAdd.Visible = False
        '
        m_tlpMain.RowStyles(m_rowIndexProgress).Height = 100

        m_progressPanelProgress.Visible = True
        m_progressPanelProgress.Caption = headerTextSet
        m_progressPanelProgress.Description = infoTextSet
        '
        m_tlpMain.RowStyles(m_rowIndexResult).Height = 0
        m_labelResult.Visible = False
    End Sub

    Private Sub ShowRowAdd()
        m_tlpMain.RowStyles(m_rowIndexRowAdd).Height = 100
        m_groupControlRowAdd.Visible = True
        '
        m_tlpMain.RowStyles(m_rowIndexProgress).Height = 0
        m_progressPanelProgress.Visible = False
        '
        m_tlpMain.RowStyles(m_rowIndexResult).Height = 0
        m_labelResult.Visible = False
    End Sub

    Private Sub ShowResult()
        m_tlpMain.RowStyles(m_rowIndexRowAdd).Height = 0
        m_groupControlRowAdd.Visible = False
        '
        m_tlpMain.RowStyles(m_rowIndexProgress).Height = 0
        m_progressPanelProgress.Visible = False
        '
        m_tlpMain.RowStyles(m_rowIndexResult).Height = 100
        m_labelResult.Visible = True
    End Sub

#Region "Eventhandler"
    ''' <summary>
    ''' Scales the layout first, then starts the user read, which switches straight to the progress
    ''' view until EndReadUsersData shows the input group.
    ''' </summary>
    Private Sub FrmProjectManagementNewRow_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sf As Double = m_labelRowAddInfo.ScaleDpiWidth
        DoScaling(sf)

        m_initialHandling = False

        StartReadUsersData()
    End Sub


    ''' <summary>
    ''' SuppressKeyPress keeps Return from reaching the focused control, and SendKeys sends a Tab in
    ''' its place, so Enter moves to the next control in tab order.
    ''' </summary>
    Private Sub FrmProjectManagementNewRow_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Return Then
            e.SuppressKeyPress = True
            e.Handled = True
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub m_buttonAdd_Click(sender As Object, e As EventArgs) Handles m_buttonAdd.Click
        ' Ignores clicks while a worker job runs, because RunWorkerAsync would throw, and while
        ' the close timer is pending, so a second row cannot be created after a success.
        If m_bgw.IsBusy OrElse m_timerShowResult.Enabled Then Return
        CreateNewRow()
    End Sub

    Private Sub m_buttonCancel_Click(sender As Object, e As EventArgs) Handles m_buttonCancel.Click
        ' Clears the result so the caller sees Nothing after a cancel.
        m_pmRowCreated = Nothing
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, so DoReadUsersData and DoCreateNewRow only set fields and do
    ''' not touch controls. Storing the job here tells RunWorkerCompleted which End step to call.
    ''' </summary>
    Private Sub m_bgw_DoWork(sender As Object, e As DoWorkEventArgs) Handles m_bgw.DoWork
        m_activeWorkerJob = CType(e.Argument, WorkerJobs)
        Select Case m_activeWorkerJob
            Case WorkerJobs.wjReadUsersData
                DoReadUsersData()
            Case WorkerJobs.wjCreateNewRow
                DoCreateNewRow()
        End Select
    End Sub

    Private Sub m_bgw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles m_bgw.RunWorkerCompleted
        ' An exception thrown in DoWork arrives here as e.Error; it is logged and recorded as a
        ' failed result, so EndCreateNewRow shows the exception message.
        If e.Error IsNot Nothing Then
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog("FrmProjectManagementNewRow.m_bgw_RunWorkerCompleted, Fehler: " & e.Error.Message, DRARODORCommonCoreConstants.LogType.Outlook)
            m_dataHandlingResult = False
            m_dataHandlingErrortext = e.Error.Message
        End If
        ' A failed user read still goes to EndReadUsersData, so the input view appears with
        ' whatever lists ShowUsers managed to fill.
        Select Case m_activeWorkerJob
            Case WorkerJobs.wjReadUsersData
                EndReadUsersData()
            Case WorkerJobs.wjCreateNewRow
                EndCreateNewRow()
        End Select
    End Sub

    Private Sub m_timerShowResult_Tick(sender As Object, e As EventArgs) Handles m_timerShowResult.Tick
        ' Disabled before closing so the timer fires only once.
        m_timerShowResult.Enabled = False
        Me.Close()
    End Sub
#End Region

#Region "Worker Tasks"
    ''' <summary>
    ''' Switches to the progress view before starting the worker, so the input controls are hidden
    ''' while the read runs.
    ''' </summary>
    Private Sub StartReadUsersData()
        ShowProgress(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.progress.loadDataHeader"), DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.progress.loadDataInfoUsers"))
        m_bgw.RunWorkerAsync(CType(WorkerJobs.wjReadUsersData, Object))
    End Sub

    Private Sub DoReadUsersData()
        ' Runs on the worker thread; ShowUsers reads this field on the UI thread after the job
        ' completes.
        m_drarodorUsers = DRARODORGlobalsHelper.DRARODORGlob.ReadDrarodorUsers()
    End Sub

    ''' <summary>
    ''' Fills both user lists, swaps to the input view and puts focus on the subject editor.
    ''' </summary>
    Private Sub EndReadUsersData()
        ShowUsers()
        ShowRowAdd()

        m_editRowAddRow.Select()
    End Sub

    ''' <summary>
    ''' Only the subject is required; empty or whitespace-only text shows a message box and returns
    ''' focus to the editor. GroupId comes from the row group's Name, not its Title. Example:
    ''' subject "Review", user B selected, C and D checked gives User = B's code and SharedWith =
    ''' {C's code, D's code}; with nothing checked, SharedWith is left unset.
    ''' </summary>
    Private Sub CreateNewRow()
        Dim rowSubject As String = m_editRowAddRow.Text
        If Not String.IsNullOrWhiteSpace(rowSubject) Then
            m_pmRowToCreate = New ProjectManagementRow

            ' required
            m_pmRowToCreate.GroupId = m_pmRowGroup.Name
            m_pmRowToCreate.Subject = rowSubject

            ' not required
            If m_comboBoxRowAddUser.SelectedItem IsNot Nothing AndAlso m_comboBoxRowAddUser.SelectedItem.GetType Is GetType(ProjectManagementDrarodorUserData) Then
                Dim selectedUserItem As ProjectManagementDrarodorUserData = CType(m_comboBoxRowAddUser.SelectedItem, ProjectManagementDrarodorUserData)
                If selectedUserItem IsNot Nothing Then
                    m_pmRowToCreate.User = selectedUserItem.UserCode
                End If
            End If

            '
            If m_listBoxRowAddSharedWith.CheckedItemsCount > 0 Then
                Dim sharedWithUserCodes As List(Of String) = New List(Of String)

                ' CheckedItems yields CheckedListBoxItem wrappers whose Value holds the user
                ' object added in ShowUsers.
                For Each liBoItem As CheckedListBoxItem In m_listBoxRowAddSharedWith.CheckedItems
                    If liBoItem.Value.GetType Is GetType(ProjectManagementDrarodorUserData) Then
                        Dim selectedSharedWithUserItem As ProjectManagementDrarodorUserData = CType(liBoItem.Value, ProjectManagementDrarodorUserData)
                        If selectedSharedWithUserItem IsNot Nothing Then
                            sharedWithUserCodes.Add(selectedSharedWithUserItem.UserCode)
                        End If
                    End If
                Next

                If sharedWithUserCodes IsNot Nothing AndAlso sharedWithUserCodes.Count > 0 Then
                    m_pmRowToCreate.SharedWith = sharedWithUserCodes.ToArray
                End If
            End If

            'start writing
            StarteCreateNewRow()
        Else
            MsgBox(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.msgBox.AskForRow"), MsgBoxStyle.Information, DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.msgBox.header"))
            m_editRowAddRow.Select()
        End If
    End Sub

    ''' <summary>
    ''' m_pmRowToCreate must already be built, because DoCreateNewRow passes it to the data handler
    ''' from the worker thread.
    ''' </summary>
    Private Sub StarteCreateNewRow()
        ShowProgress(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.progress.writeDataHeader"), DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.progress.writeDataCreateRow"))
        m_bgw.RunWorkerAsync(CType(WorkerJobs.wjCreateNewRow, Object))
    End Sub

    Private Sub DoCreateNewRow()
        ' The handler returns a tuple of success flag, error text and created row; each part is
        ' copied into a member for EndCreateNewRow to use.
        Dim handlingResult As (result As Boolean, errorText As String, cpPmRowCreated As ProjectManagementRow) = m_pmDataHandler.CreateNewRow(m_pmRowToCreate)
        m_dataHandlingResult = handlingResult.result
        m_dataHandlingErrortext = handlingResult.errorText
        m_pmRowCreated = handlingResult.cpPmRowCreated
    End Sub

    ''' <summary>
    ''' On success the result view appears, PmRowCreated keeps the returned row and the timer closes
    ''' the form about one second later. On failure the row is cleared, the error text is shown, and
    ''' the input view returns with the entered values still in place so the user can try again.
    ''' </summary>
    Private Sub EndCreateNewRow()
        ' displays result and hidde progress
        If m_dataHandlingResult Then
            ShowResult()
            m_timerShowResult.Enabled = True
        Else
            m_pmRowCreated = Nothing
            MsgBox(m_dataHandlingErrortext, MsgBoxStyle.Critical, DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.frmProjectManagementNewRow.msgBox.header"))
            ShowRowAdd()
            m_editRowAddRow.Select()
        End If
    End Sub
#End Region

End Class
End Namespace
