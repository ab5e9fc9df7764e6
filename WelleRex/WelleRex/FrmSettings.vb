' Builds a settings dialog entirely in code, shows the current add-in options and writes them back
' only when the user confirms. The constructor creates a status bar with file and version details,
' then a main grid that holds five option groups and a button row. Load copies values from
' DRARODORGlob.AddInData and DRARODORGlob.EmailReminderSettings into the controls, then calls
' DoScaling to resize every fixed grid row and column by one factor. The OK handler writes the
' control values back, works out the next reminder time and saves the config file before closing,
' while Cancel closes without writing. Reset deletes the config file and quits the host
' application, and a separate button opens FrmArchiveSettings as a modal child.
Imports DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
Imports DRARODOR.UI.WindowsFormsElements

Imports WelleRex.Globals.Constants

Imports DRARODORGlobalsHelper
Imports DevExpress.XtraBars.Ribbon

Namespace WelleRex
''' <summary>
''' Settings dialog built entirely in code. It loads values from DRARODORGlob in Load, and only the
''' OK button writes them back and saves the config file.
''' </summary>
Public Class FrmSettings

  ''' <summary>
  ''' A 10-point regular font built from the form's own font family in the constructor.
  ''' </summary>
  Private m_fontSettings As Font

  Private m_statusBar As RibbonStatusBar

  ''' <summary>
  ''' Five status bar captions: the host executable's name and its version, then the add-in DLL
  ''' path, its version and the local office path, with the last three right-aligned.
  ''' </summary>
  Private m_statusLabelApplicaiton As DevExpress.XtraBars.BarStaticItem
  Private m_statusLabelApplicationVersion As DevExpress.XtraBars.BarStaticItem
  Private m_statusLabelWelleRex As DevExpress.XtraBars.BarStaticItem
  Private m_statusLabelWelleRexVersion As DevExpress.XtraBars.BarStaticItem
  Private m_statusLabelDrarodorOfficePath As DevExpress.XtraBars.BarStaticItem

  ''' <summary>
  ''' The outer grid has 5 columns and 8 rows. Groups sit in the odd cells (1,1), (3,1), (1,3),
  ''' (3,3) and (1,5), and the button row sits in (1,7). The even rows and columns are spacers.
  ''' </summary>
  Private m_tlpMain As DRARODORTableLayoutPanelMain

  Private m_groupControlView As DRARODORDevExGroupControl
  Private m_tlpView As DRARODORTableLayoutPanelSub
  Private m_checkBoxViewActivateDRARODORTabMain As DRARODORDevExCheckBox
  Private m_checkBoxViewActivateDRARODORTabNew As DRARODORDevExCheckBox
  Private m_checkBoxViewActivateDRARODORTabSingle As DRARODORDevExCheckBox

  Private m_groupControlCrm As DRARODORDevExGroupControl
  Private m_tlpCrm As DRARODORTableLayoutPanelSub
  Private m_checkBoxCrmOnEmailOpen As DRARODORDevExCheckBox

  Private m_groupControlArchive As DRARODORDevExGroupControl
  Private m_tlpArchive As DRARODORTableLayoutPanelSub
  Private m_labelArchiveInfo As DRARODORDevExLabelInfo
  Private m_checkBoxArchiveOn As DRARODORDevExCheckBox
  Private m_checkBoxArchiveByApi As DRARODORDevExCheckBox
  ''' <summary>
  ''' Declared WithEvents so the Handles clause on m_buttonArchiveSettings_Click can attach to it.
  ''' The other three buttons are declared the same way for their handlers.
  ''' </summary>
  Private WithEvents m_buttonArchiveSettings As DRARODORDevExButton

  Private m_groupControlResetSettings As DRARODORDevExGroupControl
  Private m_tlpResetSettings As DRARODORTableLayoutPanelSub
  Private m_labelResetSettingsInfo As DRARODORDevExLabelInfo
  Private WithEvents m_buttonResetSettings As DRARODORDevExButton

  Private m_groupControlEMailReminder As DRARODORDevExGroupControl
  Private m_tlpEMailReminder As DRARODORTableLayoutPanelSub
  Private m_checkBoxEMailReminderAutoShowOverview As DRARODORDevExCheckBox
  Private m_labelEMailReminderAutoShowIntervalHeader As DRARODORDevExLabelDataHeader
  Private m_spinEditEMailReminderAutoShowInterval As DRARODORDevExSpinEdit

  Private m_tlpButtons As DRARODORTableLayoutPanelSub
  Private WithEvents m_buttonOk As DRARODORDevExButton
  Private WithEvents m_buttonCancel As DRARODORDevExButton

  ''' <summary>
  ''' Creates and places every control in a fixed order: the status bar first, then the main grid,
  ''' then each group with its own sub-grid. No control values are set here; Load fills them.
  ''' </summary>
  Sub New()
    InitializeComponent()

    ' This sets the skin on the DevExpress default look and feel, which applies across the
    ' process, not just to this form.
    DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(DevExpress.LookAndFeel.SkinStyle.Office2019White)
    Me.BackColor = Color.White
    ' These base pixel sizes are replaced in Load, because DoScaling multiplies 1024 x 656 by the
    ' scale factor and then also sets MinimumSize to the result.
    Me.Width = 1024
    Me.Height = 656
    Me.MinimumSize = New Size(960, 656)
    Me.StartPosition = FormStartPosition.CenterScreen

    m_fontSettings = New Font(Font.FontFamily, 10, FontStyle.Regular)

    Me.Text = DRARODORGlob.GetResourceString("ui.frmSettings.header")

    ' The status bar is linked to a RibbonControl through its Ribbon property. That RibbonControl
    ' is never added to the form's Controls here.
    Dim ribbonCtrl As New DevExpress.XtraBars.Ribbon.RibbonControl
    Me.m_statusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
    Me.m_statusBar.Anchor = AnchorStyles.Left Or AnchorStyles.Right
    Me.m_statusBar.Dock = DockStyle.Bottom
    Me.m_statusBar.ShowSizeGrip = False
    Me.m_statusBar.Ribbon = ribbonCtrl

    Me.m_statusLabelApplicaiton = New DevExpress.XtraBars.BarStaticItem()
    ' Uses only the file name of the running executable, not its full path.
    Me.m_statusLabelApplicaiton.Caption = System.IO.Path.GetFileName(Application.ExecutablePath)
    m_statusBar.ItemLinks.Add(Me.m_statusLabelApplicaiton)
    Me.m_statusLabelApplicationVersion = New DevExpress.XtraBars.BarStaticItem()
    ' The caption is the localized version word, the executable's file version and the
    ' executable's last-write date in short date format.
    Me.m_statusLabelApplicationVersion.Caption = String.Format("{0} {1} - {2}", DRARODORGlob.GetResourceString("ui.frmSettings.version"), DRARODOR.UI.Globals.Globals.GetFileVersionInfo(Application.ExecutablePath).ToString(), IO.File.GetLastWriteTime(Application.ExecutablePath).ToShortDateString())
    m_statusBar.ItemLinks.Add(Me.m_statusLabelApplicationVersion)
    Me.m_statusLabelWelleRex = New DevExpress.XtraBars.BarStaticItem()
    Me.m_statusLabelWelleRex.Caption = DRARODORGlob.AddInData.AppPath & "\" & My.Application.Info.AssemblyName & ".dll"
    ' ItemLinks.Add returns the new link, so the right alignment is set on the link and not on the
    ' item. The same is done for the next two captions.
    m_statusBar.ItemLinks.Add(Me.m_statusLabelWelleRex).UserAlignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
    Me.m_statusLabelWelleRexVersion = New DevExpress.XtraBars.BarStaticItem()
    Me.m_statusLabelWelleRexVersion.Caption = String.Format("{0} {1} - {2}", DRARODORGlob.GetResourceString("ui.frmSettings.version"), My.Application.Info.Version.ToString(), IO.File.GetLastWriteTime(DRARODORGlob.AddInData.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToShortDateString())
    m_statusBar.ItemLinks.Add(Me.m_statusLabelWelleRexVersion).UserAlignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
    Me.m_statusLabelDrarodorOfficePath = New DevExpress.XtraBars.BarStaticItem()
    Me.m_statusLabelDrarodorOfficePath.Caption = DRARODORGlob.GetResourceString("ui.frm.status.drarodorOfficePathHeader") & ": " & DRARODORGlob.DrarodorApp.DrarodorLocalPath
    m_statusBar.ItemLinks.Add(Me.m_statusLabelDrarodorOfficePath).UserAlignment = DevExpress.XtraBars.BarItemLinkAlignment.Right

    ' The status bar is docked at the bottom before the main grid is created, and its Top is then
    ' passed to the grid constructor as the lower bound.
    Me.Controls.Add(Me.m_statusBar)

    ' The 5 and 8 match the five column styles and eight row styles added below. The panel starts
    ' at the top-left corner.
    m_tlpMain = New DRARODORTableLayoutPanelMain(Me.ClientRectangle.Width, m_statusBar.Top, 5, 8)
    m_tlpMain.Left = 0
    m_tlpMain.Top = 0
    ' The three 8-pixel columns act as gutters around two 50% columns, so both group columns
    ' always share the remaining width equally.
    m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
    m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
    m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
    m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
    m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))

    ' The rows are 16-pixel spacers between three bands: 160 pixels for the view and CRM groups
    ' and 200 for the archive and reset groups. The reminder group takes the remaining height, and
    ' the buttons get 38 pixels.
    m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))
    m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 160))
    m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))
    m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 200))
    m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))
    m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
    m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))
    m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 38))
    Me.Controls.Add(m_tlpMain)

    m_groupControlView = New DRARODORDevExGroupControl(DRARODORGlob.GetResourceString("ui.frmSettings.view.header"), 0)
    m_groupControlView.AppearanceCaption.Font = New Font(Font.FontFamily, 16, FontStyle.Regular)
    m_tlpMain.Controls.Add(m_groupControlView, 1, 1)

    ' Each small group uses the same pattern: 8-pixel side columns, a first 24-pixel row, then
    ' controls in rows 1, 3 and 5 with 8-pixel spacer rows between them. A final 100% row absorbs
    ' any extra height.
    m_tlpView = New DRARODORTableLayoutPanelSub(3, 7)
    m_tlpView.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
    m_tlpView.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
    m_tlpView.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))

    m_tlpView.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpView.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpView.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
    m_tlpView.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpView.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
    m_tlpView.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpView.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

    m_groupControlView.Controls.Add(m_tlpView)
    m_tlpView.Dock = DockStyle.Fill

    ' Each of the three tab checkboxes maps one-to-one to an AddInData flag in Load and in
    ' m_buttonOk_Click.
    m_checkBoxViewActivateDRARODORTabMain = New DRARODORDevExCheckBox(DRARODORGlob.GetResourceString("ui.frmSettings.view.activateDRARODORTabInMainViewCheck"))
    m_tlpView.Controls.Add(m_checkBoxViewActivateDRARODORTabMain, 1, 1)

    m_checkBoxViewActivateDRARODORTabNew = New DRARODORDevExCheckBox(DRARODORGlob.GetResourceString("ui.frmSettings.view.activateDRARODORTabInNewEmailViewCheck"))
    m_tlpView.Controls.Add(m_checkBoxViewActivateDRARODORTabNew, 1, 3)

    m_checkBoxViewActivateDRARODORTabSingle = New DRARODORDevExCheckBox(DRARODORGlob.GetResourceString("ui.frmSettings.view.activateDRARODORTabInSingleEmailViewCheck"))
    m_tlpView.Controls.Add(m_checkBoxViewActivateDRARODORTabSingle, 1, 5)

    m_groupControlCrm = New DRARODORDevExGroupControl(DRARODORGlob.GetResourceString("ui.frmSettings.crm.header"), 0)
    m_groupControlCrm.AppearanceCaption.Font = New Font(Font.FontFamily, 16, FontStyle.Regular)
    m_tlpMain.Controls.Add(m_groupControlCrm, 3, 1)

    m_tlpCrm = New DRARODORTableLayoutPanelSub(3, 7)
    m_tlpCrm.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
    m_tlpCrm.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
    m_tlpCrm.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))

    m_tlpCrm.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpCrm.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpCrm.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
    m_tlpCrm.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpCrm.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
    m_tlpCrm.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpCrm.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

    m_groupControlCrm.Controls.Add(m_tlpCrm)
    m_tlpCrm.Dock = DockStyle.Fill

    m_checkBoxCrmOnEmailOpen = New DRARODORDevExCheckBox(DRARODORGlob.GetResourceString("ui.frmSettings.crm.openOnEmailOpen"))
    m_tlpCrm.Controls.Add(m_checkBoxCrmOnEmailOpen, 1, 1)

    m_groupControlArchive = New DRARODORDevExGroupControl(DRARODORGlob.GetResourceString("ui.frmSettings.archive.header"), 0)
    m_groupControlArchive.AppearanceCaption.Font = New Font(Font.FontFamily, 16, FontStyle.Regular)
    m_tlpMain.Controls.Add(m_groupControlArchive, 1, 3)

    ' The archive and reset grids have 9 rows. Row 1 is 56 pixels high so the word-wrapped info
    ' label can run over several lines, and row 7 is 22 pixels high for the button.
    m_tlpArchive = New DRARODORTableLayoutPanelSub(3, 9)
    m_tlpArchive.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
    m_tlpArchive.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
    m_tlpArchive.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))

    m_tlpArchive.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpArchive.RowStyles.Add(New RowStyle(SizeType.Absolute, 56))
    m_tlpArchive.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
    m_tlpArchive.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpArchive.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
    m_tlpArchive.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpArchive.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
    m_tlpArchive.RowStyles.Add(New RowStyle(SizeType.Absolute, 22))
    m_tlpArchive.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

    m_groupControlArchive.Controls.Add(m_tlpArchive)
    m_tlpArchive.Dock = DockStyle.Fill

    m_labelArchiveInfo = New DRARODORDevExLabelInfo(DRARODORGlob.GetResourceString("ui.frmSettings.archive.info"))
    m_labelArchiveInfo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    m_tlpArchive.Controls.Add(m_labelArchiveInfo, 1, 1)

    m_checkBoxArchiveOn = New DRARODORDevExCheckBox(DRARODORGlob.GetResourceString("ui.frmSettings.archive.sendcheck"))
    m_tlpArchive.Controls.Add(m_checkBoxArchiveOn, 1, 3)

    ' This checkbox is hidden, but Load and the OK handler still read and write
    ' AddInData.ArchiveByApi through it, so the stored value is kept unchanged unless code makes
    ' the box visible.
    m_checkBoxArchiveByApi = New DRARODORDevExCheckBox("Archivierung über API (Testphase)")
    m_checkBoxArchiveByApi.Visible = False
    m_tlpArchive.Controls.Add(m_checkBoxArchiveByApi, 1, 5)

    ' Any line breaks in the resource text are replaced with spaces so the caption stays on one
    ' line on the 22-pixel button. Passing Nothing typed as Font picks the constructor overload
    ' that takes a font, without supplying one.
    m_buttonArchiveSettings = New DRARODORDevExButton(DRARODORGlob.GetResourceString("ui.frmSettings.archive.settings").Replace(vbNewLine, " "), CType(Nothing, Drawing.Font))
    ' Only the top and bottom margins are set to zero, so the button fills its 22-pixel row, while
    ' the left and right margins keep their defaults.
    m_buttonArchiveSettings.Margin = New Padding(m_buttonArchiveSettings.Margin.Left, 0, m_buttonArchiveSettings.Margin.Right, 0)
    m_tlpArchive.Controls.Add(m_buttonArchiveSettings, 1, 7)

    m_groupControlResetSettings = New DRARODORDevExGroupControl(DRARODORGlob.GetResourceString("ui.frmSettings.reset.header"), 0)
    m_groupControlResetSettings.AppearanceCaption.Font = New Font(Font.FontFamily, 16, FontStyle.Regular)
    m_tlpMain.Controls.Add(m_groupControlResetSettings, 3, 3)

    m_tlpResetSettings = New DRARODORTableLayoutPanelSub(3, 9)
    m_tlpResetSettings.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
    m_tlpResetSettings.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
    m_tlpResetSettings.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))

    m_tlpResetSettings.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpResetSettings.RowStyles.Add(New RowStyle(SizeType.Absolute, 56))
    m_tlpResetSettings.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
    m_tlpResetSettings.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpResetSettings.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
    m_tlpResetSettings.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpResetSettings.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
    m_tlpResetSettings.RowStyles.Add(New RowStyle(SizeType.Absolute, 22))
    m_tlpResetSettings.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

    m_groupControlResetSettings.Controls.Add(m_tlpResetSettings)
    m_tlpResetSettings.Dock = DockStyle.Fill

    m_labelResetSettingsInfo = New DRARODORDevExLabelInfo(DRARODORGlob.GetResourceString("ui.frmSettings.reset.info"))
    m_labelResetSettingsInfo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    m_tlpResetSettings.Controls.Add(m_labelResetSettingsInfo, 1, 1)

    m_buttonResetSettings = New DRARODORDevExButton(DRARODORGlob.GetResourceString("ui.frmSettings.reset.button").Replace(vbNewLine, " "), CType(Nothing, Drawing.Font))
    m_buttonResetSettings.Margin = New Padding(m_buttonResetSettings.Margin.Left, 0, m_buttonResetSettings.Margin.Right, 0)
    m_tlpResetSettings.Controls.Add(m_buttonResetSettings, 1, 7)

    m_groupControlEMailReminder = New DRARODORDevExGroupControl(DRARODORGlob.Resource_Description(635236), 0)
    m_groupControlEMailReminder.AppearanceCaption.Font = New Font(Font.FontFamily, 16, FontStyle.Regular)
    m_tlpMain.Controls.Add(m_groupControlEMailReminder, 1, 5)

    ' The reminder grid has 6 columns: gutter, 120-pixel label column, 8-pixel gap, 64-pixel spin
    ' column, a 100% filler and a gutter. The label and spin edit therefore keep fixed widths
    ' however wide the group becomes.
    m_tlpEMailReminder = New DRARODORTableLayoutPanelSub(6, 5)
    m_tlpEMailReminder.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
    m_tlpEMailReminder.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 120))
    m_tlpEMailReminder.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
    m_tlpEMailReminder.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 64))
    m_tlpEMailReminder.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
    m_tlpEMailReminder.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))

    m_tlpEMailReminder.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpEMailReminder.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpEMailReminder.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
    m_tlpEMailReminder.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
    m_tlpEMailReminder.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

    m_groupControlEMailReminder.Controls.Add(m_tlpEMailReminder)
    m_tlpEMailReminder.Dock = DockStyle.Fill

    m_checkBoxEMailReminderAutoShowOverview = New DRARODORDevExCheckBox(DRARODORGlob.Resource_Description(635237))
    m_tlpEMailReminder.Controls.Add(m_checkBoxEMailReminderAutoShowOverview, 1, 1)
    ' The checkbox starts in column 1 and spans four columns (1 to 4), so its long caption is not
    ' clipped to the 120-pixel label column.
    m_tlpEMailReminder.SetColumnSpan(m_checkBoxEMailReminderAutoShowOverview, 4)

    m_labelEMailReminderAutoShowIntervalHeader = New DRARODORDevExLabelDataHeader(DRARODORGlob.Resource_Description(635238))
    m_tlpEMailReminder.Controls.Add(m_labelEMailReminderAutoShowIntervalHeader, 1, 3)

    m_spinEditEMailReminderAutoShowInterval = New DRARODORDevExSpinEdit(4)
    ' The interval is limited to 1 to 24, and the "f0" mask allows whole numbers only. The OK
    ' handler converts the value with CInt and uses it as hours.
    m_spinEditEMailReminderAutoShowInterval.Properties.MinValue = 1
    m_spinEditEMailReminderAutoShowInterval.Properties.MaxValue = 24
    m_spinEditEMailReminderAutoShowInterval.Properties.Mask.EditMask = "f0"
    m_tlpEMailReminder.Controls.Add(m_spinEditEMailReminderAutoShowInterval, 3, 3)

    ' The button grid has 6 columns. Columns 0 and 1 are left empty and the 100% column pushes OK
    ' (column 3) and Cancel (column 5) to the right edge, with an 8-pixel gap between them. The
    ' three 0-height rows leave only row 3, 22 pixels high, visible for the buttons.
    m_tlpButtons = New DRARODORTableLayoutPanelSub(6, 5)
    m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
    m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80))
    m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
    m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80))
    m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
    m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80))
    m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 0))
    m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 0))
    m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 0))
    m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 22))
    m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
    m_tlpMain.Controls.Add(m_tlpButtons, 1, 7)
    ' The button grid spans main columns 1 to 3, so it runs across both group columns and the
    ' middle gutter.
    m_tlpMain.SetColumnSpan(m_tlpButtons, 3)

    m_buttonOk = New DRARODORDevExButton(DRARODORGlob.GetResourceString("ui.action.ok"), CType(Nothing, Drawing.Font))
    m_buttonOk.Padding = New Padding(0)
    m_buttonOk.Margin = New Padding(0)
    m_tlpButtons.Controls.Add(m_buttonOk, 3, 3)

    m_buttonCancel = New DRARODORDevExButton(DRARODORGlob.GetResourceString("ui.action.cancel"), CType(Nothing, Drawing.Font))
    m_buttonCancel.Padding = New Padding(0)
    m_buttonCancel.Margin = New Padding(0)
    m_tlpButtons.Controls.Add(m_buttonCancel, 5, 3)
  End Sub

  Private Sub FrmSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' Every control value is filled here and not in the constructor, so the dialog shows the
    ' stored settings each time it loads.
    m_checkBoxViewActivateDRARODORTabMain.Checked = DRARODORGlob.AddInData.ActivateDRARODORTabInMainView
    m_checkBoxViewActivateDRARODORTabNew.Checked = DRARODORGlob.AddInData.ActivateDRARODORTabInNewEmailView
    m_checkBoxViewActivateDRARODORTabSingle.Checked = DRARODORGlob.AddInData.ActivateDRARODORTabInSingleEmailView

    m_checkBoxCrmOnEmailOpen.Checked = DRARODORGlob.AddInData.CrmShowOnOpenEmail

    ' The archive box stays unchecked unless the installation is complete and the archive function
    ' is available. Only then does it show the stored ArchivFromOutlook value.
    m_checkBoxArchiveOn.Checked = False
    m_checkBoxArchiveByApi.Checked = DRARODORGlob.AddInData.ArchiveByApi
    If DRARODORGlob.DrarodorApp.InstallationComplete And DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_Archive, True) Then
      m_checkBoxArchiveOn.Checked = DRARODORGlob.AddInData.ArchivFromOutlook
    End If

    ' When the archive function is not available, the whole archive group is hidden. Its checkbox
    ' then keeps the False set above, so pressing OK writes False to ArchivFromOutlook whenever
    ' the stored value was True.
    If Not DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_Archive, True) Then
      m_groupControlArchive.Visible = False
    End If

    ' The scale factor is read from the archive info label's ScaleDpiWidth and passed to
    ' DoScaling, which multiplies every fixed layout size by it.
    Dim prevScale = m_labelArchiveInfo.ScaleDpiWidth

    m_checkBoxEMailReminderAutoShowOverview.Checked = DRARODORGlob.EmailReminderSettings.EmailReminderOverviewAutoShow
    m_spinEditEMailReminderAutoShowInterval.Value = DRARODORGlob.EmailReminderSettings.EmailReminderOverviewAutoShowInterval
    DoScaling(prevScale)
  End Sub

  ''' <summary>
  ''' Writes each control value back to the shared settings objects, recomputes the next reminder
  ''' time and saves everything with one CreateConfigFile call. Nothing is written before OK is
  ''' pressed.
  ''' </summary>
  Private Sub m_buttonOk_Click(sender As Object, e As EventArgs) Handles m_buttonOk.Click
    ' ArchivFromOutlook is assigned only when the box differs from the stored value, so its setter
    ' runs only on a real change. The other flags below are always assigned.
    If DRARODORGlob.AddInData.ArchivFromOutlook <> m_checkBoxArchiveOn.Checked Then DRARODORGlob.AddInData.ArchivFromOutlook = m_checkBoxArchiveOn.Checked

    DRARODORGlob.AddInData.ArchiveByApi = m_checkBoxArchiveByApi.Checked

    DRARODORGlob.AddInData.ActivateDRARODORTabInMainView = m_checkBoxViewActivateDRARODORTabMain.Checked
    DRARODORGlob.AddInData.ActivateDRARODORTabInNewEmailView = m_checkBoxViewActivateDRARODORTabNew.Checked
    DRARODORGlob.AddInData.ActivateDRARODORTabInSingleEmailView = m_checkBoxViewActivateDRARODORTabSingle.Checked

    DRARODORGlob.AddInData.CrmShowOnOpenEmail = m_checkBoxCrmOnEmailOpen.Checked

    DRARODORGlob.EmailReminderSettings.EmailReminderOverviewAutoShow = m_checkBoxEMailReminderAutoShowOverview.Checked
    DRARODORGlob.EmailReminderSettings.EmailReminderOverviewAutoShowInterval = CInt(m_spinEditEMailReminderAutoShowInterval.Value)
    ' The next reminder time is the last show time plus the interval in hours. For example, a last
    ' show at 08:00 with an interval of 4 gives 12:00.
    DRARODORGlob.EmailReminderSettings.EmailReminderOverviewNextShowDateTime = DRARODORGlob.EmailReminderSettings.EmailReminderOverviewLastShowDateTime.AddHours(DRARODORGlob.EmailReminderSettings.EmailReminderOverviewAutoShowInterval)
    ' When the computed time is not later than one minute from now, it is moved to now plus one
    ' minute. For example, at 13:00 a computed 12:00 becomes 13:01, so the overview is not shown
    ' again straight away.
    If DRARODORGlob.EmailReminderSettings.EmailReminderOverviewNextShowDateTime <= Date.Now.AddMinutes(1) Then
      DRARODORGlob.EmailReminderSettings.EmailReminderOverviewNextShowDateTime = Date.Now.AddMinutes(1)
    End If

    ' Saving happens after every value above has been assigned, so the file gets the complete new
    ' set of values in one write.
    DRARODORGlob.CreateConfigFile()

    Me.Close()
  End Sub

  ''' <summary>
  ''' Closes without writing anything back, so all edits made in the dialog are discarded.
  ''' </summary>
  Private Sub m_buttonCancel_Click(sender As Object, e As EventArgs) Handles m_buttonCancel.Click
    Me.Close()
  End Sub

  Private Sub m_buttonResetSettings_Click(sender As Object, e As EventArgs) Handles m_buttonResetSettings.Click
    ' vbDefaultButton2 makes No the default answer, so pressing Enter does not delete the
    ' settings. On Yes, the config file is deleted, the host application is asked to quit, and
    ' then the dialog closes.
    If MsgBox(DRARODORGlob.GetResourceString("ui.frmSettings.reset.request"), vbYesNo + vbDefaultButton2, DRARODORGlob.GetResourceString("ui.msg.header")) = MsgBoxResult.Yes Then
      DRARODORGlob.DeleteConfigFile()
      Globals.ThisAddIn.Application.Quit()
      Me.Close()
    End If
  End Sub

  Private Sub m_buttonArchiveSettings_Click(sender As Object, e As EventArgs) Handles m_buttonArchiveSettings.Click
    ' The archive settings form is shown modally and disposed by the Using block once it closes.
    ' It does not change any control on this form.
    Using frmArchiveSettings = New FrmArchiveSettings
      frmArchiveSettings.ShowDialog()
    End Using
  End Sub

  ''' <summary>
  ''' Multiplies the base pixel sizes from the constructor by sf and writes them into the existing
  ''' column and row styles by index. Percent-sized styles are skipped, so the indexes here must
  ''' stay in step with the order of styles added in the constructor. For example, with sf = 1.5 the
  ''' form becomes 1536 x 984 and an 8-pixel gutter becomes 12.
  ''' </summary>
  Private Sub DoScaling(ByVal sf As Double)
    Me.Size = New Size(1024 * sf, 656 * sf)
    ' The scaled size is also made the minimum size, so the form cannot be shrunk below its scaled
    ' layout.
    Me.MinimumSize = Me.Size

    m_tlpMain.ColumnStyles(0).Width = 8 * sf
    m_tlpMain.ColumnStyles(2).Width = 8 * sf
    m_tlpMain.ColumnStyles(4).Width = 8 * sf

    m_tlpMain.RowStyles(0).Height = 16 * sf
    m_tlpMain.RowStyles(1).Height = 160 * sf
    m_tlpMain.RowStyles(2).Height = 16 * sf
    ' Main row 3 is set to 216 times sf here, while the constructor used 200. The archive and
    ' reset band therefore ends up 16 base pixels taller after Load.
    m_tlpMain.RowStyles(3).Height = 216 * sf
    m_tlpMain.RowStyles(4).Height = 16 * sf
    m_tlpMain.RowStyles(6).Height = 16 * sf
    m_tlpMain.RowStyles(7).Height = 38 * sf

    m_tlpView.ColumnStyles(0).Width = 8 * sf
    m_tlpView.ColumnStyles(2).Width = 8 * sf

    m_tlpView.RowStyles(0).Height = 24 * sf
    m_tlpView.RowStyles(1).Height = 24 * sf
    m_tlpView.RowStyles(2).Height = 8 * sf
    m_tlpView.RowStyles(3).Height = 24 * sf
    m_tlpView.RowStyles(4).Height = 8 * sf
    m_tlpView.RowStyles(5).Height = 24 * sf

    m_tlpCrm.ColumnStyles(0).Width = 8 * sf
    m_tlpCrm.ColumnStyles(2).Width = 8 * sf

    m_tlpCrm.RowStyles(0).Height = 24 * sf
    m_tlpCrm.RowStyles(1).Height = 24 * sf
    m_tlpCrm.RowStyles(2).Height = 8 * sf
    m_tlpCrm.RowStyles(3).Height = 24 * sf
    m_tlpCrm.RowStyles(4).Height = 8 * sf
    m_tlpCrm.RowStyles(5).Height = 24 * sf

    m_tlpArchive.ColumnStyles(0).Width = 8 * sf
    m_tlpArchive.ColumnStyles(2).Width = 8 * sf

    m_tlpArchive.RowStyles(0).Height = 24 * sf
    m_tlpArchive.RowStyles(1).Height = 56 * sf
    m_tlpArchive.RowStyles(2).Height = 8 * sf
    m_tlpArchive.RowStyles(3).Height = 24 * sf
    m_tlpArchive.RowStyles(4).Height = 8 * sf
    m_tlpArchive.RowStyles(5).Height = 24 * sf
    m_tlpArchive.RowStyles(6).Height = 8 * sf
    m_tlpArchive.RowStyles(7).Height = 22 * sf
    m_tlpArchive.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

    m_tlpResetSettings.ColumnStyles(0).Width = 8 * sf
    m_tlpResetSettings.ColumnStyles(2).Width = 8 * sf

    m_tlpResetSettings.RowStyles(0).Height = 24 * sf
    m_tlpResetSettings.RowStyles(1).Height = 56 * sf
    m_tlpResetSettings.RowStyles(2).Height = 8 * sf
    m_tlpResetSettings.RowStyles(3).Height = 24 * sf
    m_tlpResetSettings.RowStyles(4).Height = 8 * sf
    m_tlpResetSettings.RowStyles(5).Height = 24 * sf
    m_tlpResetSettings.RowStyles(6).Height = 8 * sf
    m_tlpResetSettings.RowStyles(7).Height = 22 * sf

    m_tlpEMailReminder.ColumnStyles(0).Width = 8 * sf
    m_tlpEMailReminder.ColumnStyles(1).Width = 120 * sf
    m_tlpEMailReminder.ColumnStyles(2).Width = 8 * sf
    m_tlpEMailReminder.ColumnStyles(3).Width = 64 * sf
    m_tlpEMailReminder.ColumnStyles(5).Width = 8 * sf

    m_tlpEMailReminder.RowStyles(0).Height = 24 * sf
    m_tlpEMailReminder.RowStyles(1).Height = 24 * sf
    m_tlpEMailReminder.RowStyles(2).Height = 8 * sf
    m_tlpEMailReminder.RowStyles(3).Height = 24 * sf

    m_tlpButtons.ColumnStyles(0).Width = 8 * sf
    m_tlpButtons.ColumnStyles(1).Width = 80 * sf
    m_tlpButtons.ColumnStyles(3).Width = 80 * sf
    m_tlpButtons.ColumnStyles(4).Width = 8 * sf
    m_tlpButtons.ColumnStyles(5).Width = 80 * sf

    ' Zero times any factor stays zero, so these three rows remain hidden at every scale.
    m_tlpButtons.RowStyles(0).Height = 0 * sf
    m_tlpButtons.RowStyles(1).Height = 0 * sf
    m_tlpButtons.RowStyles(2).Height = 0 * sf
    m_tlpButtons.RowStyles(3).Height = 22 * sf

    ' The label's bottom margin is the row height minus the spin edit's height plus one pixel.
    ' This lines up the label text with the spin edit in the same row. For example, with sf = 1
    ' and a 20-pixel-high spin edit, the margin is 24 - 20 + 1 = 5.
    m_labelEMailReminderAutoShowIntervalHeader.Margin = New Padding(0, 0, 0, (m_tlpEMailReminder.RowStyles(0).Height - m_spinEditEMailReminderAutoShowInterval.Height) + 1)
  End Sub

End Class
End Namespace
