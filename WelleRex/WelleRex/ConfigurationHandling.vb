Imports System.IO
Imports System.Text
Imports System.Xml

Namespace WelleRex
''' <summary>
''' Konfiguration des Add-ins: liest und schreibt WelleRex.xml in AddInData.AppDataPath, fragt beim
''' ersten Start nach dem lokalen DRARODOR-Verzeichnis, setzt die DRARODOR-Pfade, lässt die
''' Installation und die Rechte prüfen, lädt die Sprachtexte und legt die Helfer der E-Mail
''' Reminder an. Die Rechte selbst werden nie in der Konfiguration gespeichert, sondern bei jedem
''' Start über DRARODORInstallationChecker neu erfragt.
''' </summary>
Public Class ConfigurationHandling
    ''' <summary>
    ''' Set only by Initialize. CreateConfigFile checks it for Nothing, but CheckConfigFile,
    ''' ReadConfig and ReadDrarodorUsers call it directly, so Initialize must run before them.
    ''' </summary>
    Private m_loggingHandling As LoggingHandling
    ''' <summary>
    ''' True, wenn addin_path in der Datei nicht dem aktuellen Add-in-Verzeichnis entspricht.
    ''' </summary>
    Private m_mustWriteConfig As Boolean = False

    ''' <summary>
    ''' Read from DRARODORGlobalsHelper on every access rather than stored, so every method here
    ''' works on whichever globals instance the helper holds at that moment.
    ''' </summary>
    Private ReadOnly Property Glob As DRARODORGlobals
        Get
            Return DRARODORGlobalsHelper.DRARODORGlob
        End Get
    End Property

    ''' <summary>
    ''' Jeder Schritt hat seine eigene Fehlerbehandlung; ein Fehler wird geloggt und die übrigen
    ''' Schritte laufen weiter. Nur mit gewähltem DRARODOR-Verzeichnis (ConfigState &gt; 0) werden
    ''' Pfade, Rechte und Sprachtexte gesetzt.
    ''' </summary>
    Public Sub Initialize(ByVal loggingHandlingSet As LoggingHandling)
        ' Stored first because CheckConfigFile, ReadConfig and the log calls below all write
        ' through it.
        m_loggingHandling = loggingHandlingSet

        m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize: before CheckConfigFile", 23)
        ' A failure here is only logged, so the check at the next If sees whatever ConfigState was
        ' reached before the exception. For example, an unreadable file leaves the state from the
        ' constructor.
        Try
            CheckConfigFile()
        Catch ex As Exception
            m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize, Fehler bei Kontrolle der Konfigurationsdatei: " & ex.Message, 45)
        End Try
        m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize: after CheckConfigFile. Status: " & Glob.AddInData.ConfigState.ToString, 24)

        ' 1 means a folder was chosen, 0 means not asked yet and -1 means the dialog was
        ' cancelled. With 0 or -1, the paths, installation check, language texts, reminder helpers
        ' and final save are all skipped, and only the flag logging below runs.
        If Glob.AddInData.ConfigState > 0 Then
            With Glob.DrarodorApp
                ' The local path never ends in a separator (see AskDrarodorPath and ReadConfig),
                ' so "D:\Drarodor" gives "D:\Drarodor\data" without a doubled backslash.
                .DRARODORLocalDataPath = .DrarodorLocalPath & "\data"
                .DRARODORLocalTempPath = .DrarodorLocalPath & "\Temp"
                .DRARODORLocalResourcePath = .DrarodorLocalPath & "\Resources"
                ' All three checks share one Try, so if creating the data folder fails, the Temp
                ' and Resources folders are not attempted.
                Try
                    Glob.CheckDirectory(.DRARODORLocalDataPath)
                    Glob.CheckDirectory(.DRARODORLocalTempPath)
                    Glob.CheckDirectory(.DRARODORLocalResourcePath)
                Catch ex As Exception
                    m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize, Fehler bei Kontrolle von Verzeichnissen: " & ex.Message, 46)
                End Try
                m_loggingHandling.WriteLog("ConfigurationHandling.Initialize DrarodorLocalPath: " & .DrarodorLocalPath, 50)
                m_loggingHandling.WriteLog("ConfigurationHandling.Initialize DRARODORLocalTempPath: " & .DRARODORLocalTempPath, 52)
                m_loggingHandling.WriteLog("ConfigurationHandling.Initialize Outlook Version: " & Glob.AddInData.OutlookVersionMain.ToString, 54)
            End With

            Try
                m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize: before CheckInstallation", 25)
                ' The check runs on every start. A failure is logged, and the language and
                ' reminder steps below still run with whatever DrarodorApp holds.
                Call New DRARODORInstallationChecker().CheckInstallation()
                m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize: after CheckInstallation", 26)
            Catch ex As Exception
                m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize, Fehler bei Kontrolle der Installation: " & ex.Message, 49)
            End Try

            ' Erst nach der Prüfung, denn sie liefert die Sprache (LanguageId).
            Try
                ' The file is looked up under the Resources folder set above, not under the add-in
                ' directory.
                Glob.LoadLanguageStrings(Glob.DrarodorApp.DRARODORLocalResourcePath & "\WelleRexLanguage.xml")
            Catch ex As Exception
                m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize, Fehler beim Laden der Sprachdaten: " & ex.Message, 47)
            End Try
            ' A separate Try, so a missing language file does not stop the resource strings from
            ' loading. Both failures log event 47.
            Try
                Glob.LanguageResourceHandling.LoadResourceStrings()
            Catch ex As Exception
                m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize, Fehler beim Laden der Sprachressourcen: " & ex.Message, 47)
            End Try

            Try
                ' The helpers get delegates to Glob's logging and resource methods, so they log
                ' and translate through Glob rather than through their own state.
                CreateEmailReminderHelpers()
            Catch ex As Exception
                m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize, Fehler beim Anlegen der E-Mail Reminder: " & ex.Message, 48)
            End Try

            ' Outside any Try. An exception here goes up to the caller and skips the flag logging
            ' below. The save records the state after all the steps above.
            CreateConfigFile()
        End If

        ' Logged whatever ConfigState is, so with state -1 these show the flags DrarodorApp had
        ' without an installation check.
        m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize InstallationComplete: " & Glob.DrarodorApp.InstallationComplete.ToString, 61)
        m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize AddInAllowed: " & Glob.DrarodorApp.AddInAllowed.ToString, 62)
        m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize InquiryAllowed: " & Glob.DrarodorApp.InquiryAllowed.ToString, 63)
        m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize NewsletterAllowed: " & Glob.DrarodorApp.NewsletterAllowed.ToString, 64)
        m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize ArchiveAllowed: " & Glob.DrarodorApp.ArchiveAllowed.ToString, 65)
        m_loggingHandling.WriteSystemLog("ConfigurationHandling.Initialize LanguageId: " & Glob.DrarodorApp.LanguageId, 66)
    End Sub

    ''' <summary>
    ''' The logger and language handler are created first because the settings-handling constructor
    ''' takes both of them.
    ''' </summary>
    Private Sub CreateEmailReminderHelpers()
        With Glob.EmailReminderSettings
            .EmailReminderLogger = New VelteRix.LoggingHelper(AddressOf Glob.WriteLog, AddressOf Glob.WriteSystemLog)
            .EmailReminderLanguageHandler = New VelteRix.LanguageHelper(AddressOf Glob.Resource_Description)
            ' Inside the object initializer, .ServerPath refers to the new PathesHelper. The
            ' server path is therefore read with the full Glob.DrarodorApp qualifier.
            .EmailReminderSettingsHandling = New VelteRix.EmailReminderSettingsHandling(.EmailReminderLanguageHandler, .EmailReminderLogger, New VelteRix.PathesHelper With {.ServerPath = Glob.DrarodorApp.DrarodorServerPath})
        End With
    End Sub

    ''' <summary>
    ''' Legt die Datei an, wenn sie fehlt, liest sie und schreibt sie neu, wenn das Add-in aus einem
    ''' anderen Verzeichnis läuft. Erst danach wird beim ersten Start (Status 0) oder bei
    ''' verschwundenem Verzeichnis nach dem DRARODOR-Verzeichnis gefragt. Status -1 (Dialog
    ''' abgebrochen) fragt nicht mehr, bis die Konfiguration zurückgesetzt wird.
    ''' </summary>
    Private Sub CheckConfigFile()
        ' A missing file is written from the in-memory defaults and then read back at the next If.
        ' Because its addin_path matches, ReadConfig does not ask for a second write.
        If Not File.Exists(Glob.AddInData.ConfigFilePath) Then
            m_loggingHandling.WriteSystemLog("ConfigurationHandling.CheckConfigFile Konfigurationsdatei nicht vorhanden -> schreiben", 1101)
            CreateConfigFile()
        End If

        If File.Exists(Glob.AddInData.ConfigFilePath) Then
            ReadConfig()
            ' Rewrites the file with the current AppPath. This also happens when the file has no
            ' addin_settings element, because ReadConfig starts with the flag set.
            If m_mustWriteConfig Then CreateConfigFile()
        End If

        If Glob.AddInData.ConfigState >= 0 Then
            ' Or evaluates both sides. State 1 with a deleted folder asks again. An empty path
            ' fails Directory.Exists and also asks.
            If Glob.AddInData.ConfigState = 0 Or Not Directory.Exists(Glob.DrarodorApp.DrarodorLocalPath) Then
                ' Set before the dialog so the CreateConfigFile inside AskDrarodorPath saves it.
                Glob.AddInData.NewInstallationInfoShown = True
                AskDrarodorPath()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Frage nach Pfad zum lokalen DRARODOR-Verzeichnis. OK setzt Status 1, Abbrechen Status -1;
    ''' beides wird sofort gespeichert.
    ''' </summary>
    Public Sub AskDrarodorPath()
        Using fldDialog As New FolderBrowserDialog()
            ' Uses the system language because, when called from CheckConfigFile, the add-in
            ' language texts are not loaded yet.
            If UCase(Glob.AddInData.SystemLanguageShort) = "DE" Then
                fldDialog.Description = "WelleRex" & vbCrLf & vbCrLf & "Bitte lokales DRARODOR-Verzeichnis auswählen"
            Else
                fldDialog.Description = "WelleRex" & vbCrLf & vbCrLf & "Please select local DRARODOR folder"
            End If
            fldDialog.ShowNewFolderButton = False
            ' Preselected only when that folder exists. Otherwise the dialog opens at its default.
            If Directory.Exists("C:\DRARODOR") Then fldDialog.SelectedPath = "C:\DRARODOR"

            If fldDialog.ShowDialog() = DialogResult.OK Then
                ' Trailing separators are trimmed, so "C:\DRARODOR\" is stored as "C:\DRARODOR",
                ' matching the concatenations in Initialize.
                Glob.DrarodorApp.DrarodorLocalPath = fldDialog.SelectedPath.TrimEnd("\"c, "/"c)
                Glob.AddInData.ConfigState = 1
            Else
                Glob.AddInData.ConfigState = -1
            End If
        End Using
        ' Runs after the dialog has been disposed. Both OK and Cancel are saved, so a cancel is
        ' remembered on the next start.
        CreateConfigFile()
    End Sub

    ''' <summary>
    ''' Removes only the file, while the in-memory values stay. The next CreateConfigFile writes
    ''' them out again.
    ''' </summary>
    Public Sub DeleteConfigFile()
        If File.Exists(Glob.AddInData.ConfigFilePath) Then
            File.Delete(Glob.AddInData.ConfigFilePath)
        End If
    End Sub

    ''' <summary>
    ''' Überschreibt die Datei als UTF-16 mit den aktuellen Werten.
    ''' </summary>
    Public Sub CreateConfigFile()
        Dim ad As AddInData = Glob.AddInData
        Dim ers As EmailReminderSettings = Glob.EmailReminderSettings
        Dim pms As ProjectManagementSettings = Glob.ProjectManagementSettings
        Dim was As DrarodorWebApiSettings = Glob.DrarodorWebApiSettings

        ' The null-conditional call lets this run before Initialize has set the logger, for
        ' example through DRARODORGlobals.CreateConfigFile.
        m_loggingHandling?.WriteSystemLog("ConfigurationHandling.CreateConfigFile Start", 1110)
        Using xmlWriter As New XmlTextWriter(ad.ConfigFilePath, New UnicodeEncoding())
            xmlWriter.Formatting = Formatting.Indented
            xmlWriter.Indentation = 4
            xmlWriter.WriteStartDocument()
            xmlWriter.WriteStartElement("WelleRex")
            ' ReadConfig only logs this attribute and never branches on it.
            xmlWriter.WriteAttributeString("version", AddInData.COA_ConfigVersion)

            ' Values are converted with ToString in WriteElement. Booleans become "True" or
            ' "False", which ReadBoolean parses back, and a state of -1 becomes "-1", which Val
            ' reads back as -1.
            WriteElement(xmlWriter, "drarodor_settings", "state", ad.ConfigState, "drarodor_local_path", Glob.DrarodorApp.DrarodorLocalPath)
            WriteElement(xmlWriter, "addin_settings", "addin_path", ad.AppPath, "new_installation_info_shown", ad.NewInstallationInfoShown)
            WriteElement(xmlWriter, "view", "tab_main_view", ad.ActivateDRARODORTabInMainView, "tab_new_email_view", ad.ActivateDRARODORTabInNewEmailView,
                         "tab_single_email_view", ad.ActivateDRARODORTabInSingleEmailView, "crm_show_on_open_email", ad.CrmShowOnOpenEmail)
            WriteElement(xmlWriter, "email_archiv", "archiv_on", ad.ArchivFromOutlook, "archive_by_api", ad.ArchiveByApi, "settings_done", ad.ArchivSettingsDone)
            WriteElement(xmlWriter, "salutation", "never_insert", ad.AutoSalutationNeverInsert, "insert_type", ad.AutoSalutationInsertType)

            xmlWriter.WriteStartElement("email_reminder")
            xmlWriter.WriteAttributeString("overview_auto_show", ers.EmailReminderOverviewAutoShow.ToString)
            xmlWriter.WriteAttributeString("overview_auto_show_interval", ers.EmailReminderOverviewAutoShowInterval.ToString)
            ' The "o" round-trip format keeps the DateTime kind, which ReadConfig restores with
            ' DateTimeStyles.RoundtripKind.
            xmlWriter.WriteAttributeString("overview_last_show", ers.EmailReminderOverviewLastShowDateTime.ToString("o"))
            xmlWriter.WriteAttributeString("overview_next_show", ers.EmailReminderOverviewNextShowDateTime.ToString("o"))
            ' Written in list order, so the newest-first order from
            ' SetReminderLastRecipientAddresses is what ReadConfig reads back.
            For Each lastRecipientAddress As String In ers.EmailReminderLastRecipientAddresses
                xmlWriter.WriteElementString("last_recipient_address", lastRecipientAddress)
            Next lastRecipientAddress
            xmlWriter.WriteEndElement()

            ' Both connection elements use the same five attribute names, which ReadConfig reads
            ' under the two separate element cases.
            WriteElement(xmlWriter, "project_management", "available", pms.ProjectManagamentAvailable, "url", pms.ProjectManagamentUrl, "user", pms.ProjectManagamentUser,
                         "password", pms.ProjectManagamentPassword, "user_code", pms.ProjectManagamentUserCode)
            WriteElement(xmlWriter, "drarodor_web_api", "available", was.DrarodorWebApiAvailable, "url", was.Url, "user", was.User,
                         "password", was.Password, "user_code", was.UserCode)
            WriteElement(xmlWriter, "translation", "url", Glob.LanguageResourceHandling.TranslationBaseUrl)

            xmlWriter.WriteEndElement()
            xmlWriter.WriteEndDocument()
        End Using
        m_loggingHandling?.WriteSystemLog("ConfigurationHandling.CreateConfigFile Ende", 1111)
    End Sub

    ''' <summary>
    ''' Takes alternating name and value arguments. With five arguments, i runs over 0 and 2, giving
    ''' two attributes, and the unpaired fifth is ignored. With no pairs, an empty element is
    ''' written.
    ''' </summary>
    Private Shared Sub WriteElement(ByVal xmlWriter As XmlTextWriter, ByVal elementName As String, ByVal ParamArray nameValuePairs() As Object)
        xmlWriter.WriteStartElement(elementName)
        For i As Integer = 0 To nameValuePairs.Length - 2 Step 2
            ' A Nothing value is written as an empty attribute, which reads back the same as a
            ' missing one, because GetAttribute returns "" for both.
            xmlWriter.WriteAttributeString(CStr(nameValuePairs(i)), If(nameValuePairs(i + 1), "").ToString())
        Next
        xmlWriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Fehlende Attribute lassen den Wert aus dem Konstruktor stehen. Eine Datei aus einer anderen
    ''' Formatversion wird gelesen und beim nächsten CreateConfigFile als COA_ConfigVersion
    ''' geschrieben.
    ''' </summary>
    Private Sub ReadConfig()
        Dim ad As AddInData = Glob.AddInData
        Dim ers As EmailReminderSettings = Glob.EmailReminderSettings
        Dim pms As ProjectManagementSettings = Glob.ProjectManagementSettings
        Dim was As DrarodorWebApiSettings = Glob.DrarodorWebApiSettings
        Dim doc As New XmlDocument
        ' Malformed XML throws here before any value is changed. The exception reaches the Try
        ' around CheckConfigFile in Initialize.
        doc.Load(ad.ConfigFilePath)
        Dim root As XmlElement = doc.DocumentElement

        ' Cleared only by a matching addin_settings element, so a file without one is always
        ' rewritten.
        m_mustWriteConfig = True
        m_loggingHandling.WriteSystemLog("ConfigurationHandling.ReadConfig Start, Version: " & root.GetAttribute("version"), 1120)

        ' Only element children are visited. Unknown names fall through the Select, and a repeated
        ' element overwrites the values from an earlier one.
        For Each element As XmlElement In root.ChildNodes.OfType(Of XmlElement)()
            Select Case element.Name
                Case "drarodor_settings"
                    ' Val reads the leading number: "1" gives 1, "1x" gives 1, and a missing
                    ' attribute gives 0, which makes CheckConfigFile ask again.
                    ad.ConfigState = CLng(Val(element.GetAttribute("state")))
                    ' A missing attribute gives "", which fails Directory.Exists in
                    ' CheckConfigFile and leads to the dialog.
                    Glob.DrarodorApp.DrarodorLocalPath = element.GetAttribute("drarodor_local_path").TrimEnd("\"c, "/"c)
                Case "addin_settings"
                    ' An exact, case-sensitive string comparison, so a path differing only in
                    ' letter case still triggers a rewrite.
                    If element.GetAttribute("addin_path") = ad.AppPath Then m_mustWriteConfig = False
                    ReadBoolean(element, "new_installation_info_shown", Sub(v) ad.NewInstallationInfoShown = v)
                Case "view"
                    ReadBoolean(element, "tab_main_view", Sub(v) ad.ActivateDRARODORTabInMainView = v)
                    ReadBoolean(element, "tab_new_email_view", Sub(v) ad.ActivateDRARODORTabInNewEmailView = v)
                    ReadBoolean(element, "tab_single_email_view", Sub(v) ad.ActivateDRARODORTabInSingleEmailView = v)
                    ReadBoolean(element, "crm_show_on_open_email", Sub(v) ad.CrmShowOnOpenEmail = v)
                Case "email_archiv"
                    ReadBoolean(element, "archiv_on", Sub(v) ad.ArchivFromOutlook = v)
                    ReadBoolean(element, "archive_by_api", Sub(v) ad.ArchiveByApi = v)
                    ReadBoolean(element, "settings_done", Sub(v) ad.ArchivSettingsDone = v)
                Case "salutation"
                    ReadBoolean(element, "never_insert", Sub(v) ad.AutoSalutationNeverInsert = v)
                    ' Non-numeric text keeps the previous value. CLng rounds, so "2.6" becomes 3.
                    If IsNumeric(element.GetAttribute("insert_type")) Then ad.AutoSalutationInsertType = CLng(element.GetAttribute("insert_type"))
                Case "email_reminder"
                    ReadBoolean(element, "overview_auto_show", Sub(v) ers.EmailReminderOverviewAutoShow = v)
                    If IsNumeric(element.GetAttribute("overview_auto_show_interval")) Then ers.EmailReminderOverviewAutoShowInterval = CInt(element.GetAttribute("overview_auto_show_interval"))
                    Dim dateValue As DateTime
                    ' Nothing as the provider means the current culture. A failed parse keeps the
                    ' earlier value, and dateValue is reused for the second attribute.
                    If DateTime.TryParse(element.GetAttribute("overview_last_show"), Nothing, Globalization.DateTimeStyles.RoundtripKind, dateValue) Then ers.EmailReminderOverviewLastShowDateTime = dateValue
                    If DateTime.TryParse(element.GetAttribute("overview_next_show"), Nothing, Globalization.DateTimeStyles.RoundtripKind, dateValue) Then ers.EmailReminderOverviewNextShowDateTime = dateValue
                    ' Searches all descendants and replaces the list each time. With no child
                    ' elements, the list becomes empty.
                    ers.EmailReminderLastRecipientAddresses = element.GetElementsByTagName("last_recipient_address").OfType(Of XmlElement)().Select(Function(x) x.InnerText).ToList()
                Case "project_management"
                    ' Unlike the Boolean values, these strings are overwritten with "" when the
                    ' attribute is missing.
                    pms.ProjectManagamentUrl = element.GetAttribute("url")
                    pms.ProjectManagamentUser = element.GetAttribute("user")
                    pms.ProjectManagamentPassword = element.GetAttribute("password")
                    pms.ProjectManagamentUserCode = element.GetAttribute("user_code")
                    ReadBoolean(element, "available", Sub(v) pms.ProjectManagamentAvailable = v)
                Case "drarodor_web_api"
                    ReadBoolean(element, "available", Sub(v) was.DrarodorWebApiAvailable = v)
                    was.Url = element.GetAttribute("url")
                    was.User = element.GetAttribute("user")
                    was.Password = element.GetAttribute("password")
                    was.UserCode = element.GetAttribute("user_code")
                Case "translation"
                    ' HasAttribute keeps the current URL when the attribute is missing, while an
                    ' empty attribute sets "".
                    If element.HasAttribute("url") Then Glob.LanguageResourceHandling.TranslationBaseUrl = element.GetAttribute("url")
            End Select
        Next element

        m_loggingHandling.WriteSystemLog("ConfigurationHandling.ReadConfig Ende", 1120)
    End Sub

    ''' <summary>
    ''' Boolean.TryParse accepts "True" or "false" in any case and with surrounding spaces. Text
    ''' such as "1" or "" leaves the target unchanged.
    ''' </summary>
    Private Shared Sub ReadBoolean(ByVal element As XmlElement, ByVal attributeName As String, ByVal setValue As Action(Of Boolean))
        Dim value As Boolean
        If Boolean.TryParse(element.GetAttribute(attributeName), value) Then setValue(value)
    End Sub

    ''' <summary>
    ''' Fragt die Benutzerliste beim DRARODOR-Messenger ab (/get_users) und legt sie in
    ''' ProjectManagementSettings.PmDrarodorUsers ab; die Ergebnisdatei wird danach gelöscht.
    ''' </summary>
    Public Sub ReadDrarodorUsers()
        Dim resultFile As String = Glob.DrarodorApp.DRARODORLocalTempPath & "\DRARODOROutlookAddInUsers_result.xml"
        Try
            ' Deleted first so that a file left from an earlier run is not read when the messenger
            ' writes none.
            If File.Exists(resultFile) Then File.Delete(resultFile)
            ' Wait is True, so Shell blocks until the messenger exits before the file is checked.
            ' Foreground False starts it minimized without focus.
            Glob.StartDRARODORMessenger("/get_users", String.Format("/result_file_path:""{0}""", resultFile), True, False)
            If File.Exists(resultFile) Then
                ' The root name is given explicitly because the result file's root element is
                ' drarodor_users.
                Dim serializer As New Serialization.XmlSerializer(GetType(ProjectManagementDrarodorUsers), New Serialization.XmlRootAttribute("drarodor_users"))
                Using stream As New FileStream(resultFile, FileMode.Open, FileAccess.Read)
                    Glob.ProjectManagementSettings.PmDrarodorUsers = CType(serializer.Deserialize(stream), ProjectManagementDrarodorUsers)
                End Using
                ' Runs after the Using block has closed the stream, so the file is no longer open.
                File.Delete(resultFile)
            End If
        Catch ex As Exception
            ' Any failure leaves PmDrarodorUsers unchanged, which is Nothing on a first call, so
            ' DRARODORGlobals.ReadDrarodorUsers retries on its next call.
            m_loggingHandling.WriteLog("ConfigurationHandling.ReadDrarodorUsers, Fehler: " & ex.Message, 43)
        End Try
    End Sub

    ''' <summary>
    ''' Bild des Benutzers aus Resources\Users\&lt;Kürzel&gt;.png; Nothing, wenn es keines gibt.
    ''' </summary>
    Public Function GetUserImage(ByVal userCodeSet As String) As Drawing.Bitmap
        Dim imagePath As String = Glob.DrarodorApp.DRARODORLocalResourcePath & "\Users\" & userCodeSet & ".png"
        ' Checked after the path is built. In VB, & treats Nothing as empty, so building the path
        ' cannot throw.
        If String.IsNullOrWhiteSpace(userCodeSet) OrElse Not File.Exists(imagePath) Then Return Nothing
        Using stream As New FileStream(imagePath, FileMode.Open, FileAccess.Read)
            ' The image is copied into a new Bitmap so the returned image stays usable after the
            ' stream closes at End Using.
            Return New Drawing.Bitmap(Drawing.Image.FromStream(stream))
        End Using
    End Function
End Class
End Namespace
