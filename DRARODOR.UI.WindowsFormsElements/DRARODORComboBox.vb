''' <summary>
''' Combo box in the shared default font, stretched horizontally between its cell's edges, with a
''' 4-pixel margin.
''' </summary>
Public Class DRARODORComboBox : Inherits ComboBox

    Public Sub New()
        Font = DefaultSettings.DefaultFont
        Anchor = AnchorStyles.Left Or AnchorStyles.Right
        Margin = New Padding(4)
    End Sub

End Class
