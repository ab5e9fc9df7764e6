' Copies an Outlook attachment's display name, file name and size into fields, then writes them as
' XML elements. ReadFromOutlookAttachment should run first, otherwise empty strings and a zero
' size are written.
Namespace WelleRex
Public Class COAEmailAttachmentDataForArchiving
    Private m_displayName As String = ""
    Private m_fileName As String = ""
    Private m_size As Long = 0

    ''' <summary>
    ''' Returns False if any property read throws; fields set before the failure keep their new
    ''' values.
    ''' </summary>
    Public Function ReadFromOutlookAttachment(ea As Microsoft.Office.Interop.Outlook.Attachment) As Boolean
        Dim result As Boolean = False

        Try
            m_displayName = ea.DisplayName
            m_fileName = ea.FileName
            m_size = ea.Size

            result = True

        Catch ex As Exception
            ' Fehler

        End Try

        Return result

    End Function

    Public Sub WriteAsElementsToXmlWriter(ByRef Xtw As Xml.XmlTextWriter)

        Xtw.WriteElementString("display_name", m_displayName)
        Xtw.WriteElementString("file_name", m_fileName)
        Xtw.WriteElementString("size", m_size)

    End Sub

End Class
End Namespace
