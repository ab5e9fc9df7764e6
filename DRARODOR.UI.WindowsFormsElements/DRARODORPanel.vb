''' <summary>
''' Borderless panel that fills its container with no padding or margin.
''' </summary>
Public Class DRARODORPanel : Inherits Panel

    Public Sub New()
        Padding = New Padding(0)
        Margin = New Padding(0)
        BorderStyle = BorderStyle.None
        Dock = DockStyle.Fill
    End Sub

End Class
