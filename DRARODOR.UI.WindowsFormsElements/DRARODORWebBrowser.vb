''' <summary>
''' A WebBrowser that fills its container on all four anchors, with no padding or margin, and uses
''' the shared default font.
''' </summary>
Public Class DRARODORWebBrowser
    Inherits WebBrowser

    Public Sub New()
        Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Padding = New Padding(0)
        Margin = New Padding(0, 0, 0, 0)
        Font = DefaultSettings.DefaultFont
    End Sub
End Class
