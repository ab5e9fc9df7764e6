Imports DRARODOR.UI.WindowsFormsElements
Imports DRARODOR.UI.WindowsFormsElements.Enums
Imports Xunit

Public Class ControlsTests

    ''' <summary>
    ''' Recursively gathers every descendant of type T, depth-first, so tests can reach controls
    ''' nested inside user controls without knowing how deep they sit; the parent itself is never
    ''' included.
    ''' </summary>
    Private Shared Function FindAll(Of T As Control)(parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each child As Control In parent.Controls
            If TypeOf child Is T Then found.Add(CType(child, T))
            found.AddRange(FindAll(Of T)(child))
        Next
        Return found
    End Function

    <Fact>
    Public Sub DataGridView_DataRowsAlternateAndDelimiterRowRestarts()
        Dim grid As New DRARODORDataGridView(1)
        grid.Columns.Add("header", "Kopf")
        grid.Columns.Add("data", "Daten")

        Dim row0 = grid.AddClearDataRow("a")
        Dim row1 = grid.AddClearDataRow("b")
        ' The delimiter row restarts the alternation: rows "a" and "b" get the non-alternate and
        ' alternate header colours, and row "c" after the delimiter starts again with the
        ' non-alternate colour, even though it is the fourth row in the grid.
        grid.AddRangeDelimiterRow()
        Dim row3 = grid.AddClearDataRow("c")

        Assert.Equal(DefaultSettings.DataGridViewDetailHeaderBackColor(False), grid.Item(0, row0).Style.BackColor)
        Assert.Equal(DefaultSettings.DataGridViewDetailHeaderBackColor(True), grid.Item(0, row1).Style.BackColor)
        Assert.Equal(DefaultSettings.DataGridViewDetailHeaderBackColor(False), grid.Item(0, row3).Style.BackColor)
        ' Data rows make their first cell read-only and keep the passed value in the row's Tag.
        Assert.True(grid.Item(0, row1).ReadOnly)
        Assert.Equal("b", grid.Rows(row1).Tag)
    End Sub

    <Fact>
    Public Sub ListViewSingleColumnChecked_AddItemKeepsValueAndState()
        Dim list As New DRARODORListViewSingleColumnChecked("")
        list.AddItem(42, "Kunde 42", "Tipp", True)

        Assert.Equal(ColumnHeaderStyle.None, list.HeaderStyle)
        Assert.Equal(42, list.Items(0).Tag)
        Assert.True(list.Items(0).Checked)
        Assert.Equal("Kunde 42", list.Items(0).Text)
    End Sub

    <Fact>
    Public Sub UcComboBox_SelectFirstAndSelectionChanged()
        Dim combo As New DRARODORUcComboBox("Kopf", ComboBoxStyle.DropDownList)
        Dim raised As Integer = 0
        AddHandler combo.SelectionChanged, Sub(s, e) raised += 1

        ' SelectFirst on an empty list leaves the index at -1 and raises no event, which the final
        ' count of exactly one confirms.
        combo.SelectFirst()
        Assert.Equal(-1, combo.SelectedIndex)

        combo.AddItem("eins")
        combo.AddItem("zwei")
        combo.SelectFirst()
        Assert.Equal(0, combo.SelectedIndex)
        Assert.Equal("eins", combo.Text)
        Assert.Equal(1, raised)

        combo.Clear()
        Assert.Equal(0, combo.Items.Count)
    End Sub

    <Fact>
    Public Sub UcTextBox_TextAndPasswordGoToInnerBox()
        Dim box As New DRARODORUcTextBox("Kennwort")
        box.Text = "geheim"
        box.UseSystemPasswordChar = True

        ' Single throws if the wrapper holds zero or more than one inner text box, so this also
        ' checks that there is exactly one.
        Dim inner = FindAll(Of DRARODORTextBox)(box).Single()
        Assert.Equal("geheim", inner.Text)
        Assert.True(inner.UseSystemPasswordChar)
    End Sub

    <Fact>
    Public Sub UcFilePath_FilePathRaisesChangedWithControlAsSender()
        Dim filePath As New DRARODORUcFilePath("Datei", "Wählen", "CSV|*.csv", FileAskType.fatOpenFile, "csv")
        Dim sender As Object = Nothing
        Dim reported As String = Nothing
        AddHandler filePath.FilePathChanged, Sub(s, p)
                                                 sender = s
                                                 reported = p
                                             End Sub

        ' Setting the property in code, with no dialog involved, must still raise FilePathChanged,
        ' with the wrapping control as sender.
        filePath.FilePath = "/tmp/kunden.csv"

        Assert.Same(filePath, sender)
        Assert.Equal("/tmp/kunden.csv", reported)
    End Sub

    <Fact>
    Public Sub UcProgress_StepClampsBarAndDummyWraps()
        Dim progress As New DRARODORUcProgress()
        progress.Init("Aktion", "Teil", 100, "{0} von {1}", "{0} / s", DRARODORProgressBarShowTypes.pbstStep)
        ' A value of 150 against a maximum of 100 appears unchanged in the label ("150 von 100"),
        ' while the bar itself is capped at 100.
        progress.UpdateValues(150, 100, 2.5)
        progress.RefreshData()

        Dim bar = FindAll(Of DRARODORProgressBar)(progress).Single()
        Assert.Equal(100, bar.Value)
        Assert.Contains(FindAll(Of DRARODORLabel)(progress), Function(l) l.Text = "150 von 100")

        ' In dummy mode the bar does not follow a real value: after ReInit and one refresh it
        ' reads 1, and StopAction then sets it to its maximum.
        progress.ReInit("Teil", 0, 100, "{0}", "{0}", DRARODORProgressBarShowTypes.pbstDummy)
        progress.RefreshData()
        Assert.Equal(1, bar.Value)
        progress.StopAction()
        Assert.Equal(bar.Maximum, bar.Value)
    End Sub

End Class
