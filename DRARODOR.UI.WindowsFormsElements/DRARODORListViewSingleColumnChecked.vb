' Builds a checkbox list with one column, where each entry shows a caption and tooltip and keeps a
' caller-supplied value in its Tag. The constructor creates the column once, and AddItem appends
' entries and refits the column width.
Imports System.Windows.Forms

Public Class DRARODORListViewSingleColumnChecked : Inherits ListView

    Public Sub New(ColumnHeaderSet As String)

        Font = DefaultSettings.DataGridViewDetailHeaderFont
        CheckBoxes = True
        View = View.Details
        Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Padding = New Padding(0)
        Margin = New Padding(4)
        AllowColumnReorder = False
        AllowDrop = False
        ShowItemToolTips = True

        ' A blank or whitespace caption hides the header row; otherwise the header is shown but
        ' does not respond to clicks.
        If String.IsNullOrWhiteSpace(ColumnHeaderSet) Then
            HeaderStyle = ColumnHeaderStyle.None
        Else
            HeaderStyle = ColumnHeaderStyle.Nonclickable
        End If

        Dim cH As New ColumnHeader
        cH.Text = ColumnHeaderSet
        cH.TextAlign = HorizontalAlignment.Center
        Columns.Add(cH)
    End Sub

    Public Sub AddItem(ItemValueSet As Object, ItemCaptionSet As String, ItemToolTipTextSet As String, CheckedSet As Boolean)
        Dim listItem As New ListViewItem
        listItem.Font = DefaultSettings.DefaultFont
        listItem.Checked = CheckedSet
        listItem.Tag = ItemValueSet
        listItem.Text = ItemCaptionSet
        listItem.ToolTipText = ItemToolTipTextSet
        Items.Add(listItem)
        ' A width of -1 resizes the column to its widest item, so long captions stay readable
        ' after each add.
        Columns(0).Width = -1
    End Sub

    Private Sub DRARODORListViewSingleColumnChecked_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    End Sub

End Class
