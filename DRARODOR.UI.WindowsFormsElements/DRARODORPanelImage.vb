' Panel that shows one image centered without scaling, with no border or outer margin.
Imports System.Drawing
Imports System.Windows.Forms

Public Class DRARODORPanelImage : Inherits DRARODORPanel

    Public Sub New(backgroundImageSet As Image)
        Margin = New Padding(0)
        BorderStyle = BorderStyle.None
        BackgroundImageLayout = ImageLayout.Center
        BackgroundImage = backgroundImageSet
    End Sub

End Class
