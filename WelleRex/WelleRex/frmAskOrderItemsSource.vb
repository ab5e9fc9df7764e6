' Dialog that asks where order items should come from: the email's own text or one of its
' attachments. Before showing the form, the caller sets Attachments to full file paths. On load,
' the grid gets a hidden type column, an icon column and a name column, then one row per source.
' OK with a single selected row, or a double-click on a data row, stores the choice through
' GetSelectedEntry and hides the form with DialogResult OK. The caller then reads SelectedType and
' SelectedDataSource.
Imports System.IO
Imports DRARODORGlobalsHelper

Namespace WelleRex
Public Class FrmAskOrderItemsSource

    ''' <summary>
    ''' Full paths. The grid shows only file names, so GetSelectedEntry maps a name back to its
    ''' path.
    ''' </summary>
    Dim m_Attachments As New List(Of String)
    Dim m_selectedSource As String
    Dim m_selectedType As Integer

    Public Const TYPE_EMAIL_TEXT = 0
    Public Const TYPE_ATTACHMENT = 1

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Must be set before Load, because FillListDataSources reads the list while the form loads.
    ''' </summary>
    Public WriteOnly Property Attachments() As List(Of String)
        Set(ByVal value As List(Of String))
            m_Attachments = value
        End Set
    End Property

    Public ReadOnly Property SelectedDataSource() As String
        Get
            Return m_selectedSource
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored type code as text, for example "1" for an attachment.
    ''' </summary>
    Public ReadOnly Property SelectedType() As String
        Get
            Return m_selectedType
        End Get
    End Property

    Private Sub FrmAskDataSource_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' No result yet, so the dialog stays up until OK, Cancel or a double-click sets one.
        DialogResult = DialogResult.None
        Text = DRARODORGlob.GetResourceString("ui.frmAskOrderItemsSource.text")
        LblHeader.Text = DRARODORGlob.GetResourceString("ui.frmAskOrderItemsSource.header")
        CmdOk.Text = DRARODORGlob.GetResourceString("ui.action.ok")
        CmdCancel.Text = DRARODORGlob.GetResourceString("ui.action.cancel")
        TsslPath.Text = DRARODORGlob.DrarodorApp.DrarodorLocalPath
        ' Shows the assembly version together with the last write time of the add-in DLL in
        ' AppPath.
        TsslVersion.Text = DRARODORGlob.GetResourceString("ui.ribbon.group.info.label.version") + ": " + My.Application.Info.Version.ToString + " (" + File.GetLastWriteTime(DRARODORGlob.AddInData.AppPath + "\" + My.Application.Info.AssemblyName + ".dll").ToString + ")"
        ' The columns must exist first, because the fill step addresses cells by column name.
        InitListDataSources()
        FillListDataSources()

    End Sub

    Private Sub InitListDataSources()

        dgData.Rows.Clear()
        dgData.Columns.Clear()

        ' Properties
        dgData.ReadOnly = True
        dgData.ColumnHeadersVisible = True
        dgData.CellBorderStyle = DataGridViewCellBorderStyle.Single
        dgData.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgData.RowTemplate.Height = 50

        ' Columns
        dgData.Columns.Add("type", "")
        ' This hidden column carries each row's type code, which GetSelectedEntry compares against
        ' TYPE_EMAIL_TEXT.
        dgData.Columns("type").Visible = False
        Dim imgCol As New DataGridViewImageColumn
        imgCol.Name = "icon"
        imgCol.HeaderText = ""
        imgCol.Width = 50
        imgCol.ImageLayout = DataGridViewImageCellLayout.Normal
        dgData.Columns.Add(imgCol)
        dgData.Columns.Add("dataSource", DRARODORGlob.GetResourceString("ui.frmAskOrderItemsSource.colSource"))
        dgData.Columns("dataSource").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgData.Columns("dataSource").SortMode = DataGridViewColumnSortMode.NotSortable

    End Sub

    Private Sub FillListDataSources()

        Dim row As Integer

        ' Add email text
        row = dgData.Rows.Add
        dgData("type", row).Value = TYPE_EMAIL_TEXT
        dgData("icon", row).Value = My.Resources.neue_email
        dgData("dataSource", row).Value = DRARODORGlob.GetResourceString("ui.frmAskOrderItemsSource.emailText")

        For Each attachment As String In m_Attachments
            row = dgData.Rows.Add
            dgData("type", row).Value = TYPE_ATTACHMENT
            ' Takes the icon associated with the file type and stores a 32x32 copy, so disposing
            ' ico and bmp does not clear the grid image.
            Using ico As System.Drawing.Icon = Icon.ExtractAssociatedIcon(attachment), bmp As Bitmap = ico.ToBitmap
                dgData("icon", row).Value = New Bitmap(bmp, New Size(32, 32))
            End Using
            dgData("dataSource", row).Value = IO.Path.GetFileName(attachment)
        Next

        ' Always true here because the email row is always present, so the email text starts out
        ' selected.
        If dgData.RowCount > 0 Then
            dgData.Rows(0).Selected = True
        End If

    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles CmdCancel.Click

        DialogResult = DialogResult.Cancel
        ' The form is hidden rather than closed, so the caller can still read the selection
        ' afterwards.
        Me.Hide()

    End Sub

    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click

        ' Rows are selected whole; anything other than exactly one selected row shows a hint and
        ' keeps the dialog open.
        If dgData.SelectedRows.Count = 1 Then
            GetSelectedEntry(dgData.SelectedRows(0).Index)
            DialogResult = DialogResult.OK
            Me.Hide()
        Else
            MsgBox(DRARODORGlob.GetResourceString("ui.frmAskOrderItemsSource.msgSelection"), MsgBoxStyle.Information)
        End If

    End Sub

    Private Sub DgDataSources_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgData.CellDoubleClick

        ' A double-click on the header gives RowIndex -1 and is ignored.
        If e.RowIndex >= 0 And e.RowIndex < dgData.RowCount Then

            GetSelectedEntry(e.RowIndex)
            DialogResult = DialogResult.OK
            Me.Hide()
        End If

    End Sub

    Private Sub GetSelectedEntry(ByVal RowId As Integer)

        Dim objResult As Object

        objResult = dgData("dataSource", RowId).Value

        If dgData("type", RowId).Value = TYPE_EMAIL_TEXT Then

            m_selectedType = TYPE_EMAIL_TEXT
            ' The email text needs no path, so the source is left empty.
            m_selectedSource = ""
        Else

            m_selectedType = TYPE_ATTACHMENT

            ' Matches by file name only, and the first match wins. If nothing matches,
            ' m_selectedSource keeps its earlier value.
            For Each attachment As String In m_Attachments
                If String.Compare(IO.Path.GetFileName(attachment), objResult) = 0 Then
                    m_selectedSource = attachment
                    Exit For
                End If
            Next

        End If

    End Sub

End Class
End Namespace
