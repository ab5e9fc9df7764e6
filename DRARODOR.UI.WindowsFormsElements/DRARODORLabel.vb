''' <summary>
''' Label that fills its cell with no padding or margin and shows the given text in the shared font
''' with the given alignment; AutoSize is off, so the cell decides its size.
''' </summary>
Public Class DRARODORLabel : Inherits Label

    Public Sub New(textSet As String, textAlignSet As ContentAlignment)
        Font = DefaultSettings.DefaultFont
        AutoSize = False
        Text = textSet
        TextAlign = textAlignSet
        Padding = New Padding(0)
        Margin = New Padding(0)
        Dock = DockStyle.Fill
    End Sub

End Class
