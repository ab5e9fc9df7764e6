' Shows a fixed-layout window whose icon, title and texts are resource strings chosen by the
' FunctionMissingShowType value passed to the constructor. The constructor builds three nested
' table layout panels (the main grid, the info grid and the button grid), fills them with empty
' labels, a picture and one button, and then sets the texts for the chosen type. On Load the form
' returns to its base size of 680x440. When the header label reports a factor other than 1,
' DoScaling multiplies every absolute row and column size by it. The button closes the form, and
' the Disposed handler releases the three fonts created here.
Imports DevExpress.XtraEditors
Imports DRARODOR.UI.WindowsFormsElements
Imports DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
Imports DRARODORGlobalsHelper

Namespace WelleRex
Public Class FrmFunctionMissing
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Outer 3x9 grid. Column 1 holds all content between two 8-pixel margins, and rows 1, 3, 5 and
    ''' 7 hold the header, the picture, m_tlpInfo and m_tlpButtons.
    ''' </summary>
    Private m_tlpMain As DRARODORTableLayoutPanelMain

    ''' <summary>
    ''' The labels and the button share these fonts, and FrmFunctionMissing_Disposed disposes them,
    ''' so they must last as long as any control that uses them.
    ''' </summary>
    Private m_fontHeader As Drawing.Font
    Private m_fontInfo As Drawing.Font
    Private m_fontInfoBold As Drawing.Font
    Private m_labelHeader As DRARODORDevExLabel
    Private m_pictureBoxHands As DRARODORDevExPictureBox
    Private m_tlpInfo As DRARODORTableLayoutPanelSub
    Private m_labelInfoHeader As DRARODORDevExLabel
    ''' <summary>
    ''' The four numbered info lines sit in the 560-pixel middle column of m_tlpInfo. For
    ''' ProjectManagement they stay blank, but their rows keep their height.
    ''' </summary>
    Private m_labelInfo1 As DRARODORDevExLabel
    Private m_labelInfo2 As DRARODORDevExLabel
    Private m_labelInfo3 As DRARODORDevExLabel
    Private m_labelInfo4 As DRARODORDevExLabel
    Private m_labelInfoNotInstalled As DRARODORDevExLabel
    Private m_labelInfoContactDrarodor As DRARODORDevExLabel

    Private m_tlpButtons As DRARODORTableLayoutPanelSub
    Private WithEvents m_buttonCancel As DRARODORDevExButton

    Public Sub New(functionMissingShowTypeSet As FunctionMissingShowType)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.
        DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(DevExpress.LookAndFeel.SkinStyle.Office2019White)
        ShowInTaskbar = True

        BackColor = Color.White
        Size = New System.Drawing.Size(680, 440)
        ' With the minimum equal to the base size, the window can grow but never shrink below the
        ' layout below; any extra space goes to the percent rows and columns.
        MinimumSize = Size
        StartPosition = FormStartPosition.CenterScreen
        ' The form font must be set first, because the three derived fonts take their family from
        ' Font.FontFamily.
        Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular)
        m_fontHeader = New System.Drawing.Font(Font.FontFamily, Convert.ToSingle(22), System.Drawing.FontStyle.Regular)
        m_fontInfo = New System.Drawing.Font(Font.FontFamily, Convert.ToSingle(10), System.Drawing.FontStyle.Regular)
        m_fontInfoBold = New System.Drawing.Font(Font.FontFamily, Convert.ToSingle(10), System.Drawing.FontStyle.Bold)

        ' ClientRectangle is read after Size is set, so the panel starts at the client area of the
        ' 680x440 form. The 3 and 9 match the three column styles and nine row styles added below.
        m_tlpMain = New DRARODORTableLayoutPanelMain(ClientRectangle.Width, ClientRectangle.Height, 3, 9)
        m_tlpMain.Left = 0
        m_tlpMain.Top = 0

        ' These are unscaled base sizes. DoScaling addresses the styles by index, so adding,
        ' removing or reordering a style means updating the indices there.
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 30))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 40))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 48))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 16))
        ' Row 5 is the only percent row. It receives all height left after the absolute rows
        ' (30+40+16+48+16+3*32 = 246 pixels) and holds m_tlpInfo.
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 32))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 32))
        m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, 32))
        Me.Controls.Add(m_tlpMain)

        m_labelHeader = New DRARODORDevExLabel("", m_fontHeader)
        m_labelHeader.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        m_tlpMain.Controls.Add(m_labelHeader, 1, 1)

        m_pictureBoxHands = New DRARODORDevExPictureBox(My.Resources.ShakeHands_Normal_48x48)
        m_tlpMain.Controls.Add(m_pictureBoxHands, 1, 3)

        m_tlpInfo = New DRARODORTableLayoutPanelSub(5, 14)
        ' The two 50 percent side columns split the leftover width equally, which centres the
        ' fixed 8+560+8 middle columns.
        m_tlpInfo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        m_tlpInfo.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
        m_tlpInfo.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 560))
        m_tlpInfo.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))
        m_tlpInfo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 12))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        ' Row 10 is a percent filler that pushes rows 11 and 13 (the bold label and the last
        ' label) to the bottom of the info panel.
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 8))
        m_tlpInfo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        m_tlpMain.Controls.Add(m_tlpInfo, 1, 5)

        m_labelInfoHeader = New DRARODORDevExLabel("", m_fontInfo)
        m_tlpInfo.Controls.Add(m_labelInfoHeader, 1, 1)
        ' Spanning columns 1 to 3 gives this label the full 576-pixel centre width. The numbered
        ' lines use only the 560-pixel column 2, so they appear indented by 8 pixels.
        m_tlpInfo.SetColumnSpan(m_labelInfoHeader, 3)

        m_labelInfo1 = New DRARODORDevExLabel("", m_fontInfo)
        m_tlpInfo.Controls.Add(m_labelInfo1, 2, 3)

        m_labelInfo2 = New DRARODORDevExLabel("", m_fontInfo)
        m_tlpInfo.Controls.Add(m_labelInfo2, 2, 5)

        m_labelInfo3 = New DRARODORDevExLabel("", m_fontInfo)
        m_tlpInfo.Controls.Add(m_labelInfo3, 2, 7)

        m_labelInfo4 = New DRARODORDevExLabel("", m_fontInfo)
        m_tlpInfo.Controls.Add(m_labelInfo4, 2, 9)

        m_labelInfoNotInstalled = New DRARODORDevExLabel("", m_fontInfoBold)
        m_tlpInfo.Controls.Add(m_labelInfoNotInstalled, 1, 11)
        m_tlpInfo.SetColumnSpan(m_labelInfoNotInstalled, 3)

        m_labelInfoContactDrarodor = New DRARODORDevExLabel("", m_fontInfo)
        m_tlpInfo.Controls.Add(m_labelInfoContactDrarodor, 1, 13)
        m_tlpInfo.SetColumnSpan(m_labelInfoContactDrarodor, 3)

        m_tlpButtons = New DRARODORTableLayoutPanelSub(3, 1)
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        ' The button gets a 160-pixel middle column, centred by the two 50 percent columns.
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 160))
        m_tlpButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        m_tlpButtons.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        m_tlpMain.Controls.Add(m_tlpButtons, 1, 7)

        ' The button is created with a Nothing font and given m_fontInfo right after. Its text is
        ' the same resource string for every show type.
        m_buttonCancel = New DRARODORDevExButton(DRARODORGlob.GetResourceString("ui.frmFunctionMissing.buttonEnd"), CType(Nothing, Drawing.Font))
        m_buttonCancel.Font = m_fontInfo
        ' Zero padding and margin let the button fill its 160-pixel cell.
        m_buttonCancel.Padding = New Padding(0)
        m_buttonCancel.Margin = New Padding(0)
        m_tlpButtons.Controls.Add(m_buttonCancel, 1, 0)

        ' There is no Case Else, so any other value changes neither Icon nor Text and leaves every
        ' label empty.
        Select Case functionMissingShowTypeSet
            Case FunctionMissingShowType.ProjectManagement
                Icon = My.Resources.pm
                Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.pmHeader")
                m_labelHeader.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.pmWelcome")
                m_labelInfoHeader.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.pmInfoHeader")
                ' ProjectManagement uses no numbered lines. Clearing them leaves rows 3 to 9 of
                ' m_tlpInfo as blank space.
                m_labelInfo1.Text = ""
                m_labelInfo2.Text = ""
                m_labelInfo3.Text = ""
                m_labelInfo4.Text = ""
                m_labelInfoNotInstalled.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.pmNotInstalled")
                m_labelInfoContactDrarodor.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.pmContactDrarodor")
            Case FunctionMissingShowType.Crm
                Icon = My.Resources.LogoCRMonPhone_48
                Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.crmHeader")
                m_labelHeader.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.crmWelcome")
                m_labelInfoHeader.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.crmInfoHeader")
                m_labelInfo1.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.crmInfoLine1")
                m_labelInfo2.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.crmInfoLine2")
                m_labelInfo3.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.crmInfoLine3")
                m_labelInfo4.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.crmInfoLine4")
                m_labelInfoNotInstalled.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.crmNotInstalled")
                m_labelInfoContactDrarodor.Text = DRARODORGlob.GetResourceString("ui.frmFunctionMissing.crmContactDrarodor")
        End Select

    End Sub

    Private Sub m_buttonCancel_Click(sender As Object, e As EventArgs) Handles m_buttonCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Releases the fonts this form created, once the form is disposed and its controls no longer
    ''' draw with them.
    ''' </summary>
    Private Sub FrmFunctionMissing_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        m_fontHeader.Dispose()
        m_fontInfo.Dispose()
        m_fontInfoBold.Dispose()
    End Sub

    Private Sub FrmFunctionMissing_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form is reset to its base size because DoScaling computes every value from literal
        ' base sizes. Any size change made between construction and Load is therefore discarded,
        ' and scaling never compounds.
        Size = New System.Drawing.Size(680, 440)
        MinimumSize = Size

        ' The header label's ScaleDpiWidth serves as the factor. At exactly 1 the base sizes from
        ' the constructor stay as they are.
        Dim scalingFactor As Double = m_labelHeader.ScaleDpiWidth
        If scalingFactor <> 1 Then
            DoScaling(scalingFactor)
        End If

    End Sub

    ''' <summary>
    ''' Only absolute styles are scaled. The percent styles (row 5 of m_tlpMain, row 10 and columns
    ''' 0 and 4 of m_tlpInfo, columns 0 and 2 of m_tlpButtons) already share out whatever space
    ''' remains. Fonts are not changed here.
    ''' </summary>
    Private Sub DoScaling(sf As Double)
        ' CType rounds to the nearest integer, so at 1.25 the form becomes 850x550 and the text
        ' column 700.
        Size = New System.Drawing.Size(CType(680 * sf, Integer), CType(440 * sf, Integer))
        MinimumSize = Size

        m_tlpMain.ColumnStyles(0).Width = CType(8 * sf, Single)
        m_tlpMain.ColumnStyles(2).Width = CType(8 * sf, Single)

        m_tlpMain.RowStyles(0).Height = CType(30 * sf, Single)
        m_tlpMain.RowStyles(1).Height = CType(40 * sf, Single)
        m_tlpMain.RowStyles(2).Height = CType(16 * sf, Single)
        m_tlpMain.RowStyles(3).Height = CType(48 * sf, Single)
        m_tlpMain.RowStyles(4).Height = CType(16 * sf, Single)
        ' Index 5 is skipped because it is the percent row that holds m_tlpInfo.
        m_tlpMain.RowStyles(6).Height = CType(32 * sf, Single)
        m_tlpMain.RowStyles(7).Height = CType(32 * sf, Single)
        m_tlpMain.RowStyles(8).Height = CType(32 * sf, Single)

        ' At 1.5, column 2 becomes 840 and each margin 12, a total of 864, inside a form 1020
        ' wide.
        m_tlpInfo.ColumnStyles(1).Width = CType(8 * sf, Single)
        m_tlpInfo.ColumnStyles(2).Width = CType(560 * sf, Single)
        m_tlpInfo.ColumnStyles(3).Width = CType(8 * sf, Single)

        m_tlpInfo.RowStyles(0).Height = CType(8 * sf, Single)
        m_tlpInfo.RowStyles(1).Height = CType(24 * sf, Single)
        m_tlpInfo.RowStyles(2).Height = CType(12 * sf, Single)
        m_tlpInfo.RowStyles(3).Height = CType(24 * sf, Single)
        m_tlpInfo.RowStyles(4).Height = CType(8 * sf, Single)
        m_tlpInfo.RowStyles(5).Height = CType(24 * sf, Single)
        m_tlpInfo.RowStyles(6).Height = CType(8 * sf, Single)
        m_tlpInfo.RowStyles(7).Height = CType(24 * sf, Single)
        m_tlpInfo.RowStyles(8).Height = CType(8 * sf, Single)
        m_tlpInfo.RowStyles(9).Height = CType(24 * sf, Single)
        ' Index 10 is skipped because it is the percent filler row.
        m_tlpInfo.RowStyles(11).Height = CType(24 * sf, Single)
        m_tlpInfo.RowStyles(12).Height = CType(8 * sf, Single)
        m_tlpInfo.RowStyles(13).Height = CType(24 * sf, Single)

        ' At 1.25 the button column grows from 160 to 200.
        m_tlpButtons.ColumnStyles(1).Width = CType(160 * sf, Single)

    End Sub

End Class
End Namespace
