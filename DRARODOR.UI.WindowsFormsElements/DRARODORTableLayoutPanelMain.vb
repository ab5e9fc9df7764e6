''' <summary>
''' Main layout table of a form or user control. It fills what the docked bars of its parent leave
''' free (e.g. the area above a status bar); callers add all column and row styles themselves.
''' </summary>
Public Class DRARODORTableLayoutPanelMain : Inherits TableLayoutPanel

    Public Sub New(widthSet As Integer, heightSet As Integer, columnCountSet As Integer, rowCountSet As Integer)
        Width = widthSet
        Height = heightSet
        ColumnCount = columnCountSet
        RowCount = rowCountSet
        Padding = New Padding(0)
        Margin = New Padding(0)
        Dock = DockStyle.Fill
    End Sub

    Protected Overrides Sub OnParentChanged(e As EventArgs)
        MyBase.OnParentChanged(e)
        ' Docked after the bars added before it, so a status bar keeps the bottom edge.
        If Parent IsNot Nothing Then BringToFront()
    End Sub

End Class
