' Dialog for two address lists, own email addresses and addresses excluded from auto detection,
' kept as plain text files under DRARODOR.LocalPath. On load it sets localised captions and
' version info, reads both files into the fields and text boxes, and works out the path of a
' shared XML file under DRARODOR.ServerPath. OK copies the text boxes back into the fields and
' overwrites both files; Cancel closes without writing. The server buttons write the current text
' boxes to that XML file or fill the text boxes from it. Values loaded from the server reach the
' local files only when OK is pressed afterwards.
Option Explicit On

Imports System.Text
Imports System.Xml
Imports DRARODORGlobalsHelper

Namespace TorveTra
Public Class FrmArchiveSettings
    ''' <summary>
    ''' Raw text of the own-addresses file, written back unchanged by SaveData; empty when the file
    ''' is missing.
    ''' </summary>
    Private m_OwnEmailAddresses As String
    Public Const constSettingsFileNameEmailAddrOwn As String = "DRARODORArchiv_EmailAddrOwn.ini"

    Private m_NotAutoAddresses As String
    Public Const constSettingsFileNameEmailAddrNoAutoDetect As String = "DRARODORArchiv_EmailAddrNoAutoDetect.ini"

    ''' <summary>
    ''' Set only at the end of the Load handler, so both server buttons depend on Load having run
    ''' first.
    ''' </summary>
    Private m_ServerSettingsFilePath As String

    Private Sub FrmArchiveSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = DRARODOR.GetResourceString("ui.frmArchiveSettings.header")
        Me.GbAddresses.Text = DRARODOR.GetResourceString("ui.frmArchiveSettings.groupAddresses")
        Me.LblOwnEmailAddresses.Text = DRARODOR.GetResourceString("ui.frmArchiveSettings.ownAddressesHeader")
        Me.LblNotAutoAddresses.Text = DRARODOR.GetResourceString("ui.frmArchiveSettings.notAutoAddressesHeader")
        Me.LblInfo.Text = DRARODOR.GetResourceString("ui.frmArchiveSettings.addressesInfo")
        Me.CmdSaveToServer.Text = DRARODOR.GetResourceString("ui.frmArchiveSettings.cmdSaveToServer")
        Me.CmdLoadFromServer.Text = DRARODOR.GetResourceString("ui.frmArchiveSettings.cmdLoadFromServer")
        Me.CmdOk.Text = DRARODOR.GetResourceString("ui.action.ok")
        Me.CmdCancel.Text = DRARODOR.GetResourceString("ui.action.cancel")

        Me.TsslPath.Text = DRARODOR.LocalPath

        ' Shows the assembly version and the last write time of the dll named after the assembly
        ' in DRARODOR.AppPath.
        Me.TsslVersion.Text = DRARODOR.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString & _
        " (" & System.IO.File.GetLastWriteTime(DRARODOR.AppPath + "\" + My.Application.Info.AssemblyName + ".dll").ToString & ")"

        ReadData()
        Me.TbOwnEmailAddresses.Text = m_OwnEmailAddresses
        Me.TbNotAutoAddresses.Text = m_NotAutoAddresses

        Me.m_ServerSettingsFilePath = DRARODOR.ServerPath + "\" + "WelleRex.Archiv.Server.XML"
        ' Loading from the server is offered only when the XML file exists; CmdSaveToServer_Click
        ' re-checks this after writing.
        Me.CmdLoadFromServer.Enabled = My.Computer.FileSystem.FileExists(Me.m_ServerSettingsFilePath)
    End Sub

    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        m_OwnEmailAddresses = Me.TbOwnEmailAddresses.Text
        m_NotAutoAddresses = Me.TbNotAutoAddresses.Text
        ' Persists the text boxes as they stand, including any values just loaded from the server.
        SaveData()
        Me.Close()
    End Sub

    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub

    Private Sub ReadData()
        Dim FilePath As String

        m_OwnEmailAddresses = ""
        FilePath = DRARODOR.LocalPath + "\" + FrmArchiveSettings.constSettingsFileNameEmailAddrOwn
        ' A missing file yields an empty string, so the first opening shows empty boxes.
        If (System.IO.File.Exists(FilePath)) Then
            m_OwnEmailAddresses = System.IO.File.ReadAllText(FilePath)
        End If

        m_NotAutoAddresses = ""
        FilePath = DRARODOR.LocalPath + "\" + FrmArchiveSettings.constSettingsFileNameEmailAddrNoAutoDetect
        If (System.IO.File.Exists(FilePath)) Then
            m_NotAutoAddresses = System.IO.File.ReadAllText(FilePath)
        End If
    End Sub

    Private Sub SaveData()
        Dim FilePath As String

        FilePath = DRARODOR.LocalPath + "\" + FrmArchiveSettings.constSettingsFileNameEmailAddrOwn
        ' WriteAllText creates or replaces the file, so an empty text box leaves an empty file in
        ' place rather than removing it.
        System.IO.File.WriteAllText(FilePath, m_OwnEmailAddresses)

        FilePath = DRARODOR.LocalPath + "\" + FrmArchiveSettings.constSettingsFileNameEmailAddrNoAutoDetect
        System.IO.File.WriteAllText(FilePath, Me.m_NotAutoAddresses)

    End Sub

    Private Sub CmdSaveToServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSaveToServer.Click
        Dim xmlWriter As XmlTextWriter
        Dim en As Encoding

        '-----Create a new XML file to be saved in.-----
        en = New System.Text.UnicodeEncoding()

        ' Deleting first means the new document never mixes with old content.
        If My.Computer.FileSystem.FileExists(m_ServerSettingsFilePath) Then
            My.Computer.FileSystem.DeleteFile(m_ServerSettingsFilePath)
        End If

        ' UnicodeEncoding makes the writer produce UTF-16 and name that encoding in the XML
        ' declaration.
        xmlWriter = New XmlTextWriter(m_ServerSettingsFilePath, en)

        '-----And here is how to populate the XML file.-----
        xmlWriter.Formatting = Formatting.Indented
        xmlWriter.Indentation = 4
        Try
        xmlWriter.WriteStartDocument()
        xmlWriter.WriteStartElement("WelleRexEmailSettings")
        xmlWriter.WriteAttributeString("version", "1.0")

        ' Takes the text boxes directly, so edits not yet confirmed with OK go to the server as
        ' well.
        xmlWriter.WriteElementString("own_email_addresses", Me.TbOwnEmailAddresses.Text)
        xmlWriter.WriteElementString("not_auto_addresses", Me.TbNotAutoAddresses.Text)


        xmlWriter.WriteEndElement()

        Finally
            ' Releases the file even when writing throws, so the next save or load can open it.
            xmlWriter.Close()
        End Try

        Me.CmdLoadFromServer.Enabled = My.Computer.FileSystem.FileExists(m_ServerSettingsFilePath)

    End Sub

    Private Sub CmdLoadFromServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdLoadFromServer.Click
        Dim reader As XmlReader
        Dim version As String

        version = "0.0"
        ' Without the file, the text boxes keep their current contents.
        If Not My.Computer.FileSystem.FileExists(m_ServerSettingsFilePath) Then
            Exit Sub
        End If

        reader = New XmlTextReader(m_ServerSettingsFilePath)

        Try
        ' Reads node by node, acting only on element nodes with known names; any other elements in
        ' the file are ignored.
        Do While (reader.Read())
            Select Case reader.NodeType
                Case XmlNodeType.Element
                    Select Case reader.Name
                        Case "WelleRexEmailSettings"
                            If reader.AttributeCount > 0 Then
                                If (reader.MoveToAttribute("version")) Then
                                    version = reader.Value
                                End If
                            End If
                        Case "own_email_addresses"
                            ' ReadElementContentAsString returns the element's text and moves the
                            ' reader past its end tag.
                            Me.TbOwnEmailAddresses.Text = reader.ReadElementContentAsString()
                        Case "not_auto_addresses"
                            Me.TbNotAutoAddresses.Text = reader.ReadElementContentAsString()
                    End Select
            End Select
        Loop
        Finally
            ' Closes the file even if the XML is malformed and Read throws.
            reader.Close()
        End Try

    End Sub

End Class
End Namespace
