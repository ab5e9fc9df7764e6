Public Class DRARODORTextBox : Inherits TextBox

    Public Sub New()
        Font = DefaultSettings.DefaultFont
        ' Stretched to the cell width; the cell centres the single-line box vertically.
        Anchor = AnchorStyles.Left Or AnchorStyles.Right
        Margin = New Padding(4)
    End Sub

End Class
