Imports System.IO

''' <summary>
''' DRARODOR.Utils.TextEncodedFile: Text für die Zwischenablage.
''' </summary>
Public Class TextEncodedFileTests

    <Fact>
    Public Sub Encode_KnownFile_GivesHeaderLinesAndBase64InLinesOf76()
        ' Sixty bytes encode to 80 Base64 characters (60 / 3 × 4), so the body must break into one
        ' line of 76 characters and a second line of the remaining 4.
        Dim content = Enumerable.Range(0, 60).Select(Function(i) CByte(i)).ToArray()
        ' The file name holds a CR LF pair; the expected header shows each of the two line-break
        ' characters as a space, so a header value stays on one line.
        Dim headers As New Dictionary(Of String, String) From {{"fileName", "Angebot" & vbCrLf & "Meier.msg"}, {"contentType", "application/vnd.ms-outlook"}}

        Using stream As New MemoryStream(content), encoded As New DRARODOR.Utils.TextEncodedFile(stream, headers)
            Dim text = encoded.Encode()

            Dim base64 = Convert.ToBase64String(content)
            ' Expected layout: begin marker, the headers in dictionary order, then length, one
            ' empty line, the Base64 lines and the end marker, every line ending in CR LF.
            Assert.Equal("-----BEGIN DRARODOR TEXT ENCODED FILE-----" & vbCrLf &
                         "fileName: Angebot  Meier.msg" & vbCrLf &
                         "contentType: application/vnd.ms-outlook" & vbCrLf &
                         "length: 60" & vbCrLf &
                         vbCrLf &
                         base64.Substring(0, 76) & vbCrLf & base64.Substring(76) & vbCrLf &
                         "-----END DRARODOR TEXT ENCODED FILE-----" & vbCrLf, text)
        End Using
    End Sub

End Class
