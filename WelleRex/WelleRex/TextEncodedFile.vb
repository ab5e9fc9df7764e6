Imports System.IO

Namespace DRARODOR.Utils
''' <summary>
''' Packs a file and its header fields into plain text, so it can travel through the clipboard:
''' a begin line, one "name: value" line per header field plus the length in bytes, an empty line,
''' the file content as Base64 in lines of 76 characters and an end line.
''' </summary>
Public Class TextEncodedFile
    Implements IDisposable

    Public Const BeginLine As String = "-----BEGIN DRARODOR TEXT ENCODED FILE-----"
    Public Const EndLine As String = "-----END DRARODOR TEXT ENCODED FILE-----"

#Region "Members"
    Private m_stream As Stream
    Private ReadOnly m_headers As Dictionary(Of String, String)
#End Region

#Region "Constructors"
    ''' <summary>
    ''' The stream stays the caller's; it is read from its current position on Encode and not closed.
    ''' </summary>
    Public Sub New(streamSet As Stream, headersSet As Dictionary(Of String, String))
        m_stream = streamSet
        m_headers = If(headersSet, New Dictionary(Of String, String))
    End Sub
#End Region

#Region "Methods"
    Public Function Encode() As String
        Dim content As Byte()
        Using ms As New MemoryStream()
            m_stream.CopyTo(ms)
            content = ms.ToArray()
        End Using

        Dim sb As New System.Text.StringBuilder()
        sb.Append(BeginLine).Append(vbCrLf)
        For Each header In m_headers
            ' Zeilenumbrüche im Wert würden den Kopf beenden
            sb.Append(header.Key).Append(": ").Append(If(header.Value, "").Replace(vbCr, " ").Replace(vbLf, " ")).Append(vbCrLf)
        Next
        sb.Append("length: ").Append(content.Length).Append(vbCrLf)
        sb.Append(vbCrLf)
        sb.Append(Convert.ToBase64String(content, Base64FormattingOptions.InsertLineBreaks)).Append(vbCrLf)
        sb.Append(EndLine).Append(vbCrLf)
        Return sb.ToString()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_stream = Nothing
    End Sub
#End Region

End Class
End Namespace
