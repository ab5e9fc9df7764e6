''' <summary>
''' Holds the paths, configuration flags and localized UI strings for the process, and loads them in
''' two stages. The constructor fixes the application path and the per-instance AppData path from
''' the assembly location and an optional config.ini, and it prepares the built-in default strings.
''' Initialize must run next: it reads or creates the XML config, asks for the local DRARODOR folder
''' when none is known, creates the data, log, temp and resource folders, and loads the language
''' file. Values move between that file and the private fields only through ReadConfig and
''' CreateConfigFile, and the permission flags and the last check date travel as one AES-encrypted
''' attribute. Until Initialize has loaded the strings, GetResourceString returns the resource id
''' itself.
''' </summary>
Public Class DRARODORGlobals
    ''' <summary>
    ''' Feature codes for CheckFunctionAvailible, which allows all three only when the installation
    ''' is complete.
    ''' </summary>
    Public Enum COAAction
        COA_FT_AddBoilerPlateText = 31
        COA_FT_AddCustomerAddress = 32
        COA_FT_AddSupplierAddress = 33
    End Enum

#Region "Konstante"
    ''' <summary>
    ''' Ids for lookups through GetResourceString; each one has a German default registered in
    ''' FillDefaultlanguageResources, and that default is added to the language file when the file
    ''' lacks the id.
    ''' </summary>
    Public Const COA_Rs_RibBoilerPlateTexts As String = "ui.ribbon.boilerPlateTexts"
    Public Const COA_Rs_RibBoilerPlateTextInsert As String = "ui.ribbon.boilerPlateTextInsert"
    Public Const COA_Rs_RibBoilerPlateTextInsertToolTip As String = "ui.ribbon.boilerPlateTextInsert.toolTip"
    Public Const COA_Rs_RibCustomerAddressInsert As String = "ui.ribbon.customerAddressInsert"
    Public Const COA_Rs_RibCustomerAddressInsertToolTip As String = "ui.ribbon.customerAddressInsert.toolTip"
    Public Const COA_Rs_RibSupplierAddressInsert As String = "ui.ribbon.supplierAddressInsert"
    Public Const COA_Rs_RibSupplierAddressInsertToolTip As String = "ui.ribbon.supplierAddressInsert.toolTip"
    Public Const COA_Rs_RibBoilerPlateTextsImport As String = "ui.ribbon.boilerPlateTextsImport"
    Public Const COA_Rs_RibBoilerPlateTextsImportToolTip As String = "ui.ribbon.boilerPlateTextsImport.toolTip"
    Public Const COA_Rs_RibHelp As String = "ui.ribbon.help"
    Public Const COA_Rs_RibAbout As String = "ui.ribbon.about"
    Public Const COA_Rs_RibAboutToolTip As String = "ui.ribbon.toolTip"
    Public Const COA_Rs_RibGroupInfo As String = "ui.ribbon.group.info"
    Public Const COA_Rs_RibLblVersion As String = "ui.ribbon.group.info.label.version"
    Public Const COA_Rs_CmdOk As String = "ui.action.ok"
    Public Const COA_Rs_CmdCancel As String = "ui.action.cancel"
    Public Const COA_Rs_FunctionNotAvailible As String = "ui.message.functionNotAvailible"
    Public Const COA_Rs_FrmInfoHeader As String = "ui.frmInfo.header"
    Public Const COA_Rs_FrmInfoVersion As String = "ui.frmInfo.detail.version"
    Public Const COA_Rs_FrmInfoDate As String = "ui.frmInfo.detail.date"
    Public Const COA_Rs_FrmInfoInstance As String = "ui.frmInfo.detail.instance"
    Public Const COA_Rs_FrmInfoAppPath As String = "ui.frmInfo.detail.appPath"
    Public Const COA_Rs_FrmInfoDrarodorPath As String = "ui.frmInfo.detail.drarodorPath"
    Public Const COA_Rs_FrmInfoConffigPath As String = "ui.frmInfo.detail.configurationPath"
    Public Const COA_Rs_Postbox As String = "ui.text.postbox"
    Public Const COA_Rs_BoilerPlatesTextsImportDone As String = "ui.message.boilerplates.import.done"
    Public Const COA_Rs_BoilerPlatesTextsImportInfo As String = "ui.message.boilerplates.import.info"
    Public Const COA_Rs_BoilerPlatesTextsImportAskDo As String = "ui.message.boilerplates.import.askdo"
    Public Const COA_Rs_BoilerPlatesTextsImportProgressHeader As String = "ui.progress.boilerplates.import.header"
    Public Const COA_Rs_BoilerPlatesTextsImportProgressSubHeader As String = "ui.progress.boilerplates.import.subheader"
    Public Const COA_Rs_BoilerPlatesTextsImportProgressCountMask As String = "ui.progress.boilerplates.import.mask.count"
    Public Const COA_Rs_BoilerPlatesTextsImportProgressTimeMask As String = "ui.progress.boilerplates.import.mask.speed"
    Public Const COA_Rs_BoilerPlatesTextsImportResultStart As String = "ui.massage.boilerplates.import.done.start"
    Public Const COA_Rs_BoilerPlatesTextsImportResultOneImported As String = "ui.massage.boilerplates.import.done.imported.one"
    Public Const COA_Rs_BoilerPlatesTextsImportResultImported As String = "ui.massage.boilerplates.import.done.imported.multi"
    Public Const COA_Rs_BoilerPlatesTextsImportResultOneNotImported As String = "ui.massage.boilerplates.import.done.notimported.one"
    Public Const COA_Rs_BoilerPlatesTextsImportResultNotImported As String = "ui.massage.boilerplates.import.done.notimported.multi"
    ''' <summary>
    ''' Written as the version attribute of the config root element; ReadConfig never reads it back.
    ''' </summary>
    Public Const COA_ConfigVersion As String = "1.0"

#End Region

#Region "Variable"
    Private m_IsInitalized As Boolean
    ''' <summary>
    ''' True only while Initialize is running, so callers can tell a half-built state from a
    ''' finished one.
    ''' </summary>
    Private m_InitalizeRunning As Boolean
    ''' <summary>
    ''' Set by ReadConfig: it stays True unless the stored addin_path equals the current application
    ''' path, and while True it makes CheckConfigFile rewrite the config.
    ''' </summary>
    Private m_MustWriteConfig As Boolean
    Private m_SystemLanguageShort As String
    Private m_AppPath As String
    Private m_AppDataPath As String
    Private m_ConfigFilePath As String
    Private m_LogPath As String
    ''' <summary>
    ''' AskDrarodorPath sets 1 when a folder is chosen and -1 when the dialog is cancelled, and a
    ''' non-numeric stored value reads as 0; only a value above 0 lets Initialize build the folder
    ''' tree and load the strings.
    ''' </summary>
    Private m_ConfigState As Long

    Private m_DrarodorLocalPath As String
    Private m_DRARODORLocalDataPath As String
    Private m_DRARODORLocalTempPath As String
    Private m_DRARODORLocalResourcePath As String

    Private m_InstallationComplete As Boolean
    Private m_AddInAllowed As Boolean
    Private m_InquiryAllowed As Boolean
    Private m_NewsletterAllowed As Boolean
    Private m_ArchiveAllowed As Boolean
    Private m_LanguageId As String
    ''' <summary>
    ''' Date of the last installation check, also stored inside the encrypted version attribute;
    ''' Initialize compares it with today to decide whether the check is due.
    ''' </summary>
    Private m_LastCheckDate As Date

    ''' <summary>
    ''' Maps a resource id to its COALanguageResource; every LoadLanguageStrings call replaces the
    ''' whole table.
    ''' </summary>
    Private _LanguageResources As Hashtable
    ''' <summary>
    ''' Built-in pairs of id and default text, used to fill in any ids that the language file does
    ''' not contain.
    ''' </summary>
    Dim _DefaultLanguageResources As List(Of COADefaultLanguageResource)

    Private m_InstanceName As String
    Private m_ShowName As String

#End Region

#Region "Public Eigenschaften"
    Public ReadOnly Property IsInitalized As Boolean
        Get
            Return m_IsInitalized
        End Get
    End Property
    Public ReadOnly Property InitalizeRunning As Boolean
        Get
            Return m_InitalizeRunning
        End Get
    End Property
    Public ReadOnly Property InstallationComplete As Boolean
        Get
            Return m_InstallationComplete
        End Get
    End Property
    Public ReadOnly Property AddInAllowed As Boolean
        Get
            Return m_AddInAllowed
        End Get
    End Property

    Public ReadOnly Property AppPath As String
        Get
            Return m_AppPath
        End Get
    End Property

    Public ReadOnly Property AppDataPath As String
        Get
            Return m_AppDataPath
        End Get
    End Property

    Public ReadOnly Property LocalPath As String
        Get
            Return m_DrarodorLocalPath
        End Get
    End Property

    Public ReadOnly Property LocalDataPath As String
        Get
            Return m_DRARODORLocalDataPath
        End Get
    End Property

    Public ReadOnly Property LocalLogPath As String
        Get
            Return m_LogPath
        End Get
    End Property

    Public ReadOnly Property LocalTempPath As String
        Get
            Return m_DRARODORLocalTempPath
        End Get
    End Property

    Public ReadOnly Property ShowName As String
        Get
            Return m_ShowName
        End Get
    End Property
    Public ReadOnly Property InstanceName As String
        Get
            Return m_InstanceName
        End Get
    End Property

#End Region

#Region "public Funktionen"

    ''' <summary>
    ''' Needs no XML config: it only sets defaults, reads the optional config.ini next to the
    ''' assembly and creates the per-instance AppData folder, which must exist before Initialize
    ''' writes the config there.
    ''' </summary>
    Public Sub New()
        DRARODORGlobalsHelper.StartProtocol.Add(New ProtocolData("DRARODORGlobals.New Start"))
        m_IsInitalized = False
        m_InitalizeRunning = False
        m_InstanceName = "DRARODOR"
        m_ShowName = "DRARODOR"
        ' Two-letter language of the current culture, e.g. "de"; it only picks the folder dialog
        ' text, while m_LanguageId picks the resource strings.
        m_SystemLanguageShort = System.Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName
        ' CodeBase is a file URI, so Uri.LocalPath first turns it into a file system path, and the
        ' assembly's folder is then taken from that.
        m_AppPath = System.IO.Path.GetDirectoryName(New Uri(GetType(DRARODORGlobals).Assembly.CodeBase).LocalPath)
        ' Removes every trailing backslash, because InStr that starts at the last character finds
        ' one only when that character is a backslash: "C:\App\\" becomes "C:\App". The other path
        ' fields are trimmed the same way, so the code can always append "\name".
        Do While InStr(Len(m_AppPath), m_AppPath, "\") > 0
            m_AppPath = Left(m_AppPath, Len(m_AppPath) - 1)
        Loop

        ' Optional key=value file. Keys match without regard to case and quotes are stripped from
        ' values, so the line Instance = "Test" sets the instance name to Test; when a key appears
        ' twice, the later line wins.
        If (Not String.IsNullOrWhiteSpace(m_AppPath) AndAlso System.IO.File.Exists(m_AppPath & "\config.ini")) Then
            For Each fZeile In IO.File.ReadAllLines(m_AppPath & "\config.ini", System.Text.Encoding.Default)
                Dim fData() As String = fZeile.Split("=")
                If UCase(Trim(fData(0))) = UCase("Instance") Then
                    m_InstanceName = Replace(Trim(fData(1)), """", "")
                End If
                If UCase(Trim(fData(0))) = UCase("ShowName") Then
                    m_ShowName = Replace(Trim(fData(1)), """", "")
                End If
            Next
        End If

        ' Per-user roaming folder; a fixed subfolder and then a subfolder named after the instance
        ' are appended, so each instance keeps its own config and logs.
        m_AppDataPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Do While InStr(Len(m_AppDataPath), m_AppDataPath, "\") > 0
            m_AppDataPath = Left(m_AppDataPath, Len(m_AppDataPath) - 1)
        Loop
        m_AppDataPath = m_AppDataPath & "\DRARODOR GmbH\TellaLia"
        If (Not String.IsNullOrWhiteSpace(m_InstanceName)) Then
            m_AppDataPath = m_AppDataPath & "\" & m_InstanceName
        End If
        If Not IO.Directory.Exists(m_AppDataPath) Then System.IO.Directory.CreateDirectory(m_AppDataPath)

        m_ConfigFilePath = m_AppDataPath & "\TellaLia.xml"
        m_ConfigState = 0
        m_DrarodorLocalPath = ""
        m_MustWriteConfig = False
        m_InstallationComplete = False
        m_AddInAllowed = False
        m_InquiryAllowed = False
        m_NewsletterAllowed = False
        m_ArchiveAllowed = False
        m_LanguageId = "de"
        ' Default far in the past, so Initialize finds the monthly check due when the config holds
        ' no readable date.
        m_LastCheckDate = DateSerial(1990, 1, 1)

        m_DRARODORLocalDataPath = ""
        m_LogPath = ""
        m_DRARODORLocalTempPath = ""
        _LanguageResources = New Hashtable
        _DefaultLanguageResources = New List(Of COADefaultLanguageResource)
        ' The defaults are only listed here; LoadLanguageStrings merges them into
        ' _LanguageResources later, during Initialize.
        FillDefaultlanguageResources()
        DRARODORGlobalsHelper.StartProtocol.Add(New ProtocolData("DRARODORGlobals.New Ende"))
    End Sub
  
    ''' <summary>
    ''' Call it after the constructor and before any resource strings are used. It sets IsInitalized
    ''' even when no local folder is configured, and in that case no folders are created and no
    ''' strings are loaded.
    ''' </summary>
    Public Sub Initialize()
        ' Created up front, but used only when the monthly installation check is due.
        Dim fInstallChecker As New DRARODORInstallationChecker
        DRARODORGlobalsHelper.StartProtocol.Add(New ProtocolData("DRARODORGlobals.Initialize Start"))

        m_IsInitalized = False
        m_InitalizeRunning = True
        ' Can show the folder dialog and can rewrite the config before anything below runs.
        CheckConfigFile()

        ' A positive state means a local folder is known; with 0 or -1 the resource table stays
        ' empty and every lookup returns its id.
        If m_ConfigState > 0 Then
            m_DRARODORLocalDataPath = m_DrarodorLocalPath & "\data"
            ' The log folder sits under the per-instance AppData folder, while the data, temp and
            ' resource folders sit under the local DRARODOR folder.
            m_LogPath = m_AppDataPath & "\DRARODORLog"
            m_DRARODORLocalTempPath = m_DrarodorLocalPath & "\Temp"
            m_DRARODORLocalResourcePath = m_DrarodorLocalPath & "\Resources"

            ' Weitere Struktur aufbauen
            CheckDirectory(m_DRARODORLocalDataPath)
            ' Each folder is created only if it is missing, so running Initialize again is
            ' harmless.
            CheckDirectory(m_LogPath)
            CheckDirectory(m_DRARODORLocalTempPath)
            CheckDirectory(m_DRARODORLocalResourcePath)

            ' When defaults are missing, the language file is written back here, so the file
            ' exists after the first successful start.
            LoadLanguageStrings(m_DRARODORLocalResourcePath & "\TellaLiaLanguage.xml")

            ' Runs the check at most about once a month. If the last check was 40 days ago, that
            ' date plus one month is already past and the check runs; if it was 20 days ago, the
            ' date is still ahead and the check is skipped.
            If DateAdd(DateInterval.Month, 1, m_LastCheckDate) < Now.Date Then
                ' Gets the current flags and language id together with a fixed option string;
                ' CreateConfigFile below saves whatever the fields hold afterwards.
                fInstallChecker.CheckInstallation(m_InstallationComplete, m_AddInAllowed, m_InquiryAllowed, m_NewsletterAllowed, m_ArchiveAllowed, m_LanguageId, "/word_layout")
                ' Today is stored before the config is written, so the new date goes into the
                ' encrypted attribute and the next check waits another month.
                m_LastCheckDate = Now.Date
                CreateConfigFile()
            End If
        End If
        m_IsInitalized = True
        m_InitalizeRunning = False

        DRARODORGlobalsHelper.StartProtocol.Add(New ProtocolData("DRARODORGlobals.Initialize Ende"))
    End Sub

    ''' <summary>
    ''' Directory.CreateDirectory also creates any missing parent folders, so each path needs only
    ''' one call.
    ''' </summary>
    Private Sub CheckDirectory(PathToCheck As String)
        If (Not IO.Directory.Exists(PathToCheck)) Then
            System.IO.Directory.CreateDirectory(PathToCheck)
        End If
    End Sub

    ''' <summary>
    ''' The order matters: a missing file is first written with defaults and then read back like any
    ''' other file, and only after that is the local folder checked.
    ''' </summary>
    Private Sub CheckConfigFile()
        ' A freshly written file holds state 0 and an empty path, so on a first start the folder
        ' dialog follows.
        If Not System.IO.File.Exists(m_ConfigFilePath) Then
            CreateConfigFile()
        End If

        If System.IO.File.Exists(m_ConfigFilePath) Then
            ReadConfig()
            ' Rewrites the file when the stored application path is missing or differs from the
            ' current one, for example after the add-in has moved.
            If m_MustWriteConfig Then
                CreateConfigFile()
            End If
        End If

        ' Asks when the state is 0, or when it is positive but the stored folder no longer exists.
        ' A state of -1 left by a cancelled dialog fails the first test, so the dialog is not
        ' shown again here.
        If m_ConfigState >= 0 AndAlso ((m_ConfigState = 0) Or (Not System.IO.Directory.Exists(m_DrarodorLocalPath))) Then
            '... Falls noch keine Pfadangabe zu DRARODOR-Local besteht...
            AskDrarodorPath()
        End If

    End Sub

    ''' <summary>
    ''' Writes every persisted field into a UTF-16 XML file and replaces any existing file. Any
    ''' exception is caught and dropped, so callers go on with the values in memory, and
    ''' CheckConfigFile then skips ReadConfig if no file exists.
    ''' </summary>
    Private Sub CreateConfigFile()
        Dim fEncoder As System.Text.UnicodeEncoding = New System.Text.UnicodeEncoding()
        Try
            Dim fWriter As System.Xml.XmlTextWriter = _
                New System.Xml.XmlTextWriter(m_ConfigFilePath, fEncoder)

            fWriter.Formatting = System.Xml.Formatting.Indented
            fWriter.Indentation = 4

            ' XML-Dokument erzeugen
            fWriter.WriteStartDocument()
            ' Root element name; ReadConfig ignores it and matches only the three child element
            ' names.
            fWriter.WriteStartElement("WelleRex")
            fWriter.WriteAttributeString("version", COA_ConfigVersion)

            ' Konfigurationsdaten schreiben
            fWriter.WriteStartElement("drarodor_settings")
            ' The state is stored as text, and ReadConfig takes it back only when it is numeric.
            fWriter.WriteAttributeString("state", m_ConfigState.ToString)
            fWriter.WriteAttributeString("drarodor_local_path", m_DrarodorLocalPath)
            fWriter.WriteEndElement()

            fWriter.WriteStartElement("drarodor_version")
            ' Boolean.ToString gives "True" or "False", which Boolean.TryParse in ReadConfig reads
            ' back.
            fWriter.WriteAttributeString("inst_complete", m_InstallationComplete.ToString)
            fWriter.WriteAttributeString("language", m_LanguageId)
            ' The add-in, inquiry and newsletter flags and the last check date are stored only in
            ' this encrypted value, not as readable attributes.
            fWriter.WriteAttributeString("version", EncryptVersionInfo())
            fWriter.WriteEndElement()

            fWriter.WriteStartElement("addin_settings")
            ' On the next read this is compared with the application path at that time to decide
            ' whether to rewrite.
            fWriter.WriteAttributeString("addin_path", m_AppPath)
            fWriter.WriteEndElement()

            fWriter.WriteEndElement()
            fWriter.Close()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Joins the add-in, inquiry and newsletter flags and the last check date with semicolons, e.g.
    ''' "True;False;False;" followed by the date, then AES-encrypts the text as UTF-8 and returns it
    ''' as Base64. The date is formatted in the current culture, and ReadConfig parses it back in
    ''' the same culture.
    ''' </summary>
    Private Function EncryptVersionInfo() As String
        Dim fEncrypted As String = ""

        ' Create a string to encrypt.
        Dim sToEncrypt As String = m_AddInAllowed.ToString & ";" & m_InquiryAllowed.ToString & ";" & m_NewsletterAllowed & ";" & m_LastCheckDate.ToString

        ' Encrypt the string to an array of bytes.
        Using myAes As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
            ' The key and IV bytes come from fixed strings; DecryptVerStr must build the same
            ' bytes, or decrypting fails and gives back an empty string.
            Dim key As String = "KEY_PLACEHOLDER!"
            myAes.Key = System.Text.Encoding.[Default].GetBytes(key)
            key = "IV_PLACEHOLDER00"
            myAes.IV = System.Text.Encoding.[Default].GetBytes(key)

            ' Create an encryptor to perform the stream transform.
            Dim encryptor As System.Security.Cryptography.ICryptoTransform = myAes.CreateEncryptor(myAes.Key, myAes.IV)

            ' Create the streams used for encryption.
            Using msEncrypt As New System.IO.MemoryStream()
                Using csEncrypt As New System.Security.Cryptography.CryptoStream(msEncrypt, encryptor, _
                    System.Security.Cryptography.CryptoStreamMode.Write)
                    Using swEncrypt As New System.IO.StreamWriter(csEncrypt)

                        ' Write all data to the stream.
                        swEncrypt.Write(sToEncrypt)
                    End Using

                    ' Read only after the writer has been disposed, because that closes the
                    ' CryptoStream, which writes the final padded block; MemoryStream.ToArray
                    ' still works after the stream is closed.
                    fEncrypted = System.Convert.ToBase64String(msEncrypt.ToArray())
                End Using
            End Using
        End Using
        Return fEncrypted

    End Function

    ''' <summary>
    ''' Reverses EncryptVersionInfo with the same key and IV. Any failure, such as text that is not
    ''' Base64 or bad padding, is caught and returns an empty string, which ReadConfig then sees as
    ''' too few fields.
    ''' </summary>
    Private Function DecryptVerStr(ByVal StrToDecrypt) As String
        Dim fDecrypted As String = ""
        Try
            Dim cipherText As Byte() = Convert.FromBase64String(StrToDecrypt)

            ' Create an Aes object with the specified key and IV. 
            Using myAes As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
                Dim key As String = "KEY_PLACEHOLDER!"
                myAes.Key = System.Text.Encoding.[Default].GetBytes(key)
                key = "IV_PLACEHOLDER00"
                myAes.IV = System.Text.Encoding.[Default].GetBytes(key)

                ' Create a decrytor to perform the stream transform.
                Dim decryptor As System.Security.Cryptography.ICryptoTransform = myAes.CreateDecryptor(myAes.Key, myAes.IV)

                ' Create the streams used for decryption.
                Using msDecrypt As New System.IO.MemoryStream(cipherText)
                    Using csDecrypt As New System.Security.Cryptography.CryptoStream(msDecrypt, decryptor, _
                        System.Security.Cryptography.CryptoStreamMode.Read)
                        Using srDecrypt As New System.IO.StreamReader(csDecrypt)

                            ' Read the decrypted bytes from the decrypting stream
                            ' and place them in a string.
                            fDecrypted = srDecrypt.ReadToEnd()
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        
        Return fDecrypted
    End Function

    ''' <summary>
    ''' Reads through the config XML and copies the attributes of the three known elements into
    ''' fields; a missing attribute leaves its field at the current value. Elements are matched by
    ''' name at any depth, so the root name does not matter.
    ''' </summary>
    Private Sub ReadConfig()
        Dim fReader As New System.Xml.XmlTextReader(m_ConfigFilePath)
        ' No external resources such as DTDs are resolved while reading.
        fReader.XmlResolver = Nothing

        ' Laden des XML-Dokuments.
        m_MustWriteConfig = True
        While (fReader.Read())
            Select Case fReader.NodeType
                Case System.Xml.XmlNodeType.Element

                    Select Case fReader.Name
                        Case "drarodor_settings"
                            If fReader.AttributeCount > 0 Then
                                ' Lokales DRARODOR-Verzeichnis            
                                If fReader.MoveToAttribute("drarodor_local_path") Then
                                    m_DrarodorLocalPath = fReader.Value
                                End If
                                ' A non-numeric state resets to 0, which makes CheckConfigFile
                                ' show the folder dialog again.
                                If fReader.MoveToAttribute("state") Then
                                    ' Status
                                    If IsNumeric(fReader.Value) Then
                                        m_ConfigState = CType(fReader.Value, Long)
                                    Else
                                        ' Neu Abfragen      
                                        m_ConfigState = 0
                                    End If
                                End If
                            End If
                        Case "addin_settings"
                            If fReader.AttributeCount > 0 Then
                                ' Addinverzeichnis checken, ob geändert (bei Upgrade) dann müssen Dialoge neu eingelesen werden
                                If fReader.MoveToAttribute("addin_path") Then
                                    If fReader.Value = m_AppPath Then m_MustWriteConfig = False
                                End If
                            End If
                        Case "drarodor_version"
                            If fReader.AttributeCount > 0 Then
                                If fReader.MoveToAttribute("inst_complete") Then
                                    ' TryParse writes False into the field when the text is not a
                                    ' boolean, so an unreadable value counts as an incomplete
                                    ' installation.
                                    Boolean.TryParse(fReader.Value, m_InstallationComplete)
                                End If

                                ' An empty or missing language attribute keeps the current id,
                                ' which is "de" after the constructor.
                                If (fReader.MoveToAttribute("language") AndAlso (Not String.IsNullOrEmpty(fReader.Value))) Then
                                    m_LanguageId = fReader.Value
                                End If

                                If (fReader.MoveToAttribute("version") AndAlso (Not String.IsNullOrEmpty(fReader.Value))) Then
                                    Dim fVerStr As String = fReader.Value
                                    fVerStr = DecryptVerStr(fVerStr)
                                    Dim fData() As String = fVerStr.Split(";")
                                    ' Needs at least four fields: "True;False;True;" plus a date
                                    ' splits into indices 0 to 3, and 3 - 0 = 3 passes. A failed
                                    ' decryption gives a single empty field, so all four values
                                    ' stay unchanged.
                                    If UBound(fData) - LBound(fData) >= 3 Then
                                        Boolean.TryParse(fData(LBound(fData)), m_AddInAllowed)
                                        Boolean.TryParse(fData(LBound(fData) + 1), m_InquiryAllowed)
                                        Boolean.TryParse(fData(LBound(fData) + 2), m_NewsletterAllowed)
                                        ' An unparsable date becomes Date.MinValue, so the next
                                        ' Initialize finds the monthly check due at once.
                                        Date.TryParse(fData(LBound(fData) + 3), m_LastCheckDate)
                                    End If
                                End If
                            End If
                    End Select
            End Select
        End While

        fReader.Close()

        '... Um einen \ am Ende zu löschen
        If (Len(m_DrarodorLocalPath) > 0) Then
            Do While InStr(Len(m_DrarodorLocalPath), m_DrarodorLocalPath, "\") > 0
                m_DrarodorLocalPath = Left(m_DrarodorLocalPath, Len(m_DrarodorLocalPath) - 1)
            Loop
        End If
    End Sub

    ' Nachfrage zum lokalen DRARODOR-Pfad
    Public Sub AskDrarodorPath()
        ' Public, so it can be called again to change the folder. It always ends by writing the
        ' config, with the chosen folder and state 1, or with state -1 when the dialog is
        ' cancelled.
        Dim fFolderBrowser As New System.Windows.Forms.FolderBrowserDialog
        ' The dialog text follows the system culture, because this runs from CheckConfigFile
        ' before LoadLanguageStrings has filled the resource table.
        If m_SystemLanguageShort.ToUpper = "DE" Then
            fFolderBrowser.Description = "TellaLia" & vbCrLf & vbCrLf & "Bitte lokales DRARODOR-Verzeichnis auswählen"
        Else
            fFolderBrowser.Description = "TellaLia" & vbCrLf & vbCrLf & "Please select local DRARODOR folder"
        End If
        fFolderBrowser.ShowNewFolderButton = False
        ' Preselects the usual folder only if it exists; otherwise the dialog opens at its default
        ' location.
        If IO.Directory.Exists("C:\DRARODOR") Then
            fFolderBrowser.SelectedPath = "C:\DRARODOR"
        End If
        If fFolderBrowser.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            m_DrarodorLocalPath = fFolderBrowser.SelectedPath
            '... Um einen \ am Ende zu löschen
            Do While InStr(Len(m_DrarodorLocalPath), m_DrarodorLocalPath, "\") > 0
                m_DrarodorLocalPath = Left(m_DrarodorLocalPath, Len(m_DrarodorLocalPath) - 1)
            Loop
            ' State 1 lets Initialize build the folder tree under the chosen path.
            m_ConfigState = 1
        Else
            ' With -1, CheckConfigFile does not show the dialog on later starts, and Initialize
            ' skips creating folders and loading strings.
            m_ConfigState = -1
        End If
        CreateConfigFile()
    End Sub

    ''' <summary>
    ''' Starts the messenger program from the local DRARODOR folder. Only the program path is
    ''' quoted, so CallCommand and CallOption are passed as they are and must carry any quoting they
    ''' need; with Wait True, Shell blocks until the program exits.
    ''' </summary>
    Public Sub StartDRARODORMessenger(ByVal CallCommand As String, ByVal CallOption As String, Optional ByVal Wait As Boolean = False)
        Shell("""" & m_DrarodorLocalPath & "\DRARODORMessageVonEmail.exe"" " & CallCommand & " " & CallOption, AppWinStyle.NormalFocus, Wait)
    End Sub

    ' Test ob versionsbedingt Funktion verfügbar
    Public Function CheckFunctionAvailible(ActionType As COAAction) As Boolean
        ' Returns True only for the three enum actions and only when the installation is complete.
        ' Every False result also shows a message box, so callers need not show one of their own.
        Dim fReturn As Boolean = False
        Select Case ActionType
            Case COAAction.COA_FT_AddBoilerPlateText, COAAction.COA_FT_AddCustomerAddress, COAAction.COA_FT_AddSupplierAddress
                If m_InstallationComplete Then
                    ' Funktion nur verfügbar, wenn kompletter Client installiert ist
                    fReturn = True
                End If
        End Select
        If fReturn = False Then
            ' With a complete installation the localized message is shown; otherwise a fixed
            ' German text with the same wording as the default is shown.
            If m_InstallationComplete Then
                MsgBox(DRARODORGlobalsHelper.DRARODOR.GetResourceString(DRARODORGlobals.COA_Rs_FunctionNotAvailible))
            Else
                MsgBox("Diese Funktion steht leider zur Zeit nicht zur Verfügung")
            End If
        End If
        Return fReturn
    End Function

    ''' <summary>
    ''' Returns the id itself when the table does not hold it, e.g. "ui.action.ok" before Initialize
    ''' or when no local folder is set; otherwise it returns the resource's text for m_LanguageId.
    ''' The result is typed Object, so callers must convert it to a string.
    ''' </summary>
    Public Function GetResourceString(ResourceId As String) As Object
        Dim fReturn As Object = ResourceId
        If (_LanguageResources.Contains(ResourceId)) Then
            fReturn = CType(_LanguageResources.Item(ResourceId), COALanguageResource).GetLanguageString(m_LanguageId)

        End If
        Return fReturn
    End Function

    ''' <summary>
    ''' Rebuilds the resource table from the language file and then fills in the built-in defaults.
    ''' It writes the file back when any default was added or when the ReadLanguageStrings calls
    ''' return a non-zero total. If the file is missing, the table holds only defaults and a new
    ''' file is written.
    ''' </summary>
    Private Sub LoadLanguageStrings(LanguageFilePath As String)
        Dim fStringCount As Long = 0
        Dim fDocument As New System.Xml.XmlDocument
        ' No external resources such as DTDs are resolved while loading the language file.
        fDocument.XmlResolver = Nothing
        _LanguageResources = New Hashtable

        If System.IO.File.Exists(LanguageFilePath) Then
            fDocument.Load(LanguageFilePath)

            ' Scans only top-level nodes for a language_resources element, and reads only its
            ' direct children named language_resource.
            Dim fNode As System.Xml.XmlNode = fDocument.FirstChild
            While fNode IsNot Nothing
                If fNode.Name = "language_resources" And fNode.NodeType = System.Xml.XmlNodeType.Element Then
                    ' Ressourcen einlesen
                    Dim fCatNode As System.Xml.XmlNode = fNode.FirstChild
                    While fCatNode IsNot Nothing
                        If fCatNode.Name = "language_resource" And fCatNode.NodeType = System.Xml.XmlNodeType.Element Then
                            Dim fElement As System.Xml.XmlElement
                            fElement = CType(fCatNode, System.Xml.XmlElement)
                            If fElement.HasAttribute("id") Then
                                Dim fId As String = Trim(fElement.GetAttribute("id"))
                                ' Blank ids are skipped, and when an id repeats, only its first
                                ' element is kept.
                                If Len(fId) > 0 AndAlso Not _LanguageResources.Contains(fId) Then
                                    Dim fLanguageResource As New COALanguageResource(fId, "")
                                    fStringCount += fLanguageResource.ReadLanguageStrings(fElement)
                                    _LanguageResources.Add(fId, fLanguageResource)
                                End If
                            End If
                        End If
                        fCatNode = fCatNode.NextSibling
                    End While
                End If
                fNode = fNode.NextSibling
            End While
        End If
        ' Checken ob vollständiger Bestand an Sprachresourcen
        If (Not CheckIfAllLanguageResources()) Or (fStringCount > 0) Then
            ' neu schreiben wenn (noch) nicht vollständig
            WriteLanguageResources(LanguageFilePath)
        End If
    End Sub

    ''' <summary>
    ''' For each default id the table lacks, it adds a COALanguageResource built from the default
    ''' text and returns False as a boxed Boolean. After the call the table holds every default id,
    ''' whatever the file contained.
    ''' </summary>
    Private Function CheckIfAllLanguageResources() As Object
        Dim fReturn As Object = True
        For Each fResource As COADefaultLanguageResource In _DefaultLanguageResources
            If Not _LanguageResources.Contains(fResource.ResourceId) Then
                fReturn = False
                Dim fCurrentRes As New COALanguageResource(fResource.ResourceId, fResource.DefaultLanguageString)
                _LanguageResources.Add(fResource.ResourceId, fCurrentRes)
            End If
        Next
        Return fReturn
    End Function

    ''' <summary>
    ''' Replaces the language file with the whole current table, including defaults just added, and
    ''' creates the folder first if needed. Hashtable key order is unspecified, so the order of
    ''' entries in the file can change from one write to the next.
    ''' </summary>
    Private Sub WriteLanguageResources(LanguageFilePath As String)
        Dim fDocument As New System.Xml.XmlDocument
        If System.IO.File.Exists(LanguageFilePath) Then
            System.IO.File.Delete(LanguageFilePath)
        End If

        If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(LanguageFilePath)) Then
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(LanguageFilePath))
        End If

        ' The XML declaration is placed ahead of everything else in the document before the root
        ' element is appended.
        Dim fProcInst As System.Xml.XmlProcessingInstruction = fDocument.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8""")
        fDocument.InsertBefore(fProcInst, fDocument.ChildNodes.Item(0))

        Dim fRootElement As System.Xml.XmlElement
        fRootElement = fDocument.CreateElement("language_resources")
        fDocument.AppendChild(fRootElement)

        Dim fCol As ICollection = _LanguageResources.Keys
        For Each fResourceId As String In fCol
            ' Each resource adds its own element under the root.
            CType(_LanguageResources.Item(fResourceId), COALanguageResource).AddToXml(fDocument, fRootElement, 2)
        Next
        ' Adds a line break before the closing root tag so the end tag stands on its own line.
        fRootElement.AppendChild(fDocument.CreateTextNode(vbCrLf))
        fDocument.Save(LanguageFilePath)
    End Sub

    ''' <summary>
    ''' Registers one default entry for each COA_Rs_ constant, 37 in all, with German texts. Texts
    ''' such as "Textbaustein {0} von {1}" hold placeholders that callers fill in, so edits must
    ''' keep them.
    ''' </summary>
    Private Sub FillDefaultlanguageResources()
        ' A fresh list on each call, so calling it again does not add duplicate entries.
        _DefaultLanguageResources = New List(Of COADefaultLanguageResource)

        Dim fLanguageResource As New COADefaultLanguageResource(COA_Rs_RibBoilerPlateTexts, "Textbausteine")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibBoilerPlateTextInsert, "Textbaustein einfügen")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibBoilerPlateTextInsertToolTip, "Textbaustein auswählen und in E-Mail einfügen")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibCustomerAddressInsert, "Kunden- Adresse")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibCustomerAddressInsertToolTip, "Kundenadresse auswählen und einfügen")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibSupplierAddressInsert, "Lieferanten- Adresse")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibSupplierAddressInsertToolTip, "Lieferantenadresse auswählen und einfügen")
        _DefaultLanguageResources.Add(fLanguageResource)


        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibBoilerPlateTextsImport, "Textbausteine importieren")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibBoilerPlateTextsImportToolTip, "Textbausteine aus PcPräsent nach Word importieren")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibHelp, "Hilfe")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibAbout, "Über TellaLia")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibAboutToolTip, "Informationen zu TellaLia")
        _DefaultLanguageResources.Add(fLanguageResource)


        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibGroupInfo, "Info")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_RibLblVersion, "Version")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_CmdOk, "Ok")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_CmdCancel, "Abbrechen")
        _DefaultLanguageResources.Add(fLanguageResource)

        ' Same wording as the fixed message that CheckFunctionAvailible shows when the
        ' installation is incomplete.
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_FunctionNotAvailible, "Diese Funktion steht leider zur Zeit nicht zur Verfügung")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_FrmInfoHeader, "Über TellaLia")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_FrmInfoVersion, "Version")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_FrmInfoDate, "Datum")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_FrmInfoInstance, "Instanz")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_FrmInfoAppPath, "Anwendungs-Pfad")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_FrmInfoDrarodorPath, "DRARODOR-Pfad")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_FrmInfoConffigPath, "Konfigurations-Pfad")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_Postbox, "Postfach")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportDone, "Import der Textbausteine abgeschlossen.")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportInfo, "Alle Textbausteine aus PCPräsent werden als Schnellbausteine importiert. Dabei werden gleichnamige bestehende Schnellbausteine überschreiben.")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportAskDo, "Soll der Import jetzt durchgeführt werden?")
        _DefaultLanguageResources.Add(fLanguageResource)

        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportProgressHeader, "Textbausteine importieren")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportProgressSubHeader, "Textbausteine aus PcPräsent importieren")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportProgressCountMask, "Textbaustein {0} von {1}")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportProgressTimeMask, "{0:f0} Textbausteine pro Minute")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportResultStart, "Import der Textbausteine nach Word abgeschlossen")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportResultOneImported, "1 Textbaustein importiert")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportResultImported, "{0} Textbausteine importiert")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportResultOneNotImported, "1 Textbaustein nicht importiert")
        _DefaultLanguageResources.Add(fLanguageResource)
        fLanguageResource = New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportResultNotImported, "{0} Textbausteine nicht importiert")
        _DefaultLanguageResources.Add(fLanguageResource)

    End Sub

    ''' <summary>
    ''' Deletes startup log files in the folder of DRARODORGlobalsHelper.ProtocolFilePath whose last
    ''' write is more than 8 days old: a file written 9 days ago is deleted and one written 7 days
    ''' ago stays. It does not depend on Initialize.
    ''' </summary>
    Public Sub DeleteOldLogfiles()
        ' alte logdaten löschen
        Dim fOldDataList As List(Of String) = IO.Directory.EnumerateFiles(IO.Path.GetDirectoryName(DRARODORGlobalsHelper.ProtocolFilePath), "WordAddInStartup*.log").ToList
        For Each fOldData As String In fOldDataList
            If IO.File.GetLastWriteTime(fOldData) < DateAdd(DateInterval.Day, -8, Now()) Then
                IO.File.Delete(fOldData)
            End If
        Next
    End Sub

#End Region

End Class
