' Reads mail-job input files from the path given to the constructor. ReadXmlFile walks a MailJobs
' document and builds one MailJobData per child node. ReadStatusMailContentData deserializes a
' single MailJobStatusMailContentData file and then deletes it. The path is the only state, fixed
' at construction; the parameterless constructor leaves it unset.
Imports System.Xml
Imports System.Xml.Serialization
Imports DRARODORGlobalsHelper

Namespace WelleRex
    Public Class MailJobXmlImporter
        Private filePath As String
        Public Sub New()
        End Sub
        Public Sub New(path As String)
            filePath = path
        End Sub

        Public Function ReadXmlFile() As List(Of MailJobData)
            Dim retVal As List(Of MailJobData) = New List(Of MailJobData)
            Dim xmlDoc As XmlDocument = New XmlDocument()
            xmlDoc.Load(Me.filePath)
            Dim xmlRoot As XmlNode
            ' Only top-level element nodes named MailJobs are taken as the root; the XML
            ' declaration and document-level comments are skipped.
            For Each xnChild As XmlNode In xmlDoc.ChildNodes
                If xnChild.NodeType = XmlNodeType.Element Then
                    If xnChild.Name = "MailJobs" Then
                        xmlRoot = xnChild
                    End If
                End If
            Next
            ' Every child node of MailJobs, whatever its node type, is handed to the MailJobData
            ' constructor in document order.
            For Each xn As XmlNode In xmlRoot.ChildNodes
                retVal.Add(New MailJobData(xn))
            Next
            Return retVal
        End Function
        ''' <summary>
        ''' Lesen der Statusmail-Datei  mit den Auftragsdaten
        ''' </summary>
        ''' <returns></returns>
        Friend Function ReadStatusMailContentData() As MailJobStatusMailContentData
            ' Callers receive an object with default field values when the file is missing, when
            ' no path was set, or when reading or deserializing throws.
            Dim retVal As New MailJobStatusMailContentData
            Try
                If IO.File.Exists(filePath) Then
                    Dim infoSerializer As New XmlSerializer(GetType(MailJobStatusMailContentData))
                    ' The Using block closes the stream before the delete below, since the file
                    ' cannot be removed while this handle holds it open.
                    Using fs As New IO.FileStream(filePath, IO.FileMode.Open)
                        retVal = infoSerializer.Deserialize(fs)
                    End Using
                    ' Reached only after a successful read, so each file is consumed once; if
                    ' Deserialize throws, the file stays in place and a later call reads it again.
                    IO.File.Delete(filePath)
                End If
            Catch ex As Exception
                ' The exception is logged as a critical error and swallowed, so the method still
                ' returns the default instance.
                DRARODORGlob.WriteLog("MailJobXmlImporter.ReadStatusMailContentData Fehler beim Auslesen der Datendatei: " & ex.Message, DRARODORGlob.LogIDs.CritError)
            End Try
            Return retVal
        End Function

    End Class
End Namespace
