' Lets the user pick one salutation from a list the caller passes in through Salutations before
' showing the form. Load sets the captions, builds a one-column read-only grid, fills it in list
' order and selects the first row. OK or a double-click stores the chosen text in
' SelectedSalutation and sets DialogResult to OK. Cancel sets it to Cancel. The form is hidden
' rather than closed, so the caller reads both values afterwards. The status strip shows the local
' path, the assembly version and the last write time of the add-in DLL.
Imports System.IO
Imports DRARODOR.UI.DevEx.WindowsFormsElements
Imports DRARODOR.GarnoDor.WebApi.Data
Imports DRARODORGlobalsHelper
Imports DRARODOR.WebCommunication.Communicator

Namespace WelleRex
Public Class FrmAskSalutation

    Private m_salutations As New List(Of String)
    Private m_selectedSalutation As String

    Public WriteOnly Property Salutations As List(Of String)
        Set(value As List(Of String))
            m_salutations = value
        End Set
    End Property

    Public ReadOnly Property SelectedSalutation As String
        Get
            Return m_selectedSalutation
        End Get
    End Property

    Private Sub FrmAskSalutation_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The result stays None until one of the buttons or a double-click sets it.
        DialogResult = DialogResult.None

        Me.Text = DRARODORGlob.GetResourceString("ui.massage.form.salutations.header")
        LblHeader.Text = DRARODORGlob.GetResourceString("ui.massage.form.salutations.info")

        CmdOk.Text = DRARODORGlob.GetResourceString("ui.action.ok")
        CmdCancel.Text = DRARODORGlob.GetResourceString("ui.action.cancel")

        TsslPath.Text = DRARODORGlob.DrarodorApp.DrarodorLocalPath
        ' The file time is read from AppPath plus the assembly name with ".dll". That file has to
        ' exist at that path for the label to show its real date.
        TsslVersion.Text = DRARODORGlob.GetResourceString("ui.ribbon.group.info.label.version") + ": " +
                           My.Application.Info.Version.ToString + " (" + File.GetLastWriteTime(DRARODORGlob.AddInData.AppPath + "\" + My.Application.Info.AssemblyName + ".dll").ToString + ")"

        InitListSalutations()
        FillListSalutations()
    End Sub

    Private Sub InitListSalutations()
        DgSalutations.Rows.Clear()
        DgSalutations.Columns.Clear()
        DgSalutations.ReadOnly = True
        DgSalutations.ColumnHeadersVisible = True
        DgSalutations.CellBorderStyle = DataGridViewCellBorderStyle.Single
        DgSalutations.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ' This later assignment is the one that counts, so the grid shows no header row.
        DgSalutations.ColumnHeadersVisible = False

        DgSalutations.Columns.Add("salutations", DRARODORGlob.GetResourceString("ui.massage.form.salutations.grid.header.salutation"))
        DgSalutations.Columns("salutations").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DgSalutations.Columns("salutations").ReadOnly = True
        DgSalutations.Columns("salutations").SortMode = DataGridViewColumnSortMode.NotSortable
    End Sub

    Private Sub FillListSalutations()
        Dim rowIdx As Integer

        ' The row order follows the list. An empty list leaves the grid empty, and OK then only
        ' shows the please-select message.
        For Each salutation In m_salutations
            rowIdx = DgSalutations.Rows.Add()
            DgSalutations("salutations", rowIdx).Value = salutation
        Next

        If DgSalutations.RowCount > 0 Then
            DgSalutations.Rows.Item(0).Selected = True
        End If
    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles CmdCancel.Click
        DialogResult = DialogResult.Cancel
        Hide()
    End Sub

    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click
        ' Exactly one selected row is needed. With none, the form stays open and asks the user to
        ' choose.
        If DgSalutations.SelectedRows.Count = 1 Then
            m_selectedSalutation = DgSalutations("salutations", DgSalutations.SelectedRows.Item(0).Index).Value
            DialogResult = DialogResult.OK
            Hide()
        Else
            MsgBox(DRARODORGlob.GetResourceString("ui.massage.form.salutations.message.pleaseSelect"))
        End If
    End Sub

    Private Sub DgSalutations_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgSalutations.CellDoubleClick
        ' Header double-clicks give RowIndex -1 and are ignored here.
        If e.RowIndex >= 0 And e.RowIndex < DgSalutations.RowCount Then
            m_selectedSalutation = DgSalutations("salutations", e.RowIndex).Value
            DialogResult = DialogResult.OK
            Hide()
        End If
    End Sub
End Class
End Namespace
