' Form that lists email reminders, filters and sorts them, and previews their stored files.
' Depending on the show type given to the constructor, it either hands one picked reminder back
' through Result and SelectedReminder or lets the user edit and delete reminders. The constructor
' builds the whole control tree in code. The Load handler then scales it by the DPI factor,
' restores the saved layout and fills the filter and overview lists, and every filter or sort
' change rebuilds the overview through ShowReminders. Saving, deleting and reloading share one
' BackgroundWorker: Start* shows the progress row and passes a WorkerJobs value, Do* runs on the
' worker thread and only sets fields, and End* reports on the UI thread and triggers a fresh read
' that rebuilds the lists.
Imports System.IO
Imports DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
Imports DRARODOR.UI.Globals.Globals
Imports DRARODOR.UI.Helper.RangeHelper
Imports DRARODOR.UI.WindowsFormsElements
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.TableLayout
Imports DevExpress.XtraWaitForm

Public Class FrmEmailReminderOverview
#Region "internal definitions"
    ''' <summary>
    ''' Entry of the type filter list: ToString gives the text the checked list box shows, and Type
    ''' gives the EmailReminderType that ShowReminders collects from the checked entries.
    ''' </summary>
    Private Class TypeItem
        Private m_name As String
        Private m_type As EmailReminderType
        '------------------------------------
        Public ReadOnly Property Type As EmailReminderType
            Get
                Return m_type
            End Get
        End Property
        '------------------------------------
        Public Sub New(nameSet As String, typeSet As EmailReminderType)
            m_name = nameSet
            m_type = typeSet
        End Sub
        Public Overrides Function ToString() As String
            Return m_name
        End Function
    End Class

    ''' <summary>
    ''' Entry of the sender filter list. EmailAddresses stays Nothing only with the one-argument
    ''' constructor, and ShowReminders reads Nothing as "every sender passes", so the "all" entry
    ''' must be built that way; the other constructors carry one or several addresses, matched
    ''' case-insensitively.
    ''' </summary>
    Private Class SenderItem
        Private m_name As String
        Private m_emailAddresses As List(Of String)
        '------------------------------------
        Public ReadOnly Property EmailAddresses As List(Of String)
            Get
                Return m_emailAddresses
            End Get
        End Property
        '------------------------------------
        Public Sub New(nameSet As String)
            m_name = nameSet
            m_emailAddresses = Nothing
        End Sub
        Public Sub New(nameSet As String, emailAddressSet As String)
            m_name = nameSet
            m_emailAddresses = New List(Of String)
            m_emailAddresses.Add(emailAddressSet)
        End Sub
        ''' <summary>
        ''' The list is stored by reference; ShowFilters passes m_userEmailAddresses here for the
        ''' "own" entry.
        ''' </summary>
        Public Sub New(nameSet As String, emailAddressesSet As List(Of String))
            m_name = nameSet
            m_emailAddresses = emailAddressesSet
        End Sub
        Public Overrides Function ToString() As String
            Return m_name
        End Function
    End Class

    ''' <summary>
    ''' Jobs for m_bgw: the value is passed to RunWorkerAsync, stored in m_activeWorkerJob by DoWork
    ''' and read again in RunWorkerCompleted to pick the matching End* method. wjNothing is only the
    ''' start value and matches no case in either handler.
    ''' </summary>
    Private Enum WorkerJobs
        wjNothing = 0
        wjReadEmailReminderData = 21
        wjSaveEmailReminderData = 31
        wjDeleteEmailReminderData = 41
    End Enum

    ''' <summary>
    ''' Sort keys offered in the sort-by combo box; SortReminders maps each one to a single Settings
    ''' field.
    ''' </summary>
    Private Enum SortByType
        NextReminderDate = 0
        CreationDate = 1
        Sender = 2
    End Enum

    ''' <summary>
    ''' Direction for SortReminders: Descending swaps the two arguments of each comparison.
    ''' </summary>
    Private Enum SortDirectionType
        Ascending = 0
        Descending = 1
    End Enum

    ''' <summary>
    ''' Combo box entry pairing a display name, returned by ToString, with a SortByType;
    ''' SortReminders gets it back by TryCast of SelectedItem.
    ''' </summary>
    Private Class SortByItem
        Private m_name As String
        Private m_type As SortByType
        '------------------------------------
        Public ReadOnly Property Type As SortByType
            Get
                Return m_type
            End Get
        End Property
        '------------------------------------
        Public Sub New(nameSet As String, typeSet As SortByType)
            m_name = nameSet
            m_type = typeSet
        End Sub
        Public Overrides Function ToString() As String
            Return m_name
        End Function
    End Class

    ''' <summary>
    ''' Combo box entry for the sort direction, read back the same way as SortByItem.
    ''' </summary>
    Private Class SortDirectionItem
        Private m_name As String
        Private m_type As SortDirectionType
        '------------------------------------
        Public ReadOnly Property Type As SortDirectionType
            Get
                Return m_type
            End Get
        End Property
        '------------------------------------
        Public Sub New(nameSet As String, typeSet As SortDirectionType)
            m_name = nameSet
            m_type = typeSet
        End Sub
        Public Overrides Function ToString() As String
            Return m_name
        End Function
    End Class
#End Region
#Region "private definitions"

    ''' <summary>
    ''' Fonts are built from the form's font family in the constructor; m_fontAttachmentsCount is
    ''' replaced in Load by a size chosen from the DPI scale factor.
    ''' </summary>
    Private m_fontSettings As Font
    Private m_fontInitials As Font
    Private m_fontAttachmentsCount As Font
    Private m_fontOverviewHeader As Font
    Private m_fontResult As Font
    ''' <summary>
    ''' Ten circle images behind the sender initials; CustomizeItem picks one by ColorId Mod the
    ''' list count, so ColorId 13 gives index 3.
    ''' </summary>
    Private m_initialsBackgrouds As List(Of Bitmap)
    Private m_statusBar As RibbonStatusBar
    Private m_statusLabelApplicaiton As BarStaticItem
    Private m_statusLabelVersion As BarStaticItem
    Private m_tlpMain As DRARODORTableLayoutPanelMain
    Private m_scFilterMain As DRARODORSplitContainer
    Private m_scOverviwPreview As DRARODORSplitContainer
    Private m_groupControlFilter As DRARODORDevExGroupControl
    Private m_tlpFilter As DRARODORTableLayoutPanelSub
    Private m_lblFilterTypeHeader As DRARODORDevExLabelDataHeader
    Private WithEvents m_lbFilterType As DRARODORDevExCheckedListBox
    Private m_lblFilterSenderHeader As DRARODORDevExLabelDataHeader
    Private WithEvents m_lbFilterSender As DRARODORDevExCheckedListBox
    Private m_lblFilterSortByHeader As DRARODORDevExLabelDataHeader
    Private WithEvents m_cbFilerSortBy As DRARODORDevExComboBoxList
    Private m_lblFilterSortDirectionHeader As DRARODORDevExLabelDataHeader
    Private WithEvents m_cbFilerSortDirection As DRARODORDevExComboBoxList
    Private m_groupControlOverview As DRARODORDevExGroupControl
    Private m_tlpOverview As DRARODORTableLayoutPanelSub
    Private WithEvents m_lbOverview As DRARODORDevExImageListBox
    Private m_lbOverviewTemplate As ItemTemplateBase
    Private m_groupControlPreview As DRARODORDevExGroupControl
    Private m_tlpPreview As DRARODORTableLayoutPanelSub
    Private WithEvents m_lbPreview As DRARODORDevExImageListBox
    Private m_lbPreviewTemplate As ItemTemplateBase
    Private WithEvents m_browserPreview As WebBrowser
    Private m_textPreview As TextBox
    Private m_tlpProgress As DRARODORTableLayoutPanelSub
    Private m_progressPanelProgress As DRARODORDevProgressPanel
    Private m_tlpResult As DRARODORTableLayoutPanelSub
    Private m_labelResult As DRARODORDevExLabel
    Private m_tlpButtons As DRARODORTableLayoutPanelSub
    Private WithEvents m_buttonChange As DRARODORDevExButton
    Private WithEvents m_buttonDelete As DRARODORDevExButton
    Private WithEvents m_buttonOk As DRARODORDevExButton
    Private WithEvents m_buttonCancel As DRARODORDevExButton

    ''' <summary>
    ''' Indices of the m_tlpMain rows holding overview, progress and result. ShowProgress,
    ''' ShowOverview and ShowResult switch these rows between 0 and 100 percent; each index is set
    ''' where its panel is added to m_tlpMain.
    ''' </summary>
    Private m_rowIndexOverview As Integer = 0
    Private m_rowIndexProgress As Integer = 0
    Private m_rowIndexResult As Integer = 0

    ''' <summary>
    ''' One worker runs every read, save and delete job, so only one job can be active at a time;
    ''' m_activeWorkerJob records which one.
    ''' </summary>
    Private WithEvents m_bgw As System.ComponentModel.BackgroundWorker
    Private m_activeWorkerJob As WorkerJobs
    Private WithEvents m_timerShowResult As Timer

    Private m_showType As FrmEmailReminderOverviewShowType
    ''' <summary>
    ''' Reminders on display: replaced as a whole by DoReadEmailReminderData and reordered in place
    ''' by SortReminders.
    ''' </summary>
    Private m_reminders As List(Of EmailReminder)
    Private m_emailReminderSettingsHandling As EmailReminderSettingsHandling
    Private m_languageHelper As LanguageHelper
    Private m_loggingHelper As LoggingHelper
    Private m_userEmailAddresses As List(Of String)
    Private m_lastRecipientAddresses As List(Of String)
    ''' <summary>
    ''' Reminder whose files fill the preview list; GetHtmlFilePath and GetFileDataFilePath need it
    ''' together with one of its file data items.
    ''' </summary>
    Private m_lastSelectedEmailReminder As EmailReminder = Nothing

    ''' <summary>
    ''' State of the file previewed now: the data is reopened on double-click, and the path is the
    ''' only file URL m_browserPreview_Navigating lets through. Both are reset whenever the overview
    ''' or preview selection changes.
    ''' </summary>
    Private m_lastPreviewEmailReminderFileDataN As EmailReminderFileData = Nothing
    Private m_lastViewHtmlFilePathN As String = ""

    ''' <summary>
    ''' Hand-over fields between UI thread and worker: callers set m_dataToSave or m_dataToDelete
    ''' before Start*, Do* fills m_dataHandlingResult and m_dataHandlingErrorText, and End* reads
    ''' them after completion.
    ''' </summary>
    Private m_dataToSave As EmailReminder
    Private m_dataToDelete As EmailReminder
    Private m_dataHandlingResult As Boolean
    Private m_dataHandlingErrorText As String
    ''' <summary>
    ''' Outcome for the caller in SelectReminder mode; m_selectedReminder is set only together with
    ''' m_result = True, when a reminder is taken by OK, double-click or Enter.
    ''' </summary>
    Private m_result As Boolean
    Private m_selectedReminder As EmailReminder

    ''' <summary>
    ''' DPI factor kept from Load; m_lbPreview_MouseClick scales its pixel offsets by it.
    ''' </summary>
    Private m_scaleFactor As Double
    ''' <summary>
    ''' Item width plus 6 from the last MeasureItem of the preview list, used as the right edge of
    ''' the open-file hit test.
    ''' </summary>
    Private m_lbPreviewItemWidth As Integer = 0
#End Region

#Region "public definitions"
    ''' <summary>
    ''' True only after a reminder was taken in SelectReminder mode; Cancel sets False, and closing
    ''' the window otherwise keeps the start value False.
    ''' </summary>
    Public ReadOnly Property Result As Boolean
        Get
            Return m_result
        End Get
    End Property

    ''' <summary>
    ''' Reminder taken in SelectReminder mode; it stays Nothing whenever Result is False.
    ''' </summary>
    Public ReadOnly Property SelectedReminder As EmailReminder
        Get
            Return m_selectedReminder
        End Get
    End Property
#End Region

#Region "construction"
    ''' <summary>
    ''' Builds every control in code before Load runs, so Load can scale and fill them. A Nothing
    ''' reminder list becomes an empty one; userEmailAddressesSet is iterated by ShowFilters and
    ''' must not be Nothing. The show type decides which buttons exist: SelectReminder gets Take and
    ''' Cancel, OverviewAndChange gets Change, Delete and End, and buttons not created never raise
    ''' their click handlers.
    ''' </summary>
    Public Sub New(showTypeSet As FrmEmailReminderOverviewShowType, remindersSet As List(Of EmailReminder), emailReminderSettingsHandlingSet As EmailReminderSettingsHandling, languageHelperSet As LanguageHelper, loggingHelperSet As LoggingHelper, userEmailAddressesSet As List(Of String), lastRecipientAddressesSet As List(Of String))
        Dim tabIndex As Long
        Dim ribbonControl As RibbonControl

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        m_showType = showTypeSet
        m_reminders = remindersSet
        If m_reminders Is Nothing Then
            m_reminders = New List(Of EmailReminder)
        End If
        m_emailReminderSettingsHandling = emailReminderSettingsHandlingSet
        m_languageHelper = languageHelperSet
        m_loggingHelper = loggingHelperSet
        m_userEmailAddresses = userEmailAddressesSet
        m_lastRecipientAddresses = lastRecipientAddressesSet

        Dim userLookAndFeel As UserLookAndFeel = UserLookAndFeel.Default
        ' UserLookAndFeel.Default is the shared default, so the skin reaches every DevExpress
        ' control that follows it, not just this form.
        userLookAndFeel.SetSkinStyle(SkinStyle.Office2019White)
        Me.Icon = My.Resources.undo_blue_64_ico
        Me.ShowInTaskbar = True
        Me.BackColor = Color.White
        ' Unscaled defaults; DoScaling in Load multiplies them by the DPI factor, and restored
        ' settings may replace them afterwards.
        Me.Width = 1600
        Me.Height = 900
        Me.MinimumSize = New Size(960, 480)
        Me.StartPosition = FormStartPosition.CenterScreen

        m_fontSettings = New Font(Me.Font.FontFamily, 10.0!, FontStyle.Regular)
        m_fontInitials = New Font(Me.Font.FontFamily, 15.0!, FontStyle.Bold)
        m_fontAttachmentsCount = New Font(Me.Font.FontFamily, 9.0!, FontStyle.Bold)
        m_fontOverviewHeader = New Font(Me.Font.FontFamily, 10.0!, FontStyle.Bold)
        m_fontResult = New Font(Me.Font.FontFamily, 12.0!, FontStyle.Regular)

        ' The order of this list is the index that ColorId Mod 10 selects.
        m_initialsBackgrouds = New List(Of Bitmap)
        m_initialsBackgrouds.Add(My.Resources.circle_cantaloupe_64)
        m_initialsBackgrouds.Add(My.Resources.circle_navy_blue_64)
        m_initialsBackgrouds.Add(My.Resources.circle_medium_forest_green_64)
        m_initialsBackgrouds.Add(My.Resources.circle_sandy_brown_64)
        m_initialsBackgrouds.Add(My.Resources.circle_bean_red_64)
        m_initialsBackgrouds.Add(My.Resources.circle_papaya_orange_64)
        m_initialsBackgrouds.Add(My.Resources.circle_blue_orchid_64)
        m_initialsBackgrouds.Add(My.Resources.circle_kelly_green_64)
        m_initialsBackgrouds.Add(My.Resources.circle_copper_64)
        m_initialsBackgrouds.Add(My.Resources.circle_red_wine_64)

        Me.Text = m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_Header)
        Me.KeyPreview = True

#Region "Statusbar hinzufügen"
        ' The RibbonStatusBar gets a RibbonControl through its Ribbon property; the RibbonControl
        ' itself is never added to the form.
        ribbonControl = New RibbonControl
        m_statusBar = New RibbonStatusBar()
        m_statusBar.Anchor = AnchorStyles.Left + AnchorStyles.Right
        m_statusBar.Dock = DockStyle.Bottom
        m_statusBar.ShowSizeGrip = False
        m_statusBar.Ribbon = ribbonControl
        m_statusLabelApplicaiton = New BarStaticItem
        m_statusLabelApplicaiton.Caption = System.IO.Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
        m_statusBar.ItemLinks.Add(m_statusLabelApplicaiton)
        m_statusLabelVersion = New BarStaticItem
        ' Caption combines the language text for "version", the executable's file version and the
        ' short date the executable was last written.
        m_statusLabelVersion.Caption = String.Format("{0} {1} - {2}", m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Version), DRARODOR.UI.Globals.Globals.GetFileVersionInfo(System.Windows.Forms.Application.ExecutablePath).ToString, System.IO.File.GetLastWriteTime(System.Windows.Forms.Application.ExecutablePath).ToShortDateString)
        m_statusBar.ItemLinks.Add(m_statusLabelVersion).UserAlignment = BarItemLinkAlignment.Right
        Me.Controls.Add(m_statusBar)

#End Region
#Region "allgemeines Tablelayoutpanel hinzufügen"
        ' Main grid sized to the client area above the status bar; DoScaling gives it three
        ' columns and six rows: top margin, overview, progress, result, spacer and button bar.
        m_tlpMain = New DRARODORTableLayoutPanelMain(Me.ClientRectangle.Width, m_statusBar.Top, 3, 6)
        m_tlpMain.Left = 0
        m_tlpMain.Top = 0
        Me.Controls.Add(m_tlpMain)
#End Region
#Region "Bereich oberer Splittercontainer links (Filter)"
        ' Outer split in row 1 of m_tlpMain: the filter panel in Panel1 keeps its width when the
        ' form resizes, and the right side takes the rest.
        m_scFilterMain = New DRARODORSplitContainer(1000, 600, Orientation.Vertical, 80, 360, 240)
        m_scFilterMain.FixedPanel = FixedPanel.Panel1
        m_tlpMain.Controls.Add(m_scFilterMain, 1, 1)
        m_rowIndexOverview = 1
#End Region
#Region "Splittercontainer rechts (Übersicht/Preview)"
        ' Nested split on the right: Panel1 holds the overview list at a fixed width, Panel2 the
        ' preview.
        m_scOverviwPreview = New DRARODORSplitContainer(800, 600, Orientation.Vertical, 240, 240, 536)
        m_scOverviwPreview.FixedPanel = FixedPanel.Panel1
        m_scFilterMain.Panel2.Controls.Add(m_scOverviwPreview)
#End Region
#Region "Filteroberfläche definieren"
        m_groupControlFilter = New DRARODORDevExGroupControl(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterHeader), 0)
        m_groupControlFilter.AppearanceCaption.Font = New Font(Me.Font.FontFamily, 16.0!, FontStyle.Regular)
        m_scFilterMain.Panel1.Controls.Add(m_groupControlFilter)
        ' Seventeen rows, matching the row styles of DoScaling: the controls sit in column 1 on
        ' the odd rows 1 to 15, with spacing rows between them.
        m_tlpFilter = New DRARODORTableLayoutPanelSub(3, 17)
        m_groupControlFilter.Controls.Add(m_tlpFilter)
        m_tlpFilter.Dock = DockStyle.Fill
        '-------------------------------------------------------------
        m_lblFilterTypeHeader = New DRARODORDevExLabelDataHeader(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterTypeTeader), m_fontSettings, HorzAlignment.Default)
        m_tlpFilter.Controls.Add(m_lblFilterTypeHeader, 1, 1)

        m_lbFilterType = New DRARODORDevExCheckedListBox(m_fontSettings)
        ' Both types start checked so every reminder is visible at first; with no type checked
        ' ShowReminders lists nothing.
        m_lbFilterType.AddItem(New TypeItem(m_emailReminderSettingsHandling.GetTypeDescription(EmailReminderType.Reminder), EmailReminderType.Reminder), True)
        m_lbFilterType.AddItem(New TypeItem(m_emailReminderSettingsHandling.GetTypeDescription(EmailReminderType.Task), EmailReminderType.Task), True)
        m_tlpFilter.Controls.Add(m_lbFilterType, 1, 3)
        '-------------------------------------------------------------
        m_lblFilterSenderHeader = New DRARODORDevExLabelDataHeader(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterSenderHeader), m_fontSettings, HorzAlignment.Default)
        m_tlpFilter.Controls.Add(m_lblFilterSenderHeader, 1, 5)

        ' Items and their initial check marks come from ShowFilters.
        m_lbFilterSender = New DRARODORDevExCheckedListBox(m_fontSettings)
        m_tlpFilter.Controls.Add(m_lbFilterSender, 1, 7)
        '-------------------------------------------------------------
        m_lblFilterSortByHeader = New DRARODORDevExLabelDataHeader(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterSortByHeader), m_fontSettings, HorzAlignment.Default)
        m_tlpFilter.Controls.Add(m_lblFilterSortByHeader, 1, 9)

        ' Items go in as Object for the combo constructor; SortReminders gets them back with
        ' TryCast.
        Dim SortByItems As New List(Of Object)
        SortByItems.Add(New SortByItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterSortByNextReminderDate), SortByType.NextReminderDate))
        SortByItems.Add(New SortByItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterSortByCreationDate), SortByType.CreationDate))
        SortByItems.Add(New SortByItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterSortBySender), SortByType.Sender))
        m_cbFilerSortBy = New DRARODORDevExComboBoxList(SortByItems, m_fontSettings, HorzAlignment.Default)
        m_tlpFilter.Controls.Add(m_cbFilerSortBy, 1, 11)
        '-------------------------------------------------------------
        m_lblFilterSortDirectionHeader = New DRARODORDevExLabelDataHeader(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterSortDirectionHeader), m_fontSettings, HorzAlignment.Default)
        m_tlpFilter.Controls.Add(m_lblFilterSortDirectionHeader, 1, 13)

        Dim SortDirectionItems As New List(Of Object)
        SortDirectionItems.Add(New SortDirectionItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterSortDirectionAsc), SortDirectionType.Ascending))
        SortDirectionItems.Add(New SortDirectionItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterSortDirectionDesc), SortDirectionType.Descending))
        m_cbFilerSortDirection = New DRARODORDevExComboBoxList(SortDirectionItems, m_fontSettings, HorzAlignment.Default)
        m_tlpFilter.Controls.Add(m_cbFilerSortDirection, 1, 15)
#End Region
#Region "Übersicht"
        m_groupControlOverview = New DRARODORDevExGroupControl(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header), 0)
        m_groupControlOverview.AppearanceCaption.Font = New Font(Me.Font.FontFamily, 16.0!, FontStyle.Regular)
        m_scOverviwPreview.Panel1.Controls.Add(m_groupControlOverview)
        m_tlpOverview = New DRARODORTableLayoutPanelSub(3, 3)
        m_groupControlOverview.Controls.Add(m_tlpOverview)
        m_tlpOverview.Dock = DockStyle.Fill
        '-------------------------------------------------------------
        m_lbOverview = New DRARODORDevExImageListBox()
        ' Unscaled height; DoScaling sets it to 104 times the scale factor. The template rows
        ' below add up to 98 pixels.
        m_lbOverview.ItemHeight = 104
        m_lbOverview.BorderStyle = BorderStyles.NoBorder
        m_tlpOverview.Controls.Add(m_lbOverview, 1, 1)

        ' Overview item layout: column 0 (60 px) holds the initials circle and the attachments
        ' element, column 1 (120 px) the labels, column 2 the rest; five rows carry type with day
        ' offset, subject, sender, recipient and next date.
        m_lbOverviewTemplate = New ItemTemplateBase
        m_lbOverviewTemplate.Name = "templateEmailReminder"
        '-------------------------------------------------------------
        m_lbOverviewTemplate.Columns.Add(CreateListboxTemplateColumnDefinition(TableDefinitionLengthType.Pixel, 60, 6, 8))
        m_lbOverviewTemplate.Columns.Add(CreateListboxTemplateColumnDefinition(TableDefinitionLengthType.Pixel, 120, 0, 8))
        m_lbOverviewTemplate.Columns.Add(CreateListboxTemplateColumnDefinition(TableDefinitionLengthType.Star, 1, 0, 8))
        '-------------------------------------
        m_lbOverviewTemplate.Rows.Add(CreateListboxTemplateRowDefinition(TableDefinitionLengthType.Pixel, 20, 0, 0))
        m_lbOverviewTemplate.Rows.Add(CreateListboxTemplateRowDefinition(TableDefinitionLengthType.Pixel, 24, 0, 0))
        m_lbOverviewTemplate.Rows.Add(CreateListboxTemplateRowDefinition(TableDefinitionLengthType.Pixel, 18, 0, 0))
        m_lbOverviewTemplate.Rows.Add(CreateListboxTemplateRowDefinition(TableDefinitionLengthType.Pixel, 18, 0, 0))
        m_lbOverviewTemplate.Rows.Add(CreateListboxTemplateRowDefinition(TableDefinitionLengthType.Pixel, 18, 0, 0))
        '-------------------------------------
        m_lbOverviewTemplate.Spans.Add(CreateListboxTemplateTableSpan(0, 1, 1, 3))
        m_lbOverviewTemplate.Spans.Add(CreateListboxTemplateTableSpan(1, 0, 2, 1))
        m_lbOverviewTemplate.Spans.Add(CreateListboxTemplateTableSpan(1, 1, 2, 1))
        '-------------------------------------
        m_lbOverviewTemplate.Elements.Add(CreateListboxTemplateElementImage("image", TileItemContentAlignment.MiddleCenter, TileItemImageScaleMode.ZoomInside, TileItemElementImageBorderMode.SingleColor, Color.White, m_fontInitials, TileItemContentAlignment.MiddleCenter, 0, 1))
        m_lbOverviewTemplate.Elements.Add(CreateListboxTemplateElementImage("attachments", TileItemContentAlignment.MiddleCenter, TileItemImageScaleMode.ZoomInside, TileItemElementImageBorderMode.SingleColor, Color.White, m_fontInitials, TileItemContentAlignment.MiddleCenter, 0, 4))
        m_lbOverviewTemplate.Elements.Add(CreateListboxTemplateElementText("type", m_fontOverviewHeader, TileItemContentAlignment.MiddleLeft, 1, 0))
        m_lbOverviewTemplate.Elements.Add(CreateListboxTemplateElementText("daysOffset", m_fontOverviewHeader, TileItemContentAlignment.MiddleRight, 2, 0))
        m_lbOverviewTemplate.Elements.Add(CreateListboxTemplateElementText("subject", m_fontSettings, TileItemContentAlignment.MiddleLeft, 1, 1))
        m_lbOverviewTemplate.Elements.Add(CreateListboxTemplateElementText("senderHeader", m_fontSettings, TileItemContentAlignment.MiddleLeft, 1, 2))
        m_lbOverviewTemplate.Elements.Add(CreateListboxTemplateElementText("sender", m_fontSettings, TileItemContentAlignment.MiddleLeft, 2, 2))
        m_lbOverviewTemplate.Elements.Add(CreateListboxTemplateElementText("recipientHeader", m_fontSettings, TileItemContentAlignment.MiddleLeft, 1, 3))
        m_lbOverviewTemplate.Elements.Add(CreateListboxTemplateElementText("recipient", m_fontSettings, TileItemContentAlignment.MiddleLeft, 2, 3))
        m_lbOverviewTemplate.Elements.Add(CreateListboxTemplateElementText("nextDateHeader", m_fontSettings, TileItemContentAlignment.MiddleLeft, 1, 4))
        m_lbOverviewTemplate.Elements.Add(CreateListboxTemplateElementText("nextDate", m_fontSettings, TileItemContentAlignment.MiddleLeft, 2, 4))
        '-------------------------------------
        m_lbOverview.Templates.Add(m_lbOverviewTemplate)
#End Region
#Region "Preview"
        m_groupControlPreview = New DRARODORDevExGroupControl(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_PreviewHeader), 0)
        m_groupControlPreview.AppearanceCaption.Font = New Font(Me.Font.FontFamily, 16.0!, FontStyle.Regular)
        m_scOverviwPreview.Panel2.Controls.Add(m_groupControlPreview)
        m_tlpPreview = New DRARODORTableLayoutPanelSub(3, 5)
        m_groupControlPreview.Controls.Add(m_tlpPreview)
        m_tlpPreview.Dock = DockStyle.Fill
        '--------------------------------------------------------------------
        m_lbPreview = New DRARODORDevExImageListBox()
        m_lbPreview.ItemHeight = 36
        m_tlpPreview.Controls.Add(m_lbPreview, 1, 1)

        m_lbPreviewTemplate = New ItemTemplateBase
        m_lbPreviewTemplate.Name = "templateEmailReminder"
        '----------------------------------------------------------------------
        m_lbPreviewTemplate.Columns.Add(CreateListboxTemplateColumnDefinition(TableDefinitionLengthType.Pixel, 5, 0, 0))
        m_lbPreviewTemplate.Columns.Add(CreateListboxTemplateColumnDefinition(TableDefinitionLengthType.Star, 1, 0, 0))
        m_lbPreviewTemplate.Columns.Add(CreateListboxTemplateColumnDefinition(TableDefinitionLengthType.Pixel, 30, 8, 8))
        '---------------------------------------------------------------------
        m_lbPreviewTemplate.Rows.Add(CreateListboxTemplateRowDefinition(TableDefinitionLengthType.Pixel, 2, 0, 0))
        m_lbPreviewTemplate.Rows.Add(CreateListboxTemplateRowDefinition(TableDefinitionLengthType.Pixel, 30, 0, 0))
        m_lbPreviewTemplate.Rows.Add(CreateListboxTemplateRowDefinition(TableDefinitionLengthType.Pixel, 3, 0, 0))
        '-------------------------------------
        m_lbPreviewTemplate.Elements.Add(CreateListboxTemplateElementText("subject", m_fontSettings, TileItemContentAlignment.MiddleLeft, 1, 1))
        m_lbPreviewTemplate.Elements.Add(CreateListboxTemplateElementImage("openFile", TileItemContentAlignment.MiddleCenter, TileItemImageScaleMode.ZoomInside, TileItemElementImageBorderMode.Inset, Color.Gray, m_fontSettings, TileItemContentAlignment.MiddleCenter, 2, 1))
        '-------------------------------------
        m_lbPreview.Templates.Add(m_lbPreviewTemplate)
        '---------------------------------------------------------------------
        m_browserPreview = New WebBrowser
        ' Mono has no browser engine; there a read-only text box shows the text of the HTML file.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then m_textPreview = New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .BackColor = Color.White, .Dock = DockStyle.Fill}
        ' Double-click in the text box reaches Document_DoubleClick, as the body's ondblclick does
        ' in the browser.
        If m_textPreview IsNot Nothing Then AddHandler m_textPreview.DoubleClick, AddressOf Document_DoubleClick
        ' Only one preview control goes into the grid: If(a, b) yields the text box when it
        ' exists, else the browser, which is still created and set up on Mono.
        m_tlpPreview.Controls.Add(If(m_textPreview, CType(m_browserPreview, Control)), 1, 3)
        m_browserPreview.Dock = DockStyle.Fill
        m_browserPreview.Margin = New Padding(0)
        m_browserPreview.Padding = New Padding(0)
#End Region
#Region "Fortschritt definieren"
        ' Progress and result grids sit in rows 2 and 3 of m_tlpMain; DoScaling starts both rows
        ' at 0 percent, so they stay hidden until ShowProgress or ShowResult.
        m_tlpProgress = New DRARODORTableLayoutPanelSub(3, 3)
        m_tlpMain.Controls.Add(m_tlpProgress, 1, 2)
        m_rowIndexProgress = 2
        m_progressPanelProgress = New DRARODORDevProgressPanel("", "")
        m_progressPanelProgress.Width = 360
        m_tlpProgress.Controls.Add(m_progressPanelProgress, 1, 1)
#End Region
#Region "Ergebnis definieren"
        m_tlpResult = New DRARODORTableLayoutPanelSub(3, 3)
        m_tlpMain.Controls.Add(m_tlpResult, 1, 3)
        m_rowIndexResult = 3
        m_labelResult = New DRARODORDevExLabel("", m_fontResult)
        m_labelResult.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        m_labelResult.Appearance.TextOptions.VAlignment = VertAlignment.Center
        m_labelResult.Visible = False
        m_tlpResult.Controls.Add(m_labelResult, 1, 1)
#End Region
#Region "Buttonleiste (6 Spalten) hinzufügen"
        ' Tab order follows the reading order: filters top to bottom, overview, preview list,
        ' browser, then the buttons of the current mode and Cancel last. Containers and labels get
        ' TabStop False.
        tabIndex = 1
        m_tlpMain.TabStop = False
        m_scFilterMain.TabStop = False
        m_scOverviwPreview.TabStop = False
        m_groupControlFilter.TabStop = False
        m_tlpFilter.TabStop = False
        m_lblFilterTypeHeader.TabStop = False
        tabIndex = SetTabIndex(m_lbFilterType, tabIndex)
        m_lblFilterSenderHeader.TabStop = False
        tabIndex = SetTabIndex(m_lbFilterSender, tabIndex)
        m_lblFilterSortByHeader.TabStop = False
        tabIndex = SetTabIndex(m_cbFilerSortBy, tabIndex)
        m_lblFilterSortDirectionHeader.TabStop = False
        tabIndex = SetTabIndex(m_cbFilerSortDirection, tabIndex)
        m_groupControlOverview.TabStop = False
        m_tlpOverview.TabStop = False
        tabIndex = SetTabIndex(m_lbOverview, tabIndex)
        m_groupControlPreview.TabStop = False
        m_tlpPreview.TabStop = False
        tabIndex = SetTabIndex(m_lbPreview, tabIndex)
        tabIndex = SetTabIndex(m_browserPreview, tabIndex)
        m_tlpProgress.TabStop = False
        m_progressPanelProgress.TabStop = False
        m_tlpResult.TabStop = False
        m_labelResult.TabStop = False
        ' Seven columns: a stretching placeholder, then buttons in columns 1, 3 and 5 with 8 px
        ' gaps, which lines the buttons up at the right edge.
        m_tlpButtons = New DRARODORTableLayoutPanelSub(7, 5)
        m_tlpMain.Controls.Add(m_tlpButtons, 1, 5)
        m_tlpButtons.TabStop = False

        ' Change and Delete exist only in OverviewAndChange mode; in SelectReminder mode these
        ' fields stay Nothing.
        Select Case m_showType
            Case FrmEmailReminderOverviewShowType.SelectReminder
            Case FrmEmailReminderOverviewShowType.OverviewAndChange
                m_buttonChange = New DRARODORDevExButton(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_ButtonChange), m_fontSettings)
                m_buttonChange.Padding = New Padding(0)
                m_buttonChange.Margin = New Padding(0)
                m_tlpButtons.Controls.Add(m_buttonChange, 1, 3)

                m_buttonDelete = New DRARODORDevExButton(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_ButtonDelete), m_fontSettings)
                m_buttonDelete.Padding = New Padding(0)
                m_buttonDelete.Margin = New Padding(0)
                m_tlpButtons.Controls.Add(m_buttonDelete, 3, 3)

                tabIndex = SetTabIndex(m_buttonChange, tabIndex)
                tabIndex = SetTabIndex(m_buttonDelete, tabIndex)
        End Select

        ' Take uses column 3 in SelectReminder mode, the column Delete uses in the other mode.
        Select Case m_showType
            Case FrmEmailReminderOverviewShowType.SelectReminder
                m_buttonOk = New DRARODORDevExButton(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_ButtonTake), m_fontSettings)
                m_buttonOk.Padding = New Padding(0)
                m_buttonOk.Margin = New Padding(0)
                m_tlpButtons.Controls.Add(m_buttonOk, 3, 3)
                tabIndex = SetTabIndex(m_buttonOk, tabIndex)
            Case FrmEmailReminderOverviewShowType.OverviewAndChange
        End Select

        ' Cancel exists in both modes; its text, set below, is the cancel text when selecting and
        ' the end text in overview mode.
        m_buttonCancel = New DRARODORDevExButton("", m_fontSettings)
        m_buttonCancel.Padding = New Padding(0)
        m_buttonCancel.Margin = New Padding(0)
        m_tlpButtons.Controls.Add(m_buttonCancel, 5, 3)
        tabIndex = SetTabIndex(m_buttonCancel, tabIndex)

        Select Case m_showType
            Case FrmEmailReminderOverviewShowType.SelectReminder
                m_buttonCancel.Text = m_languageHelper.GetResource(EmailReminderLanguageResource.CmdCancel)
            Case FrmEmailReminderOverviewShowType.OverviewAndChange
                m_buttonCancel.Text = m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_ButtonEnd)
        End Select

#End Region

        ' Worker and timer are created last; no job runs until a Start* method calls
        ' RunWorkerAsync.
        m_bgw = New System.ComponentModel.BackgroundWorker
        m_bgw.WorkerSupportsCancellation = True
        m_activeWorkerJob = WorkerJobs.wjNothing

        ' Starts disabled with a 1000 ms interval; once enabled, it triggers a single reload after
        ' a second.
        m_timerShowResult = New System.Windows.Forms.Timer
        m_timerShowResult.Enabled = False
        m_timerShowResult.Interval = 1000
    End Sub


    ''' <summary>
    ''' Assigns the index and returns the next one, so chained calls number the controls 1, 2, 3 in
    ''' call order.
    ''' </summary>
    Private Function SetTabIndex(controlSet As Control, tabIndexSet As Long) As Long
        controlSet.TabIndex = tabIndexSet
        Return tabIndexSet + 1
    End Function

    ''' <summary>
    ''' Order matters. DoScaling builds the row styles that ShowOverview indexes and restores the
    ''' saved layout. The filters are then filled before ShowReminders reads their check marks, and
    ''' ShowOverview finally hides the progress and result rows.
    ''' </summary>
    Private Sub FrmEmailReminderOverview_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim scaleFactor As Double

        ' The DPI factor comes from a label's ScaleDpiWidth. The attachment count gets smaller
        ' fonts at higher factors: 9 pt up to 1.0, 7.5 pt up to 1.3, 6 pt up to 1.5, 4 pt above; a
        ' factor of 1.25 gives 7.5 pt.
        scaleFactor = m_lblFilterTypeHeader.ScaleDpiWidth
        m_scaleFactor = scaleFactor

        If scaleFactor <= 1 Then
            m_fontAttachmentsCount = New Font(Me.Font.FontFamily, 9.0!, FontStyle.Bold)
        ElseIf scaleFactor <= 1.3 Then
            m_fontAttachmentsCount = New Font(Me.Font.FontFamily, 7.5!, FontStyle.Bold)
        ElseIf scaleFactor <= 1.5 Then
            m_fontAttachmentsCount = New Font(Me.Font.FontFamily, 6.0!, FontStyle.Bold)
        Else
            m_fontAttachmentsCount = New Font(Me.Font.FontFamily, 4.0!, FontStyle.Bold)
        End If

        DoScaling(scaleFactor)

        ShowFilters()
        ShowReminders()
        ShowOverview()
        m_lbFilterType.Select()
    End Sub

    ''' <summary>
    ''' Layout is stored only when the close was not cancelled; WriteWindowSizeAndPos fills the
    ''' settings and SaveSettings then persists them, in that order.
    ''' </summary>
    Private Sub FrmEmailReminderOverview_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If e.Cancel = False Then
            WriteWindowSizeAndPos()
            SaveSettings()
        End If
    End Sub

    ''' <summary>
    ''' Any check change rebuilds the overview from m_reminders with the current filters and sort,
    ''' then gives focus back to the list that changed.
    ''' </summary>
    Private Sub m_lbFilterType_ItemCheck(sender As Object, e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs) Handles m_lbFilterType.ItemCheck
        ShowReminders()
        m_lbFilterType.Select()
    End Sub

    Private Sub m_lbFilterSender_ItemCheck(sender As Object, e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs) Handles m_lbFilterSender.ItemCheck
        ShowReminders()
        m_lbFilterSender.Select()
    End Sub

    ''' <summary>
    ''' A new sort key or direction re-sorts m_reminders in place and rebuilds the overview.
    ''' </summary>
    Private Sub m_cbFilerSortBy_SelectedValueChanged(sender As Object, e As EventArgs) Handles m_cbFilerSortBy.SelectedValueChanged
        ShowReminders()
        m_cbFilerSortBy.Select()
    End Sub

    Private Sub m_cbFilerSortDirection_SelectedValueChanged(sender As Object, e As EventArgs) Handles m_cbFilerSortDirection.SelectedValueChanged
        ShowReminders()
        m_cbFilerSortDirection.Select()
    End Sub

    ''' <summary>
    ''' Fills one overview item from its EmailReminder, which ShowReminders added as the item value.
    ''' Other values are left as they are, and any exception inside the Try ends the filling
    ''' silently, keeping the elements set before it.
    ''' </summary>
    Private Sub m_lbOverview_CustomizeItem(sender As Object, e As CustomizeTemplatedItemEventArgs) Handles m_lbOverview.CustomizeItem
        Dim emailReminder As EmailReminder
        Dim image As Bitmap
        Dim graphic As Graphics
        Dim brush As SolidBrush
        Dim timeSpan As TimeSpan
        Dim daysOffsetText As String

        If e.DataItem Is Nothing Then
            Exit Sub
        End If
        emailReminder = TryCast(e.Value, EmailReminder)
        If emailReminder Is Nothing Then
            Exit Sub
        End If

        Try
            ' Draws on a new Bitmap built from the shared circle, so the badge never lands on the
            ' image kept in m_initialsBackgrouds.
            image = New Bitmap(m_initialsBackgrouds(emailReminder.ColorId Mod m_initialsBackgrouds.Count))
            graphic = Graphics.FromImage(image)
            ' Attachment badge: a blue 20 px circle at 42,42 in the lower right of the 64 px
            ' image, showing the total file count with the main file included. Two additional
            ' files show "3", eight show "9", and nine or more show ">9", which starts further
            ' left because it is wider.
            If Not emailReminder.Settings.AdditionalFiles Is Nothing Then
                If emailReminder.Settings.AdditionalFiles.Count > 0 Then
                    brush = New SolidBrush(Color.FromArgb(255, 5, 157, 221))
                    graphic.FillEllipse(brush, 42, 42, 20, 20)
                    Dim textBrush As Brush = New SolidBrush(Color.FromArgb(255, 255, 255, 255))
                    If emailReminder.Settings.AdditionalFiles.Count < 9 Then
                        graphic.DrawString((emailReminder.Settings.AdditionalFiles.Count + 1).ToString, m_fontAttachmentsCount, textBrush, 46, 45)
                    Else
                        graphic.DrawString(">9", m_fontAttachmentsCount, textBrush, 41, 45)
                    End If
                End If
            End If
            e.TemplatedItem.Elements("image").Image = image
            ' The initials are the element's text, drawn in white over the circle image.
            e.TemplatedItem.Elements("image").Text = emailReminder.SenderInitials
            e.TemplatedItem.Elements("image").Appearance.Normal.ForeColor = Color.White
            ' The attachments element gets no text; the count is part of the image.
            e.TemplatedItem.Elements("attachments").Text = ""
            e.TemplatedItem.Elements("type").Text = m_emailReminderSettingsHandling.GetTypeDescription(emailReminder.Settings.ReminderType)
            ' Whole days between the reminder's date and today, with the time of day dropped. The
            ' texts are fixed German words, not language resources: three days past gives Days =
            ' -3 and "vor 3 Tagen", one day ahead gives "Morgen", five ahead "in 5 Tagen".
            timeSpan = emailReminder.Settings.NextReminderDate.ReminderDate.Date.Subtract(Date.Today)
            daysOffsetText = ""
            If timeSpan.Days < -1 Then
                daysOffsetText = String.Format("vor {0} Tagen", timeSpan.Days * -1)
            ElseIf timeSpan.Days = -1 Then
                daysOffsetText = "Gestern"
            ElseIf timeSpan.Days = 0 Then
                daysOffsetText = "Heute"
            ElseIf timeSpan.Days = 1 Then
                daysOffsetText = "Morgen"
            Else
                daysOffsetText = String.Format("in {0} Tagen", timeSpan.Days)
            End If
            e.TemplatedItem.Elements("daysOffset").Text = daysOffsetText
            e.TemplatedItem.Elements("daysOffset").Appearance.Normal.ForeColor = Color.FromArgb(255, 166, 47)
            e.TemplatedItem.Elements("subject").Text = emailReminder.Settings.EmailSubject
            e.TemplatedItem.Elements("senderHeader").Text = m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverviewItem_SenderHeader)
            e.TemplatedItem.Elements("sender").Text = emailReminder.Settings.SenderEmailAddress
            e.TemplatedItem.Elements("recipientHeader").Text = m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverviewItem_RecipientHeader)
            e.TemplatedItem.Elements("recipient").Text = emailReminder.Settings.RecipientEmailAddress
            e.TemplatedItem.Elements("nextDateHeader").Text = m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverviewItem_NextReminderDateHeader)
            ' Repeating reminders append the bracketed repeat type to the full date and time of
            ' pattern "f"; reminders without repeat settings show the date alone.
            If Not emailReminder.Settings.ReminderRepeatSettings Is Nothing Then
                e.TemplatedItem.Elements("nextDate").Text = String.Format("{0:f} {1}", emailReminder.Settings.NextReminderDate.ReminderDate, m_emailReminderSettingsHandling.GetRepeatTypeInfoWithBrackets(emailReminder.Settings.ReminderRepeatSettings.RepeatType))
            Else
                e.TemplatedItem.Elements("nextDate").Text = String.Format("{0:f}", emailReminder.Settings.NextReminderDate.ReminderDate)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clearing the stored path and file data first keeps Navigating and double-click from reaching
    ''' a file of a reminder no longer selected. Setting DocumentText to an empty string loads
    ''' about:blank, which Navigating allows.
    ''' </summary>
    Private Sub m_lbOverview_SelectedValueChanged(sender As Object, e As EventArgs) Handles m_lbOverview.SelectedValueChanged
        Dim emailReminder As EmailReminder

        m_lastViewHtmlFilePathN = ""
        m_lastPreviewEmailReminderFileDataN = Nothing
        m_browserPreview.DocumentText = ""
        If m_textPreview IsNot Nothing Then m_textPreview.Text = ""
        m_lbPreview.Items.Clear()
        If Me.m_lbOverview.SelectedItem Is Nothing Then
            Exit Sub
        End If
        If m_lbOverview.SelectedItem.Value Is Nothing Then
            Exit Sub
        End If
        emailReminder = TryCast(m_lbOverview.SelectedItem.Value, EmailReminder)
        If emailReminder Is Nothing Then
            Exit Sub
        End If
        ShowReminderDetails(emailReminder)
    End Sub

    ''' <summary>
    ''' In SelectReminder mode a double-click takes the selected reminder and closes the form; in
    ''' OverviewAndChange mode it opens the editor. Enter in the key handler below does the same.
    ''' </summary>
    Private Sub m_lbOverview_DoubleClick(sender As Object, e As EventArgs) Handles m_lbOverview.DoubleClick
        Dim emailReminder As EmailReminder

        Select Case m_showType
            Case FrmEmailReminderOverviewShowType.SelectReminder
                If Me.m_lbOverview.SelectedItem Is Nothing Then
                    Exit Sub
                End If
                If m_lbOverview.SelectedItem.Value Is Nothing Then
                    Exit Sub
                End If
                emailReminder = TryCast(m_lbOverview.SelectedItem.Value, EmailReminder)
                If emailReminder Is Nothing Then
                    Exit Sub
                End If
                m_selectedReminder = emailReminder
                m_result = True
                Me.Close()
            Case FrmEmailReminderOverviewShowType.OverviewAndChange
                EditSelectedEmailReminder()
        End Select
    End Sub

    Private Sub m_lbOverview_KeyDown(sender As Object, e As KeyEventArgs) Handles m_lbOverview.KeyDown
        Dim emailReminder As EmailReminder

        ' SuppressKeyPress keeps the handled Enter key from reaching the list box as well.
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            e.Handled = True

            Select Case m_showType
                Case FrmEmailReminderOverviewShowType.SelectReminder
                    If Me.m_lbOverview.SelectedItem Is Nothing Then
                        Exit Sub
                    End If
                    If m_lbOverview.SelectedItem.Value Is Nothing Then
                        Exit Sub
                    End If
                    emailReminder = TryCast(m_lbOverview.SelectedItem.Value, EmailReminder)
                    If emailReminder Is Nothing Then
                        Exit Sub
                    End If
                    m_selectedReminder = emailReminder
                    m_result = True
                    Me.Close()
                Case FrmEmailReminderOverviewShowType.OverviewAndChange
                    EditSelectedEmailReminder()
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Shows the subject derived from the file data. The open-file icon and "..." appear only in
    ''' OverviewAndChange mode, the only mode in which OpenReminderFile acts.
    ''' </summary>
    Private Sub m_lbPreview_CustomizeItem(sender As Object, e As CustomizeTemplatedItemEventArgs) Handles m_lbPreview.CustomizeItem
        Dim emailReminderFileData As EmailReminderFileData

        If e.DataItem Is Nothing Then
            Exit Sub
        End If
        emailReminderFileData = TryCast(e.Value, EmailReminderFileData)
        If emailReminderFileData Is Nothing Then
            Exit Sub
        End If

        Try
            e.TemplatedItem.Elements("subject").Text = m_emailReminderSettingsHandling.GetSubjectFromEmailReminderFileData(emailReminderFileData)
            If Me.m_showType = FrmEmailReminderOverviewShowType.OverviewAndChange Then
                e.TemplatedItem.Elements("openFile").Image = My.Resources.clear_32
                e.TemplatedItem.Elements("openFile").Text = "..."
            Else
                e.TemplatedItem.Elements("openFile").Text = ""
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the double-clicked file through OpenReminderFile, which does nothing outside
    ''' OverviewAndChange mode.
    ''' </summary>
    Private Sub m_lbPreview_DoubleClick(sender As Object, e As EventArgs) Handles m_lbPreview.DoubleClick
        Dim emailReminderFileData As EmailReminderFileData

        If Me.m_lbPreview.SelectedItem Is Nothing Then
            Exit Sub
        End If
        If m_lbPreview.SelectedItem.Value Is Nothing Then
            Exit Sub
        End If
        emailReminderFileData = TryCast(m_lbPreview.SelectedItem.Value, EmailReminderFileData)
        If emailReminderFileData Is Nothing Then
            Exit Sub
        End If

        OpenReminderFile(emailReminderFileData)
    End Sub

    ''' <summary>
    ''' Resets the preview state before showing the new file, so a file without HTML leaves an empty
    ''' preview and nothing to reopen.
    ''' </summary>
    Private Sub m_lbPreview_SelectedValueChanged(sender As Object, e As EventArgs) Handles m_lbPreview.SelectedValueChanged
        Dim emailReminderFileData As EmailReminderFileData

        m_lastViewHtmlFilePathN = ""
        m_lastPreviewEmailReminderFileDataN = Nothing
        m_browserPreview.DocumentText = ""
        If m_textPreview IsNot Nothing Then m_textPreview.Text = ""
        If Me.m_lbPreview.SelectedItem Is Nothing Then
            Exit Sub
        End If
        If m_lbPreview.SelectedItem.Value Is Nothing Then
            Exit Sub
        End If
        emailReminderFileData = TryCast(m_lbPreview.SelectedItem.Value, EmailReminderFileData)
        If emailReminderFileData Is Nothing Then
            Exit Sub
        End If
        ShowReminderPreview(emailReminderFileData)
    End Sub

    ''' <summary>
    ''' Hit test for the open-file icon: X must lie between the item width less 36 and less 8 scaled
    ''' pixels, Y between 4 and 32 scaled pixels into some row. With factor 1 and
    ''' m_lbPreviewItemWidth 406 that is X 370 to 398, and Y 40 to 68 for the second row at itemY
    ''' 36. A hit opens the file of the currently selected item.
    ''' </summary>
    Private Sub m_lbPreview_MouseClick(sender As Object, e As MouseEventArgs) Handles m_lbPreview.MouseClick
        Dim mousePosition As Point
        Dim itemY As Integer
        Dim deltaX As Integer
        Dim deltaY1 As Integer
        Dim deltaY2 As Integer
        Dim deltaY3 As Integer
        Dim emailReminderFileData As EmailReminderFileData

        mousePosition = e.Location
        deltaX = CInt(m_lbPreviewItemWidth - m_scaleFactor * 8)
        deltaY1 = CInt(deltaX - m_scaleFactor * 28)
        deltaY2 = CInt(m_scaleFactor * 4)
        deltaY3 = CInt(deltaY2 + m_scaleFactor * 28)
        For itemY = 0 To m_lbPreview.Height Step m_lbPreview.ItemHeight
            ' Or evaluates both sides; the second bound, ItemCount times ItemHeight, ends the scan
            ' below the last item: with two items of 36 px, itemY 72 gives 76, which stops the
            ' loop.
            If itemY + deltaY2 >= m_lbPreview.Height Or itemY + deltaY2 >= m_lbPreview.ItemCount * m_lbPreview.ItemHeight Then
                Exit For
            End If
            If e.X >= deltaY1 AndAlso e.X <= deltaX AndAlso e.Y >= itemY + deltaY2 AndAlso e.Y <= itemY + deltaY3 Then
                If Me.m_lbPreview.SelectedItem Is Nothing Then
                    Exit Sub
                End If
                If m_lbPreview.SelectedItem.Value Is Nothing Then
                    Exit Sub
                End If
                emailReminderFileData = TryCast(m_lbPreview.SelectedItem.Value, EmailReminderFileData)
                If emailReminderFileData Is Nothing Then
                    Exit Sub
                End If

                OpenReminderFile(emailReminderFileData)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keeps the measured width plus 6 for the hit test in m_lbPreview_MouseClick.
    ''' </summary>
    Private Sub m_lbPreview_MeasureItem(sender As Object, e As System.Windows.Forms.MeasureItemEventArgs) Handles m_lbPreview.MeasureItem
        m_lbPreviewItemWidth = CInt(e.ItemWidth + 6)
    End Sub
    ''' <summary>
    ''' Shared double-click handler of the browser body and the Mono text box; it reopens the file
    ''' whose HTML is shown, so nothing happens before a preview was loaded.
    ''' </summary>
    Private Sub Document_DoubleClick(sender As Object, e As EventArgs)
        If Not m_lastPreviewEmailReminderFileDataN Is Nothing Then
            OpenReminderFile(m_lastPreviewEmailReminderFileDataN)
        End If
    End Sub
    ''' <summary>
    ''' Attached again after each completed document, because every navigation brings a new Body
    ''' element.
    ''' </summary>
    Private Sub m_browserPreview_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles m_browserPreview.DocumentCompleted
        m_browserPreview.Document.Body.AttachEventHandler("ondblclick", AddressOf Document_DoubleClick)
    End Sub

    ''' <summary>
    ''' Lets the browser load only about: pages, such as the about:blank from clearing DocumentText,
    ''' whose URI has no port so Port is -1. It also loads the exact HTML path last stored by
    ''' ShowReminderPreview, compared ignoring case. Links clicked inside a preview and any other
    ''' address are cancelled, and the preview stays.
    ''' </summary>
    Private Sub m_browserPreview_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles m_browserPreview.Navigating
        If e.Url.IsFile = False And e.Url.Port < 0 And e.Url.Scheme.Equals("about", StringComparison.CurrentCultureIgnoreCase) Then
            e.Cancel = False
        ElseIf e.Url.IsFile = True And e.Url.OriginalString.Equals(m_lastViewHtmlFilePathN, StringComparison.CurrentCultureIgnoreCase) Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub m_buttonChange_Click(sender As Object, e As EventArgs) Handles m_buttonChange.Click
        EditSelectedEmailReminder()
    End Sub

    Private Sub m_buttonDelete_Click(sender As Object, e As EventArgs) Handles m_buttonDelete.Click
        DeleteSelectedEmailReminder()
    End Sub

    ''' <summary>
    ''' Exit Select on an empty or foreign selection falls through to the message asking for a
    ''' reminder, while a valid pick closes the form and leaves by Exit Sub first. Outside
    ''' SelectReminder mode the handler ends without a message.
    ''' </summary>
    Private Sub m_buttonOk_Click(sender As Object, e As EventArgs) Handles m_buttonOk.Click
        Dim emailReminder As EmailReminder

        m_result = False
        Select Case m_showType
            Case FrmEmailReminderOverviewShowType.SelectReminder
                If Me.m_lbOverview.SelectedItem Is Nothing Then
                    Exit Select
                End If
                If m_lbOverview.SelectedItem.Value Is Nothing Then
                    Exit Select
                End If
                emailReminder = TryCast(m_lbOverview.SelectedItem.Value, EmailReminder)
                If emailReminder Is Nothing Then
                    Exit Select
                End If
                m_selectedReminder = emailReminder
                m_result = True
                Me.Close()
                Exit Sub
            Case Else
                Exit Sub
        End Select
        Call MsgBox(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_MsgBox_PleaseSelectReminder), MsgBoxStyle.Information, m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))
    End Sub

    ''' <summary>
    ''' Close runs the Closing handler, which stores the layout; Result stays False.
    ''' </summary>
    Private Sub m_buttonCancel_Click(sender As Object, e As EventArgs) Handles m_buttonCancel.Click
        m_result = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread: the job arrives as the RunWorkerAsync argument and is kept in
    ''' m_activeWorkerJob for RunWorkerCompleted. The Do* methods touch only fields, never controls.
    ''' </summary>
    Private Sub m_bgw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles m_bgw.DoWork

        m_activeWorkerJob = e.Argument

        Select Case m_activeWorkerJob
            Case WorkerJobs.wjReadEmailReminderData
                DoReadEmailReminderData()
            Case WorkerJobs.wjSaveEmailReminderData
                DoSaveEmailReminderData()
            Case WorkerJobs.wjDeleteEmailReminderData
                DoDeleteEmailReminderData()
        End Select
    End Sub

    ''' <summary>
    ''' Runs on the UI thread once DoWork ends and calls the End* method of the same job, which may
    ''' show dialogs and rebuild lists.
    ''' </summary>
    Private Sub m_bgw_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_bgw.RunWorkerCompleted
        Select Case m_activeWorkerJob
            Case WorkerJobs.wjReadEmailReminderData
                EndReadEmailReminderData()
            Case WorkerJobs.wjSaveEmailReminderData
                EndSaveEmailReminderData()
            Case WorkerJobs.wjDeleteEmailReminderData
                EndDeleteEmailReminderData()
        End Select
    End Sub

    ''' <summary>
    ''' Disabling first makes the timer fire only once each time it is enabled.
    ''' </summary>
    Private Sub m_timerShowResult_Tick(sender As Object, e As EventArgs) Handles m_timerShowResult.Tick
        m_timerShowResult.Enabled = False
        StartReadEmailReminderData()
    End Sub

#End Region

#Region "private methods"
    ''' <summary>
    ''' Multiplies all pixel sizes by the DPI factor sf. The window is capped at 1920 by 1080: sf
    ''' 1.5 gives 2400 by 1350, capped to 1920 by 1080, with a minimum of 1440 by 720.
    ''' LoadWindowSizeAndPos runs after the minimum is set because it checks saved sizes against it.
    ''' Every grid's styles are cleared and rebuilt, and the Show* methods depend on the six main
    ''' rows defined here.
    ''' </summary>
    Private Sub DoScaling(sf As Double)
        Dim width As Integer
        Dim height As Integer

        ' proportionen des Fensters
        width = CInt(1600 * sf)
        width = CInt(Math.Min(1920.0, width))
        height = CInt(900 * sf)
        height = CInt(Math.Min(1080.0, height))
        Me.Width = CInt(width)
        Me.Height = CInt(height)
        Me.MinimumSize = New Size(CInt(960 * sf), CInt(480 * sf))
        Me.StartPosition = FormStartPosition.CenterScreen

        LoadWindowSizeAndPos()

        ' Spalten im gesamten tableLayoutPanel definieren
        m_tlpMain.ColumnStyles.Clear()
        ' Eight scaled pixels of margin on the left and right; the middle column takes the rest.
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(8 * sf)))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(8 * sf)))

        ' Zeilen im gesamten tabelLayoutPanel definieren
        m_tlpMain.RowStyles.Clear()
        ' Rows: 0 top margin, 1 overview at 100 percent, 2 progress and 3 result at 0 percent
        ' until switched, 4 spacer, 5 button bar of 38 scaled pixels.
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(16 * sf)))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 0))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 0))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(16 * sf)))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(38 * sf)))

        ' Spalten für das Tablelayoutpanel des Filters festlegen
        m_tlpFilter.ColumnStyles.Clear()
        m_tlpFilter.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(8 * sf)))  'Links
        m_tlpFilter.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))            'Mitte
        m_tlpFilter.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(8 * sf)))  'Rechts
        ' Zeilen im Tablelayoutpanel des Filters festlegen
        m_tlpFilter.RowStyles.Clear()
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(8 * sf)))    ' oberer abstand
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(22 * sf)))   ' Typ: (Überschrift)
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(4 * sf)))    ' Abstand Überschrift zu checkedListbox
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(64 * sf)))   ' Typ Auswahl (checkedListbox)
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(16 * sf)))   ' abstand typfeld / senderfeld
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(22 * sf)))   ' Überschrift Sender
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(4 * sf)))    ' Abstand Überschrift zu checkedListbox
        ' Only the sender list stretches; every other filter row has a fixed scaled height.
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Percent, 100))              ' Absender Auswahl (checked ListBox)
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(16 * sf)))   ' Abstand Typfeld/Datum
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(22 * sf)))   ' Überschrift Sortierung nach
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(4 * sf)))    ' Abstand Überschrift zur Combobox
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(22 * sf)))   ' combobox Sortierung nach Datum
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(16 * sf)))   ' Abstand Datum/Typ
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(22 * sf)))   ' Overschrift Sortierreihenfolge
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(4 * sf)))    ' Abstand Überschrift zur Combobox
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(22 * sf)))   ' combobox Sortierreihenfolge
        m_tlpFilter.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(8 * sf)))    ' unterer Abstand

        ' Spalten für das Tablelayoutpanel der Übersicht festlegen
        m_tlpOverview.ColumnStyles.Clear()
        m_tlpOverview.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(0 * sf)))   ' links
        m_tlpOverview.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))            ' Mitte
        m_tlpOverview.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(0 * sf)))  ' Rechts
        ' Zeilen im Tablelayoutpanel der Übersicht definieren
        m_tlpOverview.RowStyles.Clear()
        m_tlpOverview.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(0 * sf)))   ' oberer abstand
        m_tlpOverview.RowStyles.Add(New RowStyle(SizeType.Percent, 100))            ' Mitte
        m_tlpOverview.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(0 * sf)))  ' unterer abstand
        ' Scaled item height, e.g. 130 at a factor of 1.25.
        m_lbOverview.ItemHeight = CInt(104 * sf)

        ' Spalten für das Tablelayoutpanel der Vorschau festlegen
        m_tlpPreview.ColumnStyles.Clear()
        m_tlpPreview.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(0 * sf)))    ' links
        m_tlpPreview.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))             ' Mitte
        m_tlpPreview.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(0 * sf)))   ' Rechts
        ' Zeilen im Tablelayoutpanel der Vorschau definieren
        m_tlpPreview.RowStyles.Clear()
        m_tlpPreview.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(0 * sf)))      ' oberer abstand
        ' File list of fixed height (110 scaled px) above the browser, which takes the remaining
        ' height.
        m_tlpPreview.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(110 * sf)))    ' Detailbereich
        m_tlpPreview.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(0 * sf)))     ' Abstand Detail/Browser
        m_tlpPreview.RowStyles.Add(New RowStyle(SizeType.Percent, 100))               ' Browser
        m_tlpPreview.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(0 * sf)))    ' unterer abstand
        m_lbPreview.ItemHeight = CInt(36 * sf)

        ' Spalten im Tablelayoutpanel der Ausführungsanzeige festlegen
        m_tlpProgress.ColumnStyles.Clear()
        ' Centres the progress panel: equal percent columns and rows around a 360 by 40 scaled
        ' cell.
        m_tlpProgress.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))                  'links
        m_tlpProgress.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(360 * sf)))     'Mitte
        m_tlpProgress.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))                  'rechts
        ' Zeilen im Tablelayoutpanel der Ausführungsanzeige definieren
        m_tlpProgress.RowStyles.Clear()
        m_tlpProgress.RowStyles.Add(New RowStyle(SizeType.Percent, 50))                        'oben
        m_tlpProgress.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(40 * sf)))            'Mitte
        m_tlpProgress.RowStyles.Add(New RowStyle(SizeType.Percent, 50))                        'unten

        ' Spalten im Tablelayout der Ergebnis-Anzege festlegen
        m_tlpResult.ColumnStyles.Clear()
        ' Centres the result label in a 640 by 40 scaled cell.
        m_tlpResult.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))                  'links
        m_tlpResult.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(640 * sf)))     'Mitte
        m_tlpResult.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))                  'rechts
        ' Zeilen im Tablelayoutpanel der Ergebnis-Anzeige definieren
        m_tlpResult.RowStyles.Clear()
        m_tlpResult.RowStyles.Add(New RowStyle(SizeType.Percent, 50))                        'oben
        m_tlpResult.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(40 * sf)))            'Mitte
        m_tlpResult.RowStyles.Add(New RowStyle(SizeType.Percent, 50))                        'unten

        ' Spalten im Tablelayoutpanel der Buttonleiste festlegen
        m_tlpButtons.ColumnStyles.Clear()
        ' The placeholder column pushes the three 96 px button columns to the right; the last
        ' column has width 0.
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))                  'Platzhalter
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(96 * sf)))       'Spalte 1
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(8 * sf)))       'Abstand 1/2
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(96 * sf)))       'Spalte 2
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(8 * sf)))       'Abstand 2/3
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(96 * sf)))      'Spalte 3
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(0 * sf)))       'Abstand für eine standardbreite Scrollbar
        ' Zeilen im Tablelayoutpanel der Buttonleiste festlegen
        m_tlpButtons.RowStyles.Clear()
        ' Buttons sit in row 3, 22 scaled pixels high; rows 0 to 2 have no height and row 4 takes
        ' the rest.
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(0 * sf)))      ' border oben
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(0 * sf)))
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(0 * sf)))
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(22 * sf)))      ' Abstand Listbox zu dieser Zeile
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Percent, 100))                 ' Buttonleiste
    End Sub

    ''' <summary>
    ''' Template column with a fixed pixel width or a star share (Star 1 takes the free width), plus
    ''' inner padding left and right.
    ''' </summary>
    Private Function CreateListboxTemplateColumnDefinition(lengthTypeSet As TableDefinitionLengthType, lengthSet As Integer, paddinglLeftSet As Integer, paddingRightSet As Integer) As TableColumnDefinition
        Dim columnDefinition As New TableColumnDefinition
        columnDefinition.Length.Type = lengthTypeSet
        columnDefinition.Length.Value = lengthSet
        columnDefinition.PaddingLeft = paddinglLeftSet
        columnDefinition.PaddingRight = paddingRightSet
        Return columnDefinition
    End Function

    ''' <summary>
    ''' Template row with fixed pixel height or a star share, plus padding above and below.
    ''' </summary>
    Private Function CreateListboxTemplateRowDefinition(lengthTypeSet As TableDefinitionLengthType, lengthSet As Integer, paddingTopSet As Integer, paddingBottomSet As Integer) As TableRowDefinition
        Dim rowDefinition As New TableRowDefinition
        rowDefinition.Length.Type = lengthTypeSet
        rowDefinition.Length.Value = lengthSet
        rowDefinition.PaddingTop = paddingTopSet
        rowDefinition.PaddingBottom = paddingBottomSet
        Return rowDefinition
    End Function

    ''' <summary>
    ''' Text element bound to a template cell. The name goes into FieldName and must equal the key
    ''' the CustomizeItem handlers use; a Nothing font keeps the default appearance, otherwise
    ''' UseFont makes the given font apply.
    ''' </summary>
    Private Function CreateListboxTemplateElementText(nameSet As String, fontSet As Font, textAlignmentSet As TileItemContentAlignment, columnIndexSet As Integer, rowIndexSet As Integer) As TemplatedItemElement
        Dim elementDefinition As New TemplatedItemElement

        elementDefinition.FieldName = nameSet
        If Not fontSet Is Nothing Then
            elementDefinition.Appearance.Normal.Font = fontSet
            elementDefinition.Appearance.Normal.Options.UseFont = True
        End If
        elementDefinition.TextAlignment = textAlignmentSet

        elementDefinition.ColumnIndex = columnIndexSet
        elementDefinition.RowIndex = rowIndexSet

        Return elementDefinition
    End Function

    ''' <summary>
    ''' Image element built like the text element, plus image alignment, scale mode and a coloured
    ''' border; its text starts empty and CustomizeItem fills image and text.
    ''' </summary>
    Private Function CreateListboxTemplateElementImage(nameSet As String, imageAlignmentSet As TileItemContentAlignment, imageScaleModeSet As TileItemImageScaleMode, imageBorderSet As TileItemElementImageBorderMode, imageBorderColorSet As Color, fontSet As Font, textAlignmentSet As TileItemContentAlignment, columnIndexSet As Integer, rowIndexSet As Integer) As TemplatedItemElement
        Dim elementDefinition As New TemplatedItemElement

        elementDefinition.FieldName = nameSet
        elementDefinition.Text = ""

        elementDefinition.ImageOptions.ImageAlignment = imageAlignmentSet
        elementDefinition.ImageOptions.ImageScaleMode = imageScaleModeSet
        elementDefinition.ImageBorder = imageBorderSet
        elementDefinition.ImageBorderColor = imageBorderColorSet

        If Not fontSet Is Nothing Then
            elementDefinition.Appearance.Normal.Font = fontSet
            elementDefinition.Appearance.Normal.Options.UseFont = True
        End If
        elementDefinition.TextAlignment = textAlignmentSet

        elementDefinition.ColumnIndex = columnIndexSet
        elementDefinition.RowIndex = rowIndexSet

        Return elementDefinition
    End Function

    ''' <summary>
    ''' Lets the cell at columnIndexSet, rowIndexSet cover columnSpanSet columns and rowSpanSet
    ''' rows.
    ''' </summary>
    Private Function CreateListboxTemplateTableSpan(columnIndexSet As Integer, rowIndexSet As Integer, columnSpanSet As Integer, rowSpanSet As Integer) As TableSpan
        Dim tableSpan As New TableSpan

        tableSpan.ColumnIndex = columnIndexSet
        tableSpan.RowIndex = rowIndexSet
        tableSpan.ColumnSpan = columnSpanSet
        tableSpan.RowSpan = rowSpanSet

        Return tableSpan
    End Function

    ''' <summary>
    ''' Rebuilds the sender filter: an "all" entry without addresses (unchecked), an "own" entry
    ''' with every user address (checked), one entry per user address and one per further sender in
    ''' m_reminders. Addresses are compared lowercased, so a sender differing from a user address
    ''' only in case adds no entry. Each rebuild resets the check marks to "own" alone.
    ''' </summary>
    Private Sub ShowFilters()
        Dim emailAddresses As List(Of String)

        ' The filter split is hidden while the items change and shown again at the end.
        m_scFilterMain.Visible = False
        m_lbFilterSender.Items.Clear()
        m_lbFilterSender.AddItem(New SenderItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterSenderAll)), False)
        m_lbFilterSender.AddItem(New SenderItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_FilterSenderOwn), m_userEmailAddresses), True)
        emailAddresses = New List(Of String)
        For Each emailAddress As String In m_userEmailAddresses
            m_lbFilterSender.AddItem(New SenderItem(emailAddress, emailAddress), False)
            emailAddresses.Add(emailAddress.ToLower)
        Next
        For Each emailReminder As EmailReminder In m_reminders
            If emailAddresses.Contains(emailReminder.Settings.SenderEmailAddress.ToLower) = False Then
                m_lbFilterSender.AddItem(New SenderItem(emailReminder.Settings.SenderEmailAddress, emailReminder.Settings.SenderEmailAddress), False)
                emailAddresses.Add(emailReminder.Settings.SenderEmailAddress.ToLower)
            End If
        Next
        m_scFilterMain.Visible = True
    End Sub

    ''' <summary>
    ''' Sorts the full list first, then adds each reminder whose type is checked and whose sender is
    ''' among the checked addresses, or any sender when "all" is checked. With no type or no sender
    ''' checked the overview stays empty. With Reminder checked, Task unchecked and "own" checked,
    ''' only reminders of type Reminder sent from a user address appear.
    ''' </summary>
    Private Sub ShowReminders()
        Dim remindersSorted As List(Of EmailReminder)
        Dim emailReminderTypes As List(Of EmailReminderType)
        Dim senderEmailAddresses As List(Of String)
        Dim sendersAll As Boolean

        remindersSorted = SortReminders(m_reminders)

        m_scFilterMain.Visible = False
        m_lbOverview.Items.Clear()

        emailReminderTypes = New List(Of EmailReminderType)
        For Each item In m_lbFilterType.CheckedItems
            Dim typeItem As TypeItem = TryCast(item.Value, TypeItem)
            If typeItem IsNot Nothing Then
                emailReminderTypes.Add(typeItem.Type)
            End If
        Next
        sendersAll = False
        senderEmailAddresses = New List(Of String)
        For Each item In m_lbFilterSender.CheckedItems
            Dim senderItem As SenderItem = TryCast(item.Value, SenderItem)
            If senderItem IsNot Nothing Then
                ' Nothing marks the "all" entry; the scan stops there since every sender then
                ' passes.
                If senderItem.EmailAddresses Is Nothing Then
                    sendersAll = True
                    Exit For
                End If
                For Each emailAddress As String In senderItem.EmailAddresses
                    ' Addresses from overlapping entries, such as "own" and a single user address,
                    ' are kept once, lowercased for the comparison below.
                    If senderEmailAddresses.Contains(emailAddress.ToLower) = False Then
                        senderEmailAddresses.Add(emailAddress.ToLower)
                    End If
                Next
            End If
        Next
        For Each emailReminder As EmailReminder In remindersSorted
            If emailReminderTypes.Contains(emailReminder.Settings.ReminderType) Then
                If sendersAll = True OrElse senderEmailAddresses.Contains(emailReminder.Settings.SenderEmailAddress.ToLower) Then
                    m_lbOverview.Items.Add(emailReminder)
                End If
            End If
        Next
        m_scFilterMain.Visible = True
    End Sub

    ''' <summary>
    ''' Sorts the given list in place with List.Sort and returns the same list, so m_reminders
    ''' itself is reordered. If either combo box has no selected item the order stays unchanged.
    ''' Dates compare chronologically, senders by String.CompareTo with the current culture;
    ''' List.Sort is not stable, so entries with equal keys may swap.
    ''' </summary>
    Private Function SortReminders(remindersToSort As List(Of EmailReminder)) As List(Of EmailReminder)
        Dim sortBy As SortByItem
        Dim sortDirection As SortDirectionItem

        SortReminders = remindersToSort
        sortBy = TryCast(m_cbFilerSortBy.SelectedItem, SortByItem)
        sortDirection = TryCast(m_cbFilerSortDirection.SelectedItem, SortDirectionItem)
        If Not sortBy Is Nothing AndAlso Not sortDirection Is Nothing Then
            Select Case sortBy.Type
                Case SortByType.NextReminderDate
                    Select Case sortDirection.Type
                        Case SortDirectionType.Ascending
                            SortReminders.Sort(Function(x, y) x.Settings.NextReminderDate.ReminderDate.CompareTo(y.Settings.NextReminderDate.ReminderDate))
                        Case SortDirectionType.Descending
                            SortReminders.Sort(Function(x, y) y.Settings.NextReminderDate.ReminderDate.CompareTo(x.Settings.NextReminderDate.ReminderDate))
                    End Select
                Case SortByType.CreationDate
                    Select Case sortDirection.Type
                        Case SortDirectionType.Ascending
                            SortReminders.Sort(Function(x, y) x.Settings.DateCreated.CompareTo(y.Settings.DateCreated))
                        Case SortDirectionType.Descending
                            SortReminders.Sort(Function(x, y) y.Settings.DateCreated.CompareTo(x.Settings.DateCreated))
                    End Select
                Case SortByType.Sender
                    Select Case sortDirection.Type
                        Case SortDirectionType.Ascending
                            SortReminders.Sort(Function(x, y) x.Settings.SenderEmailAddress.CompareTo(y.Settings.SenderEmailAddress))
                        Case SortDirectionType.Descending
                            SortReminders.Sort(Function(x, y) y.Settings.SenderEmailAddress.CompareTo(x.Settings.SenderEmailAddress))
                    End Select
            End Select
        End If
    End Function

    ''' <summary>
    ''' Remembers the reminder for later path lookups and lists its main file first, then every
    ''' additional file; Nothing leaves the preview as it was.
    ''' </summary>
    Private Sub ShowReminderDetails(item As EmailReminder)
        If item Is Nothing Then
            Exit Sub
        End If

        m_lbPreview.Visible = True
        m_lbPreview.Items.Clear()

        m_lastSelectedEmailReminder = item

        m_lbPreview.Items.Add(item.Settings.MainFileData)
        If item.Settings.AdditionalFiles IsNot Nothing Then
            For Each emailReminderFileData In item.Settings.AdditionalFiles
                m_lbPreview.Items.Add(emailReminderFileData)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Asks the handling class for the HTML path of this file. Only when the path is not blank and
    ''' the file exists are data and path stored, the browser navigated and, on Mono, the text box
    ''' filled; exceptions end the method without a message.
    ''' </summary>
    Private Sub ShowReminderPreview(item As EmailReminderFileData)
        Try
            Dim viewHtmlFilePath As String

            If item Is Nothing Then
                Exit Sub
            End If

            viewHtmlFilePath = m_emailReminderSettingsHandling.GetHtmlFilePath(m_lastSelectedEmailReminder, item)
            If String.IsNullOrWhiteSpace(viewHtmlFilePath) = False AndAlso File.Exists(viewHtmlFilePath) Then
                ' The path must be stored before Navigate, because m_browserPreview_Navigating
                ' compares each request against it.
                m_lastPreviewEmailReminderFileDataN = item
                m_lastViewHtmlFilePathN = viewHtmlFilePath
                m_browserPreview.Navigate(viewHtmlFilePath)
                If m_textPreview IsNot Nothing Then m_textPreview.Text = GetPreviewText(viewHtmlFilePath)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Text of the HTML file for the text box preview (Mono): without head, tags and entities.
    ''' </summary>
    Private Function GetPreviewText(htmlFilePathSet As String) As String
        ' Removes head, style and script elements with their content; the backreference makes the
        ' closing tag match the opening name, and (?is) ignores case and lets the dot span lines.
        Dim html As String = System.Text.RegularExpressions.Regex.Replace(File.ReadAllText(htmlFilePathSet), "(?is)<(head|style|script)[^>]*>.*?</\1>", "")
        ' Line breaks, ends of paragraphs and divs, and rules become CRLF before every other tag
        ' is dropped.
        html = System.Text.RegularExpressions.Regex.Replace(html, "(?i)<br[^>]*>|</p>|</div>|<hr[^>]*>", vbCrLf)
        ' Example: "<head><title>T</title></head><p>A&amp;B</p>" becomes "<p>A&amp;B" plus CRLF,
        ' then "A&amp;B" plus CRLF, then "A&B" plus CRLF after decoding.
        Return Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Replace(html, "<[^>]+>", ""))
    End Function

    ''' <summary>
    ''' Opens a stored file only in OverviewAndChange mode with a reminder selected; the path comes
    ''' from GetFileDataFilePath and goes to Process.Start only if that file exists.
    ''' </summary>
    Private Sub OpenReminderFile(item As EmailReminderFileData)
        If Me.m_showType = FrmEmailReminderOverviewShowType.OverviewAndChange And Not Me.m_lastSelectedEmailReminder Is Nothing Then
            If Not item Is Nothing Then
                Dim filePath = m_emailReminderSettingsHandling.GetFileDataFilePath(m_lastSelectedEmailReminder, item)
                If IO.File.Exists(filePath) Then
                    Diagnostics.Process.Start(filePath)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Restores what WriteWindowSizeAndPos stored, but only once its version marker is at least 1,
    ''' so a first start keeps the scaled defaults. The saved location is used only if
    ''' CheckIfOneTopCornerOfWindowIsVisible accepts the saved rectangle, else the form centres; a
    ''' minimized state is not restored.
    ''' </summary>
    Private Sub LoadWindowSizeAndPos()
        Dim state As FormWindowState
        Dim location As Point
        Dim searchRange As Rectangle
        Dim size As Size
        Dim settingsVersion As Integer

        If My.MySettings.Default.FrmEmailReminderOverviewSettingsVersion >= 1 Then
            location = My.MySettings.Default.FrmEmailReminderOverviewLocation
            size = My.MySettings.Default.FrmEmailReminderOverviewSize
            state = My.MySettings.Default.FrmEmailReminderOverviewWindowState
            settingsVersion = My.MySettings.Default.FrmEmailReminderOverviewSettingsVersion

            ' A saved size below MinimumSize in either direction is replaced by the current size:
            ' 800 by 400 against a minimum of 960 by 480 keeps the size DoScaling set.
            If size.Width < Me.MinimumSize.Width Or size.Height < Me.MinimumSize.Height Then
                size.Width = Me.Width
                size.Height = Me.Height
            End If
            Me.Size = size

            searchRange = New Rectangle(location, size)
            If CheckIfOneTopCornerOfWindowIsVisible(searchRange) Then
                Me.StartPosition = FormStartPosition.Manual
                Me.Location = location
            Else
                Me.StartPosition = FormStartPosition.CenterScreen
            End If

            If state <> FormWindowState.Minimized Then
                Me.WindowState = state
            End If

            ' SplitterDistance is the width of Panel1, the fixed panel in both splits; a stored
            ' width below the panel's minimum is ignored.
            If My.MySettings.Default.FrmEmailReminderOverviewPreviewWidth >= m_scOverviwPreview.Panel1MinSize Then
                m_scOverviwPreview.SplitterDistance = My.MySettings.Default.FrmEmailReminderOverviewPreviewWidth
            End If

            If My.MySettings.Default.FrmEmailReminderOverviewFilterWidth >= m_scFilterMain.Panel1MinSize Then
                m_scFilterMain.SplitterDistance = My.MySettings.Default.FrmEmailReminderOverviewFilterWidth
            End If

        End If
    End Sub

    ''' <summary>
    ''' A minimized window keeps the values from the last save. Setting the version marker to 1
    ''' makes LoadWindowSizeAndPos read them next time; they reach disk only through SaveSettings.
    ''' </summary>
    Private Sub WriteWindowSizeAndPos()
        If Me.WindowState = FormWindowState.Minimized Then
            Exit Sub
        End If
        My.MySettings.Default.FrmEmailReminderOverviewWindowState = Me.WindowState
        My.MySettings.Default.FrmEmailReminderOverviewLocation = Me.Location
        My.MySettings.Default.FrmEmailReminderOverviewSize = Me.Size
        My.MySettings.Default.FrmEmailReminderOverviewFilterWidth = m_scFilterMain.SplitterDistance
        My.MySettings.Default.FrmEmailReminderOverviewPreviewWidth = m_scOverviwPreview.SplitterDistance
        My.MySettings.Default.FrmEmailReminderOverviewSettingsVersion = 1
    End Sub

    Private Sub SaveSettings()
        My.MySettings.Default.Save()
    End Sub

    ''' <summary>
    ''' Opens the settings dialog for the selected reminder; when ResultValue is Nothing nothing
    ''' changes. Otherwise the chosen fields are copied into the reminder and it is saved in the
    ''' background, followed by a reload.
    ''' </summary>
    Private Sub EditSelectedEmailReminder()
        Dim emailReminder As EmailReminder
        Dim settingsForm As FrmEmailReminderSettings

        If Me.m_lbOverview.SelectedItem Is Nothing Then
            Exit Sub
        End If
        If m_lbOverview.SelectedItem.Value Is Nothing Then
            Exit Sub
        End If
        emailReminder = TryCast(m_lbOverview.SelectedItem.Value, EmailReminder)
        If emailReminder Is Nothing Then
            Exit Sub
        End If

        settingsForm = New FrmEmailReminderSettings(emailReminder, m_emailReminderSettingsHandling, m_loggingHelper, m_languageHelper, m_userEmailAddresses, m_lastRecipientAddresses)
        settingsForm.ShowDialog()
        If settingsForm.ResultValue Is Nothing Then
            Exit Sub
        End If

        ' m_dataToSave refers to the listed reminder itself, so the copied values are in
        ' m_reminders before the save finishes.
        m_dataToSave = emailReminder
        m_dataToSave.Settings.ReminderType = settingsForm.ResultValue.ReminderType
        m_dataToSave.Settings.FirstReminderDate = settingsForm.ResultValue.FirstReminderDate
        m_dataToSave.Settings.NextReminderDate = settingsForm.ResultValue.NextReminderDate
        m_dataToSave.Settings.RecipientEmailAddress = settingsForm.ResultValue.RecipientEmailAddress
        m_dataToSave.Settings.Remarks = settingsForm.ResultValue.Remarks
        m_dataToSave.Settings.ReminderRepeatSettings = settingsForm.ResultValue.ReminderRepeatSettings
        m_dataToSave.Settings.SenderEmailAddress = settingsForm.ResultValue.SenderEmailAddress

        ' A repeating reminder whose next date already lies in the past gets a new next date from
        ' GetNextReminderDate before saving; NoRepeat reminders and those without repeat settings
        ' keep their date.
        If Not m_dataToSave.Settings.ReminderRepeatSettings Is Nothing AndAlso m_dataToSave.Settings.NextReminderDate.ReminderDate < Date.Now _
                AndAlso Not m_dataToSave.Settings.ReminderRepeatSettings.RepeatType = EmailReminderRepeatType.NoRepeat Then
            m_dataToSave.Settings.NextReminderDate.ReminderDate = m_emailReminderSettingsHandling.GetNextReminderDate(m_dataToSave.Settings, True)
        End If

        StartSaveEmailReminderData()
    End Sub

    ''' <summary>
    ''' Deletes only after a Yes answer; any other answer leaves everything unchanged.
    ''' </summary>
    Private Sub DeleteSelectedEmailReminder()
        Dim emailReminder As EmailReminder

        If Me.m_lbOverview.SelectedItem Is Nothing Then
            Exit Sub
        End If
        If m_lbOverview.SelectedItem.Value Is Nothing Then
            Exit Sub
        End If
        emailReminder = TryCast(m_lbOverview.SelectedItem.Value, EmailReminder)
        If emailReminder Is Nothing Then
            Exit Sub
        End If
        If MsgBox(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_MsgBox_AskDeleteSelectedReminder), MsgBoxStyle.Question + MsgBoxStyle.YesNo, m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header)) <> MsgBoxResult.Yes Then
            Exit Sub
        End If

        m_dataToDelete = emailReminder
        StartDeleteEmailReminderData()
    End Sub

#End Region

#Region "private methods to read data"
    ''' <summary>
    ''' Hides the overview, shows the load progress and starts the read on the worker.
    ''' RunWorkerAsync throws while the worker is still busy, so this must follow the end of any
    ''' earlier job.
    ''' </summary>
    Private Sub StartReadEmailReminderData()
        ShowProgress(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_Progress_LoadData_Header), m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_Progress_LoadData_Reminders) + " ...")
        m_bgw.RunWorkerAsync(WorkerJobs.wjReadEmailReminderData)
    End Sub
    ''' <summary>
    ''' Tuple items are the success flag, the error text and the reminders read.
    ''' </summary>
    Private Sub DoReadEmailReminderData()
        Dim result As (Boolean, String, IEnumerable(Of EmailReminder))
        result = m_emailReminderSettingsHandling.ReadAllEmailReminders
        m_dataHandlingResult = result.Item1
        m_dataHandlingErrorText = result.Item2
        ' The whole list is replaced with the result read. Filters and the overview are rebuilt
        ' from it in EndReadEmailReminderData on the UI thread. No list read counts as an empty
        ' one, as in the constructor.
        m_reminders = result.Item3
        If m_reminders Is Nothing Then
            m_reminders = New List(Of EmailReminder)
        End If
    End Sub
    ''' <summary>
    ''' Success without reminders gives an info box, failure shows the error text. In every case
    ''' filters, overview list and overview row are rebuilt from m_reminders, which also resets the
    ''' sender check marks to "own".
    ''' </summary>
    Private Sub EndReadEmailReminderData()
        If m_dataHandlingResult And (m_reminders Is Nothing OrElse m_reminders.Count = 0) Then
            Call MsgBox(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_MsgBox_NoRemindersFound), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))
        ElseIf Not m_dataHandlingResult Then
            Call MsgBox(m_dataHandlingErrorText, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))
        End If
        ShowFilters()
        ShowReminders()
        ShowOverview()
        m_lbOverview.Select()
    End Sub
#End Region
#Region "private methods to save data"
    ''' <summary>
    ''' Same pattern as the read: progress view first, then the save job for m_dataToSave on the
    ''' worker.
    ''' </summary>
    Private Sub StartSaveEmailReminderData()
        ShowProgress(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_Progress_SaveData_Header), m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_Progress_SaveData_SaveReminder) + " ...")
        m_bgw.RunWorkerAsync(WorkerJobs.wjSaveEmailReminderData)
    End Sub
    Private Sub DoSaveEmailReminderData()
        Dim result As (Boolean, String)
        result = m_emailReminderSettingsHandling.SaveEmailReminder(m_dataToSave)
        m_dataHandlingResult = result.Item1
        m_dataHandlingErrorText = result.Item2
    End Sub
    ''' <summary>
    ''' On success the result row is shown and a reload starts at once, whose ShowProgress replaces
    ''' the result row and whose end rebuilds the overview; on failure only the error box appears.
    ''' </summary>
    Private Sub EndSaveEmailReminderData()
        If (m_dataHandlingResult) Then
            ShowResult(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_Progress_LoadData_Reminders))
            StartReadEmailReminderData()
        Else
            Call MsgBox(m_dataHandlingErrorText, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))
        End If
    End Sub
#End Region
#Region "private methods to delete data"
    ''' <summary>
    ''' Progress view first, then the delete job for m_dataToDelete on the worker.
    ''' </summary>
    Private Sub StartDeleteEmailReminderData()
        ShowProgress(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_Progress_DeleteData_Header), m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_Progress_DeleteData_Reminder) + " ...")
        m_bgw.RunWorkerAsync(WorkerJobs.wjDeleteEmailReminderData)
    End Sub
    Private Sub DoDeleteEmailReminderData()
        Dim result As (Boolean, String)
        result = m_emailReminderSettingsHandling.DeleteEmailReminder(m_dataToDelete)
        m_dataHandlingResult = result.Item1
        m_dataHandlingErrorText = result.Item2
    End Sub
    ''' <summary>
    ''' Works like EndSaveEmailReminderData, with the delete result text.
    ''' </summary>
    Private Sub EndDeleteEmailReminderData()
        If (m_dataHandlingResult) Then
            ShowResult(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderOverview_Result_Delete))
            StartReadEmailReminderData()
        Else
            Call MsgBox(m_dataHandlingErrorText, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))
        End If
    End Sub
#End Region
#Region "Main-TableLayoutPanel switching controls in Zeile 2 (Progress)"
    ''' <summary>
    ''' The row heights are percent values: the row shown gets 100 and the others 0, so only one of
    ''' overview, progress and result fills the middle of the form.
    ''' </summary>
    Private Sub ShowProgress(headerTextSet As String, infoTextSet As String)
        m_tlpMain.RowStyles(m_rowIndexOverview).Height = 0
        m_groupControlOverview.Visible = False
        m_tlpMain.RowStyles(m_rowIndexProgress).Height = 100
        m_progressPanelProgress.Visible = True
        m_progressPanelProgress.Caption = headerTextSet
        m_progressPanelProgress.Description = infoTextSet
        m_tlpMain.RowStyles(m_rowIndexResult).Height = 0
        m_labelResult.Visible = False
    End Sub
#End Region

#Region "Main-TableLayoutPanel switching controls in Zeile 2 (Übersicht)"
    ''' <summary>
    ''' Inverse of ShowProgress: overview row at 100 percent, progress and result rows at 0.
    ''' </summary>
    Private Sub ShowOverview()
        m_tlpMain.RowStyles(m_rowIndexOverview).Height = 100
        m_groupControlOverview.Visible = True
        m_tlpMain.RowStyles(m_rowIndexProgress).Height = 0
        m_progressPanelProgress.Visible = False
        m_tlpMain.RowStyles(m_rowIndexResult).Height = 0
        m_labelResult.Visible = False
    End Sub
#End Region

#Region "Main-TableLayoutPanel switching controls in Zeile 3 (Ergebnis)"
    ''' <summary>
    ''' Shows only the result label, with the given text, in the middle of the form.
    ''' </summary>
    Private Sub ShowResult(resultText As String)
        m_tlpMain.RowStyles(m_rowIndexOverview).Height = 0
        m_groupControlOverview.Visible = False
        m_tlpMain.RowStyles(m_rowIndexProgress).Height = 0
        m_progressPanelProgress.Visible = False
        m_tlpMain.RowStyles(m_rowIndexResult).Height = 100
        m_labelResult.Text = resultText
        m_labelResult.Visible = True
    End Sub
#End Region

End Class
