''' <summary>
''' Continuous progress bar from 0 to 100 that starts empty and fills its cell, with 2-pixel top and
''' bottom margins.
''' </summary>
Public Class DRARODORProgressBar : Inherits ProgressBar

    Public Sub New()
        Minimum = 0
        Maximum = 100
        Value = 0
        Style = ProgressBarStyle.Continuous
        Margin = New Padding(0, 2, 0, 2)
        Dock = DockStyle.Fill
    End Sub

End Class
