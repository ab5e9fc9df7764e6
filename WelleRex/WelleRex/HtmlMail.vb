' Reads an HTML file and returns its body element as text; the path constructor loads the file at
' once.
Imports System.IO
Imports System.Security.Policy

Namespace WelleRex
Public Class HtmlMail
    Private filePath As String
    Private htmlContent As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal path As String)
        Me.filePath = path
        Me.LoadHtml()
    End Sub

    Public Sub LoadHtml()
        Me.htmlContent = My.Computer.FileSystem.ReadAllText(filePath)
    End Sub

    Public Function GetBody() As String
        ' InStr and Mid are 1-based; adding 7, the length of "</body>", makes the slice end after
        ' the closing tag.
        Dim bodyIndex As Integer = InStr(htmlContent, "<body")
        Dim bodyLengthIndex As Integer = InStr(htmlContent, "</body>") + 7 - bodyIndex
        Return Mid(htmlContent, bodyIndex, bodyLengthIndex)
    End Function

End Class
End Namespace
