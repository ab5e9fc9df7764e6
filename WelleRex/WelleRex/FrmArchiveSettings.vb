' Edits two lists of email addresses for the archive: the user's own addresses and addresses
' excluded from automatic detection. On load, the form labels its controls from resource strings.
' It then reads both lists from text files in the local folder into the fields and copies them
' into the text boxes. OK copies the boxes back into the fields and writes both local files;
' Cancel closes without writing. A shared XML file in the server folder holds the same two lists,
' written and read straight from the text boxes, so the local files change only when OK is
' pressed.
Imports DRARODORGlobalsHelper

Namespace WelleRex
Public Class FrmArchiveSettings
    ''' <summary>
    ''' Each list is kept as the whole file text, so any separators or line breaks the user typed
    ''' are stored unchanged.
    ''' </summary>
    Private m_OwnEmailAddresses As String
    Private m_NotAutoAddresses As String
    Private m_ServerSettingsFilePath As String

    ''' <summary>
    ''' Public names joined to the local folder path by ReadData and SaveData.
    ''' </summary>
    Public Const constSettingsFileNameEmailAddrOwn As String = "DRARODORArchiv_EmailAddrOwn.ini"
    Public Const constSettingsFileNameEmailAddrNoAutoDetect As String = "DRARODORArchiv_EmailAddrNoAutoDetect.ini"

    Private Sub FrmArchiveSettings_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = Color.White

        Me.Text = DRARODORGlob.GetResourceString("ui.frmArchiveSettings.header")
        GbAddresses.Text = DRARODORGlob.GetResourceString("ui.frmArchiveSettings.groupAddresses")
        LblOwnEmailAddresses.Text = DRARODORGlob.GetResourceString("ui.frmArchiveSettings.ownAddressesHeader")
        LblNotAutoAddresses.Text = DRARODORGlob.GetResourceString("ui.frmArchiveSettings.notAutoAddressesHeader")
        LblInfo.Text = DRARODORGlob.GetResourceString("ui.frmArchiveSettings.addressesInfo")
        CmdSaveToServer.Text = DRARODORGlob.GetResourceString("ui.frmArchiveSettings.cmdSaveToServer")
        CmdLoadFromServer.Text = DRARODORGlob.GetResourceString("ui.frmArchiveSettings.cmdLoadFromServer")
        CmdOk.Text = DRARODORGlob.GetResourceString("ui.action.ok")
        CmdCancel.Text = DRARODORGlob.GetResourceString("ui.action.cancel")

        TsslPath.Text = DRARODORGlob.DrarodorApp.DrarodorLocalPath

        ' The version label combines the assembly version with the last write time of the DLL in
        ' the add-in's app path.
        TsslVersion.Text = DRARODORGlob.GetResourceString("ui.ribbon.group.info.label.version") & ": " _
            & My.Application.Info.Version.ToString & " (" & System.IO.File.GetLastWriteTime(DRARODORGlob.AddInData.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString & ")"

        ReadData()

        TbOwnEmailAddresses.Text = m_OwnEmailAddresses
        TbNotAutoAddresses.Text = m_NotAutoAddresses

        ' The server path is set once here and reused by both server buttons; loading is offered
        ' only when the file already exists.
        m_ServerSettingsFilePath = DRARODORGlob.DrarodorApp.DrarodorServerPath & "\WelleRex.Archiv.Server.XML"
        CmdLoadFromServer.Enabled = My.Computer.FileSystem.FileExists(m_ServerSettingsFilePath)
    End Sub

    Private Sub CmdOk_Click(sender As System.Object, e As System.EventArgs) Handles CmdOk.Click
        m_OwnEmailAddresses = TbOwnEmailAddresses.Text
        m_NotAutoAddresses = TbNotAutoAddresses.Text

        ' SaveData writes the fields, not the boxes, so the fields must be refreshed first.
        SaveData()

        Me.Close()
    End Sub

    Private Sub CmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub

    Private Sub ReadData()
        Dim filePath As String

        ' A missing file leaves the list empty rather than raising an error.
        m_OwnEmailAddresses = ""
        filePath = DRARODORGlob.DrarodorApp.DrarodorLocalPath & "\" & constSettingsFileNameEmailAddrOwn
        If System.IO.File.Exists(filePath) Then
            m_OwnEmailAddresses = System.IO.File.ReadAllText(filePath)
        End If

        m_NotAutoAddresses = ""
        filePath = DRARODORGlob.DrarodorApp.DrarodorLocalPath & "\" & constSettingsFileNameEmailAddrNoAutoDetect
        If System.IO.File.Exists(filePath) Then
            m_NotAutoAddresses = System.IO.File.ReadAllText(filePath)
        End If
    End Sub

    Private Sub SaveData()
        ' WriteAllText creates or overwrites each file, so an empty box produces an empty file.
        System.IO.File.WriteAllText(DRARODORGlob.DrarodorApp.DrarodorLocalPath & "\" & constSettingsFileNameEmailAddrOwn, m_OwnEmailAddresses)
        System.IO.File.WriteAllText(DRARODORGlob.DrarodorApp.DrarodorLocalPath & "\" & constSettingsFileNameEmailAddrNoAutoDetect, m_NotAutoAddresses)
    End Sub

    Private Sub CmdSaveToServer_Click(sender As System.Object, e As System.EventArgs) Handles CmdSaveToServer.Click
        Dim utf8Encoder As New System.Text.UnicodeEncoding

        ' Any earlier server file is removed before the writer creates a new one.
        If (My.Computer.FileSystem.FileExists(m_ServerSettingsFilePath)) Then
            My.Computer.FileSystem.DeleteFile(m_ServerSettingsFilePath)
        End If

        ' The writer encodes with UnicodeEncoding; the whole document has one root element holding
        ' a version attribute and the two lists.
        Dim xmlWrt As New System.Xml.XmlTextWriter(m_ServerSettingsFilePath, utf8Encoder)
        xmlWrt.Formatting = System.Xml.Formatting.Indented
        xmlWrt.Indentation = 4

        Try
        xmlWrt.WriteStartDocument()

        'erstmal allgemeine infos schreiben
        xmlWrt.WriteStartElement("WelleRexEmailSettings")
        xmlWrt.WriteAttributeString("version", "1.0")

        xmlWrt.WriteElementString("own_email_addresses", TbOwnEmailAddresses.Text)
        xmlWrt.WriteElementString("not_auto_addresses", TbNotAutoAddresses.Text)

        'Ende Element <WelleRexEmailSettings>
        xmlWrt.WriteEndElement()

        Finally
            ' Closing in Finally releases the file even if a write fails partway.
            xmlWrt.Close()
        End Try

        ' Checking again enables loading once a server file has been written.
        CmdLoadFromServer.Enabled = My.Computer.FileSystem.FileExists(m_ServerSettingsFilePath)
    End Sub

    Private Sub CmdLoadFromServer_Click(sender As System.Object, e As System.EventArgs) Handles CmdLoadFromServer.Click

        If (My.Computer.FileSystem.FileExists(m_ServerSettingsFilePath)) Then
            Dim settingsReader As System.Xml.XmlReader

            ' With no XmlResolver set, the reader doesn't fetch external resources that the file
            ' refers to.
            settingsReader = New System.Xml.XmlTextReader(m_ServerSettingsFilePath) With {.XmlResolver = Nothing}

            Try
            Dim tempValue As String

            While settingsReader.Read
                Select Case settingsReader.NodeType
                    Case System.Xml.XmlNodeType.Element
                        Select Case settingsReader.Name
                            Case "WelleRexEmailSettings"
                                If settingsReader.AttributeCount > 0 AndAlso settingsReader.MoveToAttribute("version") Then
                                    tempValue = settingsReader.Value
                                End If

                            Case "own_email_addresses"
                                ' Only elements found in the file replace box text; a missing
                                ' element leaves that box as it was, and nothing is saved locally
                                ' until OK.
                                TbOwnEmailAddresses.Text = settingsReader.ReadElementContentAsString
                            Case "not_auto_addresses"
                                TbNotAutoAddresses.Text = settingsReader.ReadElementContentAsString

                        End Select
                End Select
            End While

            Finally
                settingsReader.Close()
            End Try
        End If

    End Sub
End Class
End Namespace
