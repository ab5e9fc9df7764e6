''' <summary>
''' Button in the shared default font with the given text, visual-style background and a 4-pixel
''' margin.
''' </summary>
Public Class DRARODORButton : Inherits Button

    Public Sub New(textSet As String)
        Font = DefaultSettings.DefaultFont
        Text = textSet
        UseVisualStyleBackColor = True
        Margin = New Padding(4)
    End Sub

End Class
