Namespace TorveTra
''' <summary>
''' The caller sets Salutations before showing. OK or a double-click sets DialogResult OK and
''' SelectedSalutation, and CmdCancel sets Cancel.
''' </summary>
Public Class FrmAskSalutation
    ' list of all salutations
    Private m_salutations As List(Of String) = New List(Of String)

    ' selected salutation 
    Private m_selectedSalutation As String

    ''' <summary>
    ''' set a string List with salutations
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property Salutations() As List(Of String)
        Set(ByVal value As List(Of String))
            ' The list reference is kept and only read in Load; Nothing makes FillListSalutations
            ' throw.
            m_salutations = value
        End Set
    End Property

    ''' <summary>
    ''' get the selected salutation 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedSalutation() As String
        Get
            ' Nothing until a row is confirmed with OK or a double-click.
            Return m_selectedSalutation
        End Get
    End Property

    ''' <summary>
    ''' load form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FrmAskSalutation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' dialog result default
        Me.DialogResult = Windows.Forms.DialogResult.None

        ' set form titel
        Me.Text = DRARODOR.GetResourceString("ui.massage.form.salutations.header")

        ' set form info text
        LblHeader.Text = DRARODOR.GetResourceString("ui.massage.form.salutations.info")

        ' set button labels
        CmdOk.Text = DRARODOR.GetResourceString("ui.action.ok")
        CmdCancel.Text = DRARODOR.GetResourceString("ui.action.cancel")

        ' set statusbar labels
        TsslPath.Text = DRARODOR.LocalPath
        ' The timestamp is the last write time of the add-in dll under AppPath, named after the
        ' assembly.
        TsslVersion.Text = DRARODOR.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString() & " (" & System.IO.File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString() & ")"

        ' define salutation grid
        InitListSalutations()

        ' fill the salutation grid with saloutations
        FillListSalutations()
    End Sub

    ''' <summary>
    '''  init salutation grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitListSalutations()
        ' grid reset
        DgSalutations.Rows.Clear()
        ' Columns are cleared too, so the "salutations" column is added only once. Every cell
        ' lookup below uses that name, so it must stay in step.
        DgSalutations.Columns.Clear()

        ' grid set options
        DgSalutations.ReadOnly = True
        DgSalutations.ColumnHeadersVisible = True
        DgSalutations.CellBorderStyle = DataGridViewCellBorderStyle.Single
        ' Clicking any cell selects its whole row, which CmdOk_Click reads through SelectedRows.
        DgSalutations.SelectionMode = DataGridViewSelectionMode.FullRowSelect

        ' grid keine header
        DgSalutations.ColumnHeadersVisible = False

        ' add grid colums and set options
        DgSalutations.Columns.Add("salutations", DRARODOR.GetResourceString("ui.massage.form.salutations.grid.header.salutation"))
        DgSalutations.Columns.Item("salutations").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DgSalutations.Columns.Item("salutations").ReadOnly = True
        DgSalutations.Columns.Item("salutations").SortMode = DataGridViewColumnSortMode.NotSortable
    End Sub

    ''' <summary>
    '''  fill salutation grid with salutaions
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillListSalutations()
        Dim row As Integer
        For Each salutation As String In m_salutations
            ' Rows.Add returns the index of the new row, which addresses its cell.
            row = DgSalutations.Rows.Add()
            DgSalutations.Item("salutations", row).Value = salutation
        Next

        ' set the first grid row selected
        If DgSalutations.RowCount > 0 Then
            ' Preselecting the first row lets OK succeed without a click. With an empty list
            ' nothing is selected and OK only shows the prompt.
            DgSalutations.Rows(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' user abort
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        ' forn dialog result cacelled
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        ' dialog window invisibl
        Me.Hide()
    End Sub

    ''' <summary>
    ''' select the salutatin 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click

        ' MultiSelect is off, so at most one row is selected. With none, the message is shown and
        ' the form stays open with DialogResult None.
        If DgSalutations.SelectedRows.Count = 1 Then
            ' get the selected salutation
            m_selectedSalutation = DgSalutations.Item("salutations", (DgSalutations.SelectedRows(0).Index)).Value

            ' dialog result ok -> sub with salutation and replacement
            Me.DialogResult = Windows.Forms.DialogResult.OK

            ' dialog window invisible 
            Me.Hide()
        Else
            MsgBox(DRARODOR.GetResourceString("ui.massage.form.salutations.message.pleaseSelect"))
        End If
    End Sub

    ''' <summary>
    ''' double click in salutation list entity 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DgSalutations_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DgSalutations.CellDoubleClick

        ' Header double-clicks report row index -1 and are ignored.
        If e.RowIndex >= 0 And e.RowIndex < DgSalutations.RowCount Then
            ' get the selected salutation
            m_selectedSalutation = DgSalutations.Item("salutations", (e.RowIndex)).Value

            ' dialog result ok -> sub with salutation and replacement
            Me.DialogResult = Windows.Forms.DialogResult.OK

            ' dialog window invisible 
            Me.Hide()
        End If
    End Sub
End Class
End Namespace
