''' <summary>
''' Layout table inside a cell, group or user control; it fills its container without spacing.
''' </summary>
Public Class DRARODORTableLayoutPanelSub : Inherits TableLayoutPanel

    Public Sub New(columnCountSet As Integer, rowCountSet As Integer)
        ColumnCount = columnCountSet
        RowCount = rowCountSet
        Padding = New Padding(0)
        Margin = New Padding(0)
        Dock = DockStyle.Fill
    End Sub

End Class
