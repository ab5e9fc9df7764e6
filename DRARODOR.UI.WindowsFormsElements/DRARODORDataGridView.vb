' Extends the Windows Forms grid into a read-only report table that is built row by row. The
' constructor fixes layout and header styling, then callers append header rows, thin delimiter
' rows and data rows in the order they should appear. Data rows alternate their colors through a
' shared flag that each header or delimiter row resets, so striping restarts after each section.
' After the rows are filled, ResizeRows fits heights to content and adjusts data-cell alignment.
Imports System.Drawing
Imports System.Windows.Forms

Public Class DRARODORDataGridView : Inherits DataGridView
    ''' <summary>
    ''' Stripe phase for the next data row; each added data row flips it and the header and
    ''' delimiter methods clear it.
    ''' </summary>
    Private m_alternate As Boolean
    ''' <summary>
    ''' Count of leading columns that AddClearDataRow styles as per-row header cells; the remaining
    ''' columns are treated as data columns.
    ''' </summary>
    Private m_headerColCount As Integer

    ''' <summary>
    ''' Stores the leading-column count and applies a fixed look and behavior; visual header styles
    ''' are turned off so that the configured header colors and font take effect.
    ''' </summary>
    Public Sub New(headerColCount As Integer)
        m_headerColCount = headerColCount

        Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Padding = New Padding(0)
        Margin = New Padding(4)

        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToOrderColumns = False
        AllowUserToResizeColumns = True
        AllowUserToResizeRows = False
        BackgroundColor = SystemColors.Window
        BorderStyle = BorderStyle.Fixed3D
        ColumnHeadersVisible = True
        MultiSelect = False
        RowHeadersVisible = False
        Me.ReadOnly = True
        EditMode = DataGridViewEditMode.EditOnKeystroke
        EnableHeadersVisualStyles = False
        ColumnHeadersDefaultCellStyle.ForeColor = DefaultSettings.DataGridViewHeaderForeColor
        ColumnHeadersDefaultCellStyle.BackColor = DefaultSettings.DataGridViewHeaderBackColor
        ColumnHeadersDefaultCellStyle.Font = DefaultSettings.DataGridViewHeaderFont
        ColumnHeadersHeight = 32
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        CellBorderStyle = DataGridViewCellBorderStyle.None
        Font = DefaultSettings.DefaultFont
        DefaultCellStyle.Font = DefaultSettings.DefaultFont
    End Sub

    ''' <summary>
    ''' Scrolls the least distance needed to bring a row into view: a row above the window becomes
    ''' the first displayed row, and a row below it becomes the last. With rows 10 to 14 showing
    ''' (start 10, count 5), row 20 sets the first row to 20 - 5 + 1 = 16, row 7 sets it to 7, and
    ''' rows 10 to 14 cause no scroll.
    ''' </summary>
    Public Sub MakeRowVisible(rowIdToShow As Integer)
        Dim displayedRowIndexStart As Integer
        Dim visibleRowCount As Integer

        displayedRowIndexStart = Me.FirstDisplayedScrollingRowIndex
        visibleRowCount = Me.DisplayedRowCount(False)
        ' Nothing happens when no row is displayed (start index -1) or the requested index is
        ' negative.
        If displayedRowIndexStart >= 0 And visibleRowCount > 0 And rowIdToShow >= 0 Then
            If rowIdToShow < displayedRowIndexStart Then
                Me.FirstDisplayedScrollingRowIndex = rowIdToShow
            ElseIf rowIdToShow >= (displayedRowIndexStart + visibleRowCount) Then
                Me.FirstDisplayedScrollingRowIndex = rowIdToShow - visibleRowCount + 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends a 32-pixel row whose cells copy the column-header colors and font, and returns its
    ''' index for the caller to fill. The selection colors match too, so selecting the row leaves
    ''' its look unchanged. With no columns no row is added and 0 is returned.
    ''' </summary>
    Public Function AddClearHeaderRow() As Integer
        Dim rowId As Integer

        If Me.Columns.Count > 0 Then
            rowId = Me.Rows.Add
            Me.Rows(rowId).Height = 32
            Me.Rows(rowId).MinimumHeight = 32
            Me.Rows(rowId).ReadOnly = True

            For columnId As Integer = 0 To (Me.Columns.Count - 1)
                Me.Item(columnId, rowId).Style.ForeColor = DefaultSettings.DataGridViewHeaderForeColor
                Me.Item(columnId, rowId).Style.BackColor = DefaultSettings.DataGridViewHeaderBackColor
                Me.Item(columnId, rowId).Style.SelectionForeColor = DefaultSettings.DataGridViewHeaderForeColor
                Me.Item(columnId, rowId).Style.SelectionBackColor = DefaultSettings.DataGridViewHeaderBackColor
                Me.Item(columnId, rowId).Style.Font = DefaultSettings.DataGridViewHeaderFont
            Next
        End If

        ' Restarts striping so the first data row after this header uses the non-alternate colors.
        m_alternate = False

        Return rowId
    End Function

    ''' <summary>
    ''' Appends a 3-pixel separator row. Every text color equals the delimiter background, so any
    ''' itemValue written into its cells blends into the background.
    ''' </summary>
    Public Sub AddHeaderDelimiterRow(Optional itemValue As String = Nothing)
        Dim rowId As Integer

        If Me.Columns.Count > 0 Then
            rowId = Me.Rows.Add
            Me.Rows(rowId).Height = 3
            Me.Rows(rowId).MinimumHeight = 3
            Me.Rows(rowId).ReadOnly = True
            Me.Rows(rowId).DefaultCellStyle.BackColor = DefaultSettings.DateGridViewHeaderDelimiterBackColor
            Me.Rows(rowId).DefaultCellStyle.SelectionBackColor = DefaultSettings.DateGridViewHeaderDelimiterBackColor
            Me.Rows(rowId).DefaultCellStyle.ForeColor = DefaultSettings.DateGridViewHeaderDelimiterBackColor
            Me.Rows(rowId).DefaultCellStyle.SelectionForeColor = DefaultSettings.DateGridViewHeaderDelimiterBackColor

            For columnId As Integer = 0 To (Me.Columns.Count - 1)
                Me.Item(columnId, rowId).Value = itemValue
            Next
        End If

        m_alternate = False
    End Sub

    ''' <summary>
    ''' Appends an 8-pixel blank row in the header background to separate ranges of data rows; it
    ''' also restarts striping.
    ''' </summary>
    Public Sub AddRangeDelimiterRow()
        Dim rowId As Integer

        If Me.Columns.Count > 0 Then
            rowId = Me.Rows.Add
            Me.Rows(rowId).Height = 8
            Me.Rows(rowId).MinimumHeight = 8
            Me.Rows(rowId).ReadOnly = True
            Me.Rows(rowId).DefaultCellStyle.BackColor = DefaultSettings.DataGridViewHeaderBackColor
            Me.Rows(rowId).DefaultCellStyle.SelectionBackColor = DefaultSettings.DataGridViewHeaderBackColor
        End If

        m_alternate = False
    End Sub

    ''' <summary>
    ''' Appends a data row carrying rowTag and returns its index; a rowHeight of 0 or less keeps the
    ''' default height. The first m_headerColCount cells get the detail-header style, and the rest
    ''' get a background chosen by stripe phase and by offset from the first data column. With 2
    ''' leading columns and 5 columns, cells 2, 3 and 4 use offsets 0, 1 and 2. m_headerColCount
    ''' must not exceed the column count, because each leading cell is indexed directly.
    ''' </summary>
    Public Function AddClearDataRow(Optional rowTag As Object = Nothing,
                                    Optional rowHeight As Integer = 0) As Integer
        Dim rowId As Integer

        If Me.Columns.Count > 0 Then
            rowId = Me.Rows.Add
            If rowHeight > 0 Then
                Me.Rows(rowId).Height = rowHeight
                Me.Rows(rowId).MinimumHeight = rowHeight
            End If
            Me.Rows(rowId).Tag = rowTag
            Me.Rows(rowId).ReadOnly = False

            For columnId As Integer = 0 To (m_headerColCount - 1)
                Me.Item(columnId, rowId).Style.ForeColor = DefaultSettings.DataGridViewDetailHeaderForeColor
                Me.Item(columnId, rowId).Style.BackColor = DefaultSettings.DataGridViewDetailHeaderBackColor(m_alternate)
                Me.Item(columnId, rowId).Style.SelectionBackColor = DefaultSettings.DataGridViewDetailHeaderBackColor(m_alternate)
                ' Selection keeps the normal colors, so selecting the row does not highlight these
                ' cells.
                Me.Item(columnId, rowId).Style.SelectionForeColor = Me.Item(columnId, rowId).Style.ForeColor
                Me.Item(columnId, rowId).Style.Font = DefaultSettings.DataGridViewDetailHeaderFont
                Me.Item(columnId, rowId).ReadOnly = True
            Next

            For columnId As Integer = m_headerColCount To (Me.Columns.Count - 1)
                Me.Item(columnId, rowId).Style.BackColor = DefaultSettings.DataGridViewDetailBackColor(m_alternate, columnId - m_headerColCount)
                Me.Item(columnId, rowId).ReadOnly = True
            Next

            ' Flips only when a row was actually added, so the next data row takes the other
            ' stripe.
            m_alternate = Not m_alternate
        End If

        Return rowId
    End Function

    ''' <summary>
    ''' Fits row heights to content for rows whose minimum is at least 26 pixels, which leaves the
    ''' 3- and 8-pixel delimiter rows untouched. For rows whose minimum is exactly 26, data cells
    ''' are top-aligned when the content grew the row and centered vertically otherwise. Rows with
    ''' other minimums, such as the 32-pixel header rows, are resized but keep their alignment.
    ''' </summary>
    Public Sub ResizeRows()
        For rowId As Integer = 0 To (Me.Rows.Count - 1)
            If Me.Rows(rowId).MinimumHeight >= 26 Then
                Me.AutoResizeRow(rowId)
                If Me.Rows(rowId).MinimumHeight = 26 Then
                    For columnId As Integer = m_headerColCount To (Me.Columns.Count - 1)
                        If Me.Rows(rowId).Height > Me.Rows(rowId).MinimumHeight Then
                            Me.Item(columnId, rowId).Style.Alignment = DataGridViewContentAlignment.TopLeft
                        Else
                            Me.Item(columnId, rowId).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                        End If
                    Next
                End If
            End If
        Next
    End Sub

End Class
