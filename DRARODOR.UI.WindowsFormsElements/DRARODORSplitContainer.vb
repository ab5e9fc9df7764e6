''' <summary>
''' Split container that fills its container. The splitter distance is set before the minimum sizes,
''' so the given sizes are valid for the start size (e.g. 1000 wide: 240 | min 80 / min 360).
''' </summary>
Public Class DRARODORSplitContainer : Inherits SplitContainer

    Public Sub New(widthSet As Integer, heightSet As Integer, orientationSet As Orientation, panel1MinSizeSet As Integer, panel2MinSizeSet As Integer, splitterDistanceSet As Integer)
        Size = New Size(widthSet, heightSet)
        Orientation = orientationSet
        SplitterDistance = splitterDistanceSet
        Panel1MinSize = panel1MinSizeSet
        Panel2MinSize = panel2MinSizeSet
        Padding = New Padding(0)
        Margin = New Padding(0)
        Dock = DockStyle.Fill
    End Sub

End Class
