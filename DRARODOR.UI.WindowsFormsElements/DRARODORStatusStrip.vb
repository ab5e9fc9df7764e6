' Status bar docked to the bottom of its parent, showing panels instead of a single text line.
Imports System.Windows.Forms

Public Class DRARODORStatusStrip : Inherits StatusBar

    Public Sub New()
        Font = DefaultSettings.StatusBarFont
        Anchor = AnchorStyles.Left Or AnchorStyles.Right
        Dock = DockStyle.Bottom
        ShowPanels = True
    End Sub

End Class
