' Keeps email reminders on disk as XML settings files, each paired with a folder of saved message
' files, all inside one reminder folder under the server path. Reading deserializes every matching
' XML into an EmailReminder and gives it sender initials and a color id that is numbered afresh on
' each read. Creating a reminder or a set back first picks a timestamp name that is free both as
' an XML file and as a folder, then saves the mail or its attachments into that folder and
' serializes the settings beside it. AddEmailToReminder, the path getters and GetAllAttachments
' first call CheckMainFile, which makes sure the folder exists and can move an older reminder into
' the folder layout and rewrite its XML. GetNextReminderDate works out the next occurrence from
' the repeat settings, and the save and delete functions overwrite or remove the XML together with
' its files.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports Microsoft.Office.Interop

''' <summary>
''' The only mutable state held here is m_colorIds. Reminder data lives in the files and in the
''' EmailReminder objects that callers pass back in, so the same instance can serve several
''' reminders in turn.
''' </summary>
Public Class EmailReminderSettingsHandling

#Region "Members"

    ''' <summary>
    ''' Supplies localized texts for type and repeat names, error texts and message box captions.
    ''' </summary>
    Dim m_languageHelper As LanguageHelper
    ''' <summary>
    ''' Receives info and error entries, each tagged with a numeric id.
    ''' </summary>
    Dim m_logger As LoggingHelper
    ''' <summary>
    ''' Provides ServerPath, the root under which GetReminderPath builds the reminder folder.
    ''' </summary>
    Dim m_pathesHelper As PathesHelper
    ''' <summary>
    ''' Maps a trimmed, lower-cased sender address to a color id, handed out in order of first
    ''' appearance. ResetColorIds replaces it at the start of every full read, so ids restart at 0
    ''' and depend on the order the files are listed in.
    ''' </summary>
    Dim m_colorIds As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

#End Region 'Members

#Region "Constructor"

    ''' <summary>
    ''' Only stores the three helpers and checks none of them, so a Nothing helper fails only when a
    ''' method first uses it.
    ''' </summary>
    Public Sub New(ByVal languageHelperSet As LanguageHelper, ByVal loggerSet As LoggingHelper, ByVal pathesHelperSet As PathesHelper)

        m_languageHelper = languageHelperSet
        m_logger = loggerSet
        m_pathesHelper = pathesHelperSet

    End Sub

#End Region 'Constructor

#Region "Public Functions"

    Public Function GetReminderPath(Optional createIfNotExists As Boolean = False) As String

        ' Builds the folder from ServerPath plus two fixed segments. Every reminder XML and every
        ' reminder file folder sits directly in this one location, for reading, creating and set
        ' backs alike.
        Dim reminderPath As String = System.IO.Path.Combine(m_pathesHelper.ServerPath, "WelleRex", "DRARODOREmailReminder")
        ' Readers pass False, so a missing folder just means there are no reminders. Only the
        ' create paths ask for the folder to be made. Because And does not short-circuit, the
        ' existence check runs in both cases.
        If createIfNotExists And Not System.IO.Directory.Exists(reminderPath) Then
            System.IO.Directory.CreateDirectory(reminderPath)
        End If
        Return reminderPath

    End Function


    ''' <summary>
    ''' Turns the reminder type into its localized label. Any value other than Reminder or Task
    ''' falls through to a fixed placeholder string.
    ''' </summary>
    Public Function GetTypeDescription(ByVal reminderTypeSet As EmailReminderType) As String

        Select Case reminderTypeSet
            Case EmailReminderType.Reminder
                Return m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_ReminderTypeReminder)
            Case EmailReminderType.Task
                Return m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_ReminderTypeTask)
            Case Else
                Return "???"
        End Select

    End Function


    ''' <summary>
    ''' A cheap check that deserializes nothing. It uses the same file pattern as
    ''' ReadAllEmailReminders, so both agree on which files count as reminders.
    ''' </summary>
    Public Function EmailRemindersExists() As Boolean

        Dim reminderPath As String = GetReminderPath()
        ' AndAlso keeps GetFiles from running on a missing folder, where it would throw
        ' DirectoryNotFoundException instead of returning False.
        If Directory.Exists(reminderPath) AndAlso Directory.GetFiles(reminderPath, "DRARODOREmailReminder*.xml").Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

#Region "Emailreminder lesen"

    ''' <summary>
    ''' Liest alle E-Mail-Reminder aus.
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadAllEmailReminders() As (Success As Boolean, ErrorText As String, Data As IEnumerable(Of EmailReminder))

        ' Starts in the failure state. errorText begins as a placeholder resource and is replaced
        ' only in the Catch, so a successful read still returns the placeholder, and callers must
        ' rely on Success rather than on the text.
        Dim success As Boolean = False
        Dim errorText = m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_ErrorReadEmailRemindersDummy)
        ' Stays Nothing when the reminder folder does not exist, and Success is still True in that
        ' case. Callers therefore have to treat Nothing as an empty result.
        Dim data As List(Of EmailReminder) = Nothing

        m_logger.LogInfo("EmailReminderSettingsHandling.ReadAllEmailReminders: Start", 55101)
        Try
            Dim reminderPath As String = GetReminderPath()
            If Directory.Exists(reminderPath) Then

                ' Restarts color numbering at 0 for this read, so the same sender can get a
                ' different id on a later read if the files come back in another order.
                ResetColorIds()
                data = New List(Of EmailReminder)
                m_logger.LogInfo("EmailReminderSettingsHandling.ReadAllEmailReminders: E-Mail-Reminder-Pfad existiert", 55105)
                ' Matches files whose names begin with the reminder prefix and end in .xml, the
                ' same names the create paths write. GetFiles returns each name already prefixed
                ' with reminderPath.
                For Each emailReminderFileName As String In Directory.GetFiles(reminderPath, "DRARODOREmailReminder*.xml")
                    Dim fullPathEmailReminder As String = System.IO.Path.Combine(reminderPath, emailReminderFileName)
                    m_logger.LogInfo($"EmailReminderSettingsHandling.ReadAllEmailReminders: Lese Datei: {fullPathEmailReminder}", 55106)
                    ' Guards against a file that disappears between the directory listing and the
                    ' open.
                    If File.Exists(fullPathEmailReminder) Then
                        m_logger.LogInfo("EmailReminderSettingsHandling.ReadAllEmailReminders: E-Mail-Reminder-Datei existiert", 55107)
                        ' The explicit root name must match the one the writers in this class pass
                        ' to their serializers, or deserialization fails and the whole read
                        ' aborts.
                        Dim serializerReader As New XmlSerializer(GetType(EmailReminderSettings), New XmlRootAttribute("EmailReminderSettings"))
                        Dim deseriaizedReminder As EmailReminderSettings = Nothing
                        ' The Using block closes the stream before the EmailReminder is built, so
                        ' the file is not held open while later files are read.
                        Using fileStreamReader As New FileStream(fullPathEmailReminder, FileMode.Open)
                            deseriaizedReminder = CType(serializerReader.Deserialize(fileStreamReader), EmailReminderSettings)
                        End Using
                        ' Initials and color id both come from SenderEmailAddress. Within one
                        ' read, every reminder from the same sender gets the same color id.
                        data.Add(New EmailReminder(fullPathEmailReminder, deseriaizedReminder, GetInitialsFromEmail(deseriaizedReminder.SenderEmailAddress), GetColorIdFromEmail(deseriaizedReminder.SenderEmailAddress)))
                        m_logger.LogInfo("EmailReminderSettingsHandling.ReadAllEmailReminders: Daten angehängt", 55108)
                    End If
                Next
            End If
            ' Also reached when the folder is missing, which gives Success True together with
            ' Nothing data.
            success = True
        Catch ex As Exception
            ' A single unreadable file aborts the whole loop. The reminders collected so far are
            ' still returned, but Success stays False. The text becomes the header, a colon, then
            ' " message." for each exception down the inner chain; for example, two nested errors
            ' give "Header:  A. B.".
            Dim inner As Exception = ex
            errorText = m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_ErrorReadEmailRemindersHeader) & ": "
            Do While inner IsNot Nothing
                m_logger.LogError("EmailReminderSettingsHandling.ReadAllEmailReminders: Fehler: " & inner.Message, 55119)
                errorText = $"{errorText} {inner.Message}."
                inner = inner.InnerException
            Loop
        End Try

        Return (success, errorText, data)
    End Function

    ''' <summary>
    ''' Erstellt einen neuen Reminder basieren auf der Mail und den weitergegebenen Einstellungen.
    ''' </summary>
    ''' <param name="mailItemSet"></param>
    ''' <param name="emailReminderSettingsSet"></param>
    Public Sub CreateNewEmailReminder(ByVal mailItemSet As Outlook.MailItem, ByVal emailReminderSettingsSet As EmailReminderSettings)

        ' Flow: pick a free name, save the mail into a folder of that name, fill in the settings,
        ' then write the XML beside the folder. Errors are logged and shown in a message box
        ' rather than thrown, so the caller gets no result to check.
        m_logger.LogInfo("EmailReminderSettingsHandling.CreateNewEmailReminder Start", 1080)
        Try

            ' If either argument is Nothing, only an error is logged and nothing is written to
            ' disk.
            If mailItemSet IsNot Nothing AndAlso emailReminderSettingsSet IsNot Nothing Then
                m_logger.LogInfo("EmailReminderSettingsHandling.CreateNewEmailReminder Einstellungen vorhanden", 1081)
                ' Passing True creates the reminder root on first use; the following Exists check
                ' decides between writing and logging an error.
                Dim vzMailData As String = GetReminderPath(True)
                If Directory.Exists(vzMailData) Then

                    m_logger.LogInfo("EmailReminderSettingsHandling.CreateNewEmailReminder Zielverzeichnis existiert: " & vzMailData, 1082)

                    ' i counts attempts. The first candidate has no suffix, and later ones get
                    ' "_1", "_2" and so on.
                    Dim i As Long = 0
                    Dim vzMlusers As String
                    Dim fzNewFile As String
                    Do
                        ' The name is the prefix, an underscore, the timestamp as
                        ' yyyyMMdd_HHmmssfff, and a "_i" suffix after the first try. Now is read
                        ' again on every pass, so a retry can also land on a new millisecond
                        ' instead of taking the suffix.
                        vzMlusers = String.Format($"DRARODOREmailReminder_{Now:yyyyMMdd_HHmmssfff}{IIf(i = 0, "", $"_{i}")}")
                        fzNewFile = $"{vzMlusers}.xml"
                        i += 1
                    Loop While File.Exists(System.IO.Path.Combine(vzMailData, fzNewFile)) Or Directory.Exists(System.IO.Path.Combine(vzMailData, vzMlusers))
                    m_logger.LogInfo("EmailReminderSettingsHandling.CreateNewEmailReminder Zieldatei Konfiguration: " & System.IO.Path.Combine(vzMailData, fzNewFile), 1085)
                    m_logger.LogInfo("EmailReminderSettingsHandling.CreateNewEmailReminder Zielverzeichnis Dateien: " & System.IO.Path.Combine(vzMailData, vzMlusers), 1085)
                    ' Stores only the folder name, not a full path. CheckMainFile and
                    ' DeleteEmailReminder rebuild the full path from the XML file's directory.
                    emailReminderSettingsSet.DirectoryName = vzMlusers
                    ' onlyHtml False makes SaveEmail write both Email_NNN.msg and Email_NNN.html
                    ' into the new folder. In an empty folder NNN is 001.
                    Dim resultSaveEmail = SaveEmail(mailItemSet, System.IO.Path.Combine(vzMailData, vzMlusers), False)
                    ' When saving fails, SaveEmail has already shown its own message box and no
                    ' XML is written. The folder SaveEmail created may already exist at that
                    ' point.
                    If resultSaveEmail.Success Then

                        emailReminderSettingsSet.EmailSubject = mailItemSet.Subject
                        ' MainFileData keeps file names relative to the reminder folder, plus the
                        ' name of any companion folder found for the HTML file.
                        emailReminderSettingsSet.MainFileData = New EmailReminderFileData(EmailReminderFileType.Email, New EmailReminderFileDataEmail(mailItemSet.Subject, resultSaveEmail.FileNameMsg, resultSaveEmail.FileNameHtml, resultSaveEmail.DirectoryName))
                        ' FilePathEmailMsg, unlike the names in MainFileData, is an absolute path.
                        ' DeleteEmailReminder and CheckMainFile read it as a full path.
                        emailReminderSettingsSet.FilePathEmailMsg = System.IO.Path.Combine(vzMailData, vzMlusers, resultSaveEmail.FileNameMsg)

                        ' FileMode.Create is used even though the loop above has already shown
                        ' that the name is unused.
                        Dim fileStreamWriter As New FileStream(System.IO.Path.Combine(vzMailData, fzNewFile), FileMode.Create, FileAccess.Write)
                        ' The settings XML is written as indented UTF-8, the layout that every
                        ' other writer in this class also produces.
                        Dim xmlWriter As New XmlTextWriter(fileStreamWriter, System.Text.Encoding.UTF8)
                        xmlWriter.Formatting = Formatting.Indented

                        Dim serializerWriter As XmlSerializer
                        serializerWriter = New XmlSerializer(GetType(EmailReminderSettings), New XmlRootAttribute("EmailReminderSettings"))
                        serializerWriter.Serialize(xmlWriter, emailReminderSettingsSet)
                        ' Closing the XmlTextWriter also closes the FileStream under it, which
                        ' flushes the XML to disk.
                        xmlWriter.Close()

                        m_logger.LogInfo("EmailReminderSettingsHandling.CreateNewEmailReminder gespeichert", 1086)

                    End If
                Else

                    m_logger.LogError("EmailReminderSettingsHandling.CreateNewEmailReminder Zielverzeichnis existiert nicht: " & vzMailData, 1087)

                End If
            Else

                m_logger.LogError("EmailReminderSettingsHandling.CreateNewEmailReminder keine Einstellungen vorhanden", 1088)

            End If

        Catch ex As Exception

            Dim inner As Exception = ex

            Do While inner IsNot Nothing
                m_logger.LogError("EmailReminderSettingsHandling.CreateNewEmailReminder Fehler: " & inner.Message, 1089)
                inner = inner.InnerException
            Loop
            ' Only the outer exception's message appears in the message box; the inner chain goes
            ' to the log alone.
            MsgBox($"EmailReminderSettingsHandling.CreateNewEmailReminder {m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_MsgBox_Error)}: {ex.Message}", , m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))

        End Try

        m_logger.LogError("EmailReminderSettingsHandling.CreateNewEmailReminder Ende", 1090)

    End Sub

    ''' <summary>
    ''' Erstellt einen Set Back aus den Anhängen.
    ''' </summary>
    ''' <param name="mailAttachments"></param>
    Public Function CreateSetBack(ByVal mailAttachments As Outlook.Attachments, timeSpanAdd As TimeSpan) As Boolean

        ' Rebuilds a reminder from a mail's attachments. It finds the first attached settings XML,
        ' reads it, restarts its dates at now plus timeSpanAdd, saves the .msg attachments into a
        ' new folder and writes a fresh XML. It returns True once the reminder folder exists and
        ' no exception occurs, even if no settings attachment matched. It returns False when the
        ' attachments are Nothing, when the folder is missing, or after an error.
        m_logger.LogInfo("EmailReminderSettingsHandling.CreateSetBack Start", 1080)
        Try

            ' A Nothing collection leads to the error log entry at the end of this If, and the
            ' function then returns False.
            If mailAttachments IsNot Nothing Then
                m_logger.LogInfo("EmailReminderSettingsHandling.CreateSetBack Anhänge vorhanden", 1081)
                Dim vzMailData As String = GetReminderPath(True)
                If Directory.Exists(vzMailData) Then

                    m_logger.LogInfo("EmailReminderSettingsHandling.CreateSetBack Zielverzeichnis existiert: " & vzMailData, 1082)

                    ' Uses the same free-name search as CreateNewEmailReminder, so a set back can
                    ' never overwrite an existing reminder's XML or folder.
                    Dim i As Long = 0
                    Dim vzMlusers As String
                    Dim fzNewFile As String
                    Do
                        vzMlusers = String.Format($"DRARODOREmailReminder_{Now:yyyyMMdd_HHmmssfff}{IIf(i = 0, "", $"_{i}")}")
                        fzNewFile = $"{vzMlusers}.xml"
                        i += 1
                    Loop While File.Exists(System.IO.Path.Combine(vzMailData, fzNewFile)) Or Directory.Exists(System.IO.Path.Combine(vzMailData, vzMlusers))
                    m_logger.LogInfo("EmailReminderSettingsHandling.CreateSetBack Zieldatei Konfiguration: " & System.IO.Path.Combine(vzMailData, fzNewFile), 1085)
                    m_logger.LogInfo("EmailReminderSettingsHandling.CreateSetBack Zielverzeichnis Dateien: " & System.IO.Path.Combine(vzMailData, vzMlusers), 1085)

                    ' Only the first attachment that matches the pattern is used; any further
                    ' settings XMLs are ignored.
                    Dim mailAttachmentSetBackSettings As Outlook.Attachment = Nothing
                    For Each mailAttachment As Outlook.Attachment In mailAttachments
                        ' In Like, each # matches one digit, so this accepts the prefix, eight
                        ' digits, an underscore, nine digits, then anything, ending in .xml. That
                        ' is the yyyyMMdd_HHmmssfff shape the create paths use; a trailing "_1"
                        ' suffix is covered by the asterisk.
                        If mailAttachment.FileName Like "DRARODOREmailReminder_########_#########*.xml" Then
                            mailAttachmentSetBackSettings = mailAttachment
                            Exit For
                        End If
                    Next

                    If mailAttachmentSetBackSettings IsNot Nothing Then

                        ' Dateiname könnte noch nicht enthalten sein, für den Original Settings-File. 
                        ' Neueste Version des Addins erzeugt bereits aber beide Dateien.
                        mailAttachmentSetBackSettings.SaveAsFile(System.IO.Path.Combine(vzMailData, fzNewFile))
                        ' The folder is made here because the .msg attachments are saved straight
                        ' into it below.
                        Directory.CreateDirectory(System.IO.Path.Combine(vzMailData, vzMlusers))

                        ' The attachment is first saved as the new XML file so that XmlSerializer
                        ' can read it from disk with the same root name used everywhere else.
                        Dim serializerReader As New XmlSerializer(GetType(EmailReminderSettings), New XmlRootAttribute("EmailReminderSettings"))
                        Dim newSettings As EmailReminderSettings = Nothing
                        ' If the attached XML cannot be deserialized, the temporary copy is
                        ' removed and the exception is rethrown to the outer Catch. The newly
                        ' created folder stays behind.
                        Try
                            Using fileStreamReader As New FileStream(System.IO.Path.Combine(vzMailData, fzNewFile), FileMode.Open)
                                newSettings = CType(serializerReader.Deserialize(fileStreamReader), EmailReminderSettings)
                            End Using
                        Catch
                            File.Delete(System.IO.Path.Combine(vzMailData, fzNewFile))
                            Throw
                        End Try

                        ' The temporary copy is removed after reading. The final XML is written to
                        ' the same path only after the settings have been adjusted below.
                        File.Delete(System.IO.Path.Combine(vzMailData, fzNewFile))

                        ' Anfangsdaten setzen.
                        newSettings.NextReminderDate.ReminderDate = Date.Now.Add(timeSpanAdd)
                        ' Clears the history of completed reminder dates, so the set back starts
                        ' with no past reminders.
                        newSettings.DoneReminderDates = Nothing
                        ' The first reminder date is set to the same instant as the next one,
                        ' namely now plus timeSpanAdd.
                        newSettings.FirstReminderDate.ReminderDate = newSettings.NextReminderDate.ReminderDate
                        ' Without repeat settings, GetNextReminderDate returns its fallback value
                        ' for this reminder, so it fires once.
                        newSettings.ReminderRepeatSettings = Nothing
                        ' Points the settings at the new folder instead of the one named in the
                        ' attached XML.
                        newSettings.DirectoryName = vzMlusers
                        ' Cleared so that the path is set again only from a .msg attachment saved
                        ' below; with no such attachment it stays Nothing.
                        newSettings.FilePathEmailMsg = Nothing

                        ' Anhänge ergänzen.
                        i = 1
                        ' Replaces any additional files carried over from the attached XML,
                        ' because those names referred to another folder.
                        newSettings.AdditionalFiles = New List(Of EmailReminderFileData)
                        ' Walks the attachments a second time. Only names ending in .msg are saved
                        ' into the new folder, under the Email_NNN.msg name built from i.
                        For Each mailAttachment As Outlook.Attachment In mailAttachments
                            If mailAttachment.FileName Like "*.msg" Then
                                Dim fzEmailReminderMailMsg As String = $"Email_{i:000}.msg"
                                mailAttachment.SaveAsFile(System.IO.Path.Combine(vzMailData, vzMlusers, fzEmailReminderMailMsg))
                                ' While i is 1, the saved file becomes the main entry and the
                                ' absolute FilePathEmailMsg; any other value of i would add it to
                                ' AdditionalFiles instead.
                                If i = 1 Then
                                    newSettings.FilePathEmailMsg = System.IO.Path.Combine(vzMailData, vzMlusers, fzEmailReminderMailMsg)
                                    ' The attachment's DisplayName stands in for the subject. The
                                    ' HTML name and companion folder stay empty because only the
                                    ' .msg is saved here.
                                    newSettings.MainFileData = New EmailReminderFileData(EmailReminderFileType.Email, New EmailReminderFileDataEmail(mailAttachment.DisplayName, fzEmailReminderMailMsg, "", ""))
                                Else
                                    newSettings.AdditionalFiles.Add(New EmailReminderFileData(EmailReminderFileType.Email, New EmailReminderFileDataEmail(mailAttachment.DisplayName, fzEmailReminderMailMsg, "", "")))
                                End If
                            End If
                        Next

                        ' Creation and update times are set to the same instant, so the set back
                        ' counts as newly created.
                        newSettings.DateCreated = DateTime.Now
                        newSettings.DateUpdated = newSettings.DateCreated

                        ' The adjusted settings are written to the name that the temporary copy
                        ' used before.
                        Dim fileStreamWriter As New FileStream(System.IO.Path.Combine(vzMailData, fzNewFile), FileMode.Create, FileAccess.Write)
                        Dim xmlWriter As New XmlTextWriter(fileStreamWriter, System.Text.Encoding.UTF8)
                        xmlWriter.Formatting = Formatting.Indented

                        Dim serializerWriter As XmlSerializer
                        serializerWriter = New XmlSerializer(GetType(EmailReminderSettings), New XmlRootAttribute("EmailReminderSettings"))
                        serializerWriter.Serialize(xmlWriter, newSettings)
                        xmlWriter.Close()

                        m_logger.LogInfo("EmailReminderSettingsHandling.CreateSetBack gespeichert", 1086)

                    End If

                    ' Reached whether or not a settings attachment was found.
                    Return True
                Else

                    m_logger.LogError("EmailReminderSettingsHandling.CreateSetBack Zielverzeichnis existiert nicht: " & vzMailData, 1087)

                End If
            Else

                ' Reached when mailAttachments is Nothing.
                m_logger.LogError("EmailReminderSettingsHandling.CreateSetBack keine Einstellungen vorhanden", 1088)

            End If

        Catch ex As Exception

            Dim inner As Exception = ex

            Do While inner IsNot Nothing
                m_logger.LogError("EmailReminderSettingsHandling.CreateSetBack Fehler: " & inner.Message, 1089)
                inner = inner.InnerException
            Loop
            MsgBox($"EmailReminderSettingsHandling.CreateSetBack {m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_MsgBox_Error)}: {ex.Message}", , m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))

        End Try

        m_logger.LogError("EmailReminderSettingsHandling.CreateSetBack Ende", 1090)
        ' Returned after a caught error, missing attachments or a missing reminder folder.
        Return False

    End Function

#End Region 'Emailreminder lesen

#Region "Sub Mails hinzufügen"

    ''' <summary>
    ''' Fügt der weitergegebenen Mail zur übergebenen Entgegnung hinzu.
    ''' </summary>
    ''' <param name="emailReminderSet"></param>
    ''' <param name="mailItemSet"></param>
    Public Sub AddEmailToReminder(ByVal emailReminderSet As EmailReminder, ByVal mailItemSet As Outlook.MailItem)

        ' Appends a further mail to an existing reminder. It ensures the folder layout through
        ' CheckMainFile, saves the mail under the next free Email_NNN number, adds it to
        ' AdditionalFiles and rewrites the XML. Errors are shown in a message box and not
        ' returned.
        m_logger.LogInfo("EmailReminderSettingsHandling.AddEmailToReminder Start", 1080)
        Try

            ' If either argument is Nothing, nothing happens apart from the start and end log
            ' entries.
            If emailReminderSet IsNot Nothing AndAlso mailItemSet IsNot Nothing Then
                ' This call can already migrate an older reminder and rewrite its XML. If it
                ' returns an empty string, SaveEmail fails when it tries to create that folder and
                ' reports the error itself, so nothing is added.
                Dim reminderPathFiles As String = CheckMainFile(emailReminderSet)
                ' onlyHtml False writes both the .msg and the .html. Numbering continues after the
                ' highest pair in use, so the main mail's files stay untouched.
                Dim resultSaveEmail = SaveEmail(mailItemSet, reminderPathFiles, False)
                If resultSaveEmail.Success Then

                    ' AdditionalFiles must already be a list at this point; when it is Nothing the
                    ' Add throws and the error reaches the Catch below.
                    emailReminderSet.Settings.AdditionalFiles.Add(New EmailReminderFileData(EmailReminderFileType.Email, New EmailReminderFileDataEmail(mailItemSet.Subject, resultSaveEmail.FileNameMsg, resultSaveEmail.FileNameHtml, resultSaveEmail.DirectoryName)))
                    emailReminderSet.Settings.DateUpdated = DateTime.Now
                    ' The old XML is removed and written again in full from the in-memory
                    ' settings, which now include the new entry and the new DateUpdated.
                    If File.Exists(emailReminderSet.FilePath) Then
                        File.Delete(emailReminderSet.FilePath)
                    End If

                    Dim fileStreamWriter As New FileStream(emailReminderSet.FilePath, FileMode.Create, FileAccess.Write)
                    Dim xmlWriter As New XmlTextWriter(fileStreamWriter, System.Text.Encoding.UTF8)
                    xmlWriter.Formatting = Formatting.Indented

                    Dim serializerWriter As XmlSerializer
                    serializerWriter = New XmlSerializer(GetType(EmailReminderSettings), New XmlRootAttribute("EmailReminderSettings"))
                    serializerWriter.Serialize(xmlWriter, emailReminderSet.Settings)
                    xmlWriter.Close()

                    m_logger.LogInfo("EmailReminderSettingsHandling.CreateNewEmailReminder gespeichert", 1086)

                End If
            End If

        Catch ex As Exception

            ' Both the save of the mail and the rewrite of the XML report errors through this
            ' message box. A mail file that was saved before a later failure stays in the folder.
            Dim inner As Exception = ex

            Do While inner IsNot Nothing
                m_logger.LogError("EmailReminderSettingsHandling.AddEmailToReminder Fehler: " & inner.Message, 1089)
                inner = inner.InnerException
            Loop
            MsgBox($"EmailReminderSettingsHandling.AddEmailToReminder {m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_MsgBox_Error)}: {ex.Message}", , m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))

        End Try

        m_logger.LogError("EmailReminderSettingsHandling.AddEmailToReminder Ende", 1090)

    End Sub


    ''' <summary>
    ''' Tritt sicher, dass die Hauptdatei Template-fähig im temp-Verzeichnis existiert.
    ''' </summary>
    ''' <param name="emailReminderSet"></param>
    Public Function CheckMainFile(ByRef emailReminderSet As EmailReminder) As String

        ' Two paths. A reminder that already has a folder name and an email main entry with
        ' details only gets its folder ensured. Any other reminder is treated as the older layout:
        ' its folder is named after the XML file and filled from the files already there or from
        ' the standalone .msg, and then the XML is rewritten. ByRef does not matter here, because
        ' only the reminder's Settings are changed.
        If Not String.IsNullOrEmpty(emailReminderSet.Settings.DirectoryName) AndAlso emailReminderSet.Settings.MainFileData IsNot Nothing AndAlso emailReminderSet.Settings.MainFileData.FileType = EmailReminderFileType.Email AndAlso emailReminderSet.Settings.MainFileData.FileDataEmail IsNot Nothing Then

            ' The folder is the XML file's directory combined with the stored folder name.
            Dim reminderPathFiles As String = System.IO.Path.Combine(Path.GetDirectoryName(emailReminderSet.FilePath), emailReminderSet.Settings.DirectoryName)
            ' A failure to create the folder is reported, but the path is still returned, so
            ' callers' own Directory.Exists checks decide what to do next.
            Try

                If Not Directory.Exists(reminderPathFiles) Then
                    Directory.CreateDirectory(reminderPathFiles)
                End If

            Catch ex As Exception

                Dim inner As Exception = ex

                Do While inner IsNot Nothing
                    m_logger.LogError("EmailReminderSettingsHandling.CheckMainFile Fehler: " & inner.Message, 1089)
                    inner = inner.InnerException
                Loop
                MsgBox($"EmailReminderSettingsHandling.CheckMainFile {m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_MsgBox_Error)}: {ex.Message}", , m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))

            End Try

            Return reminderPathFiles

        Else
            Try

                ' The folder for the older layout is the XML path without its extension, so
                ' name.xml gets the sibling folder name.
                Dim reminderPathFiles As String = System.IO.Path.Combine(Path.GetDirectoryName(emailReminderSet.FilePath), Path.GetFileNameWithoutExtension(emailReminderSet.FilePath))
                If Not Directory.Exists(reminderPathFiles) Then
                    Directory.CreateDirectory(reminderPathFiles)
                End If

                ' Migration and the XML rewrite happen only when the absolute .msg path is set and
                ' the file still exists. Otherwise the folder path is returned unchanged.
                If Not String.IsNullOrEmpty(emailReminderSet.Settings.FilePathEmailMsg) AndAlso File.Exists(emailReminderSet.Settings.FilePathEmailMsg) Then

                    Dim i As Long = 1
                    Dim fzEmailReminderMailMsg As String = $"Email_{i:000}.msg"
                    Dim fzEmailReminderMailHtml As String = $"Email_{i:000}.html"
                    ' If Email_001.msg and Email_001.html both exist, the files were already moved
                    ' into the folder but the settings lack the records, so the entries are
                    ' rebuilt from the files.
                    If File.Exists(System.IO.Path.Combine(reminderPathFiles, fzEmailReminderMailMsg)) AndAlso File.Exists(System.IO.Path.Combine(reminderPathFiles, fzEmailReminderMailHtml)) Then
                        ' A subfolder whose name starts with the HTML file's base name and a
                        ' hyphen counts as its companion folder. The first match is used, and no
                        ' match gives an empty name.
                        Dim filesDirectorys() As String = Directory.GetDirectories(reminderPathFiles, $"{Path.GetFileNameWithoutExtension(fzEmailReminderMailHtml)}-*")
                        Dim filesDirectory As String = ""
                        If filesDirectorys IsNot Nothing AndAlso filesDirectorys.Count > 0 Then
                            filesDirectory = Path.GetFileName(filesDirectorys(0))
                        End If
                        emailReminderSet.Settings.DirectoryName = Path.GetFileName(reminderPathFiles)
                        ' The main entry takes the subject stored in the settings, because this
                        ' .msg is not opened here.
                        emailReminderSet.Settings.MainFileData = New EmailReminderFileData(EmailReminderFileType.Email, New EmailReminderFileDataEmail(emailReminderSet.Settings.EmailSubject, fzEmailReminderMailMsg, fzEmailReminderMailHtml, filesDirectory))
                        i = 2
                        ' Scans Email_002, Email_003 and onward and stops at the first number
                        ' where either the .msg or the .html is missing. For example, with
                        ' complete pairs 001 to 003 it adds entries 002 and 003 and stops at 004.
                        Do While True
                            fzEmailReminderMailMsg = $"Email_{i:000}.msg"
                            fzEmailReminderMailHtml = $"Email_{i:000}.html"
                            If Not (File.Exists(System.IO.Path.Combine(reminderPathFiles, fzEmailReminderMailMsg)) AndAlso File.Exists(System.IO.Path.Combine(reminderPathFiles, fzEmailReminderMailHtml))) Then
                                Exit Do
                            End If
                            filesDirectorys = Directory.GetDirectories(reminderPathFiles, $"{Path.GetFileNameWithoutExtension(fzEmailReminderMailHtml)}-*")
                            filesDirectory = ""
                            If filesDirectorys IsNot Nothing AndAlso filesDirectorys.Count > 0 Then
                                filesDirectory = Path.GetFileName(filesDirectorys(0))
                            End If
                            If emailReminderSet.Settings.AdditionalFiles Is Nothing Then
                                emailReminderSet.Settings.AdditionalFiles = New List(Of EmailReminderFileData)
                            End If
                            ' The subject of each additional mail is read by opening its .msg as
                            ' an Outlook template through a new Application object. The item is
                            ' then closed with olDiscard, so nothing is written back to the file.
                            Dim mailItem = CType(New Microsoft.Office.Interop.Outlook.Application().CreateItemFromTemplate(System.IO.Path.Combine(reminderPathFiles, fzEmailReminderMailMsg)), Microsoft.Office.Interop.Outlook.MailItem)
                            Dim subject As String = mailItem.Subject
                            mailItem.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
                            emailReminderSet.Settings.AdditionalFiles.Add(New EmailReminderFileData(EmailReminderFileType.Email, New EmailReminderFileDataEmail(subject, fzEmailReminderMailMsg, fzEmailReminderMailHtml, filesDirectory)))
                            i += 1
                        Loop

                    Else
                        ' The folder has no first pair yet. The standalone .msg is opened as a
                        ' template, and SaveEmail with onlyHtml True writes only its HTML under
                        ' the next free number, together with any companion folder.
                        Dim mailItem = CType(New Microsoft.Office.Interop.Outlook.Application().CreateItemFromTemplate(emailReminderSet.Settings.FilePathEmailMsg), Microsoft.Office.Interop.Outlook.MailItem)
                        Dim resultSaveEmail = SaveEmail(mailItem, reminderPathFiles, True)
                        mailItem.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
                        ' The interop item is closed and the reference dropped before the .msg
                        ' file is moved below.
                        mailItem = Nothing
                        If resultSaveEmail.Success Then

                            ' The original .msg is moved into the folder under the .msg name that
                            ' matches the HTML just written. SaveEmail picked a number at which
                            ' neither file existed, so the target name is free.
                            File.Move(emailReminderSet.Settings.FilePathEmailMsg, System.IO.Path.Combine(reminderPathFiles, resultSaveEmail.FileNameMsg))
                            ' From here on the absolute path points into the reminder folder,
                            ' which is where DeleteEmailReminder looks for it.
                            emailReminderSet.Settings.FilePathEmailMsg = System.IO.Path.Combine(reminderPathFiles, resultSaveEmail.FileNameMsg)
                            emailReminderSet.Settings.DirectoryName = Path.GetFileName(reminderPathFiles)
                            emailReminderSet.Settings.MainFileData = New EmailReminderFileData(EmailReminderFileType.Email, New EmailReminderFileDataEmail(emailReminderSet.Settings.EmailSubject, resultSaveEmail.FileNameMsg, resultSaveEmail.FileNameHtml, resultSaveEmail.DirectoryName))

                        End If
                    End If

                    ' An unset creation date, which is the default Date value, is filled in from
                    ' the first reminder date, but capped at now so that a future first date never
                    ' becomes a creation date in the future.
                    If emailReminderSet.Settings.DateCreated = Nothing Then
                        emailReminderSet.Settings.DateCreated = emailReminderSet.Settings.FirstReminderDate.ReminderDate
                        If emailReminderSet.Settings.DateCreated > Date.Now Then
                            emailReminderSet.Settings.DateCreated = Date.Now
                        End If
                    End If
                    ' DateUpdated is set on every migration, so the rewrite below always changes
                    ' the stored XML.
                    emailReminderSet.Settings.DateUpdated = DateTime.Now

                    ' The XML is removed and written again from the migrated settings, so later
                    ' calls take the first, quick path.
                    If File.Exists(emailReminderSet.FilePath) Then
                        File.Delete(emailReminderSet.FilePath)
                    End If

                    Dim fileStreamWriter As New FileStream(emailReminderSet.FilePath, FileMode.Create, FileAccess.Write)
                    Dim xmlWriter As New XmlTextWriter(fileStreamWriter, System.Text.Encoding.UTF8)
                    xmlWriter.Formatting = Formatting.Indented

                    Dim serializerWriter As XmlSerializer
                    serializerWriter = New XmlSerializer(GetType(EmailReminderSettings), New XmlRootAttribute("EmailReminderSettings"))
                    serializerWriter.Serialize(xmlWriter, emailReminderSet.Settings)
                    xmlWriter.Close()

                    m_logger.LogInfo("EmailReminderSettingsHandling.CheckMainFile gespeichert", 1086)

                End If
                ' Returns the folder path whether or not a migration happened.
                Return reminderPathFiles

            Catch ex As Exception

                ' An error during migration is logged with its whole chain and shown in a message
                ' box, and the function then falls through to return an empty string.
                Dim inner As Exception = ex

                Do While inner IsNot Nothing
                    m_logger.LogError("EmailReminderSettingsHandling.CheckMainFile Fehler: " & inner.Message, 1089)
                    inner = inner.InnerException
                Loop
                MsgBox($"EmailReminderSettingsHandling.CheckMainFile {m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_MsgBox_Error)}: {ex.Message}", , m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))

            End Try

        End If

        ' Reached only after a caught error in the older-layout path; callers treat the empty
        ' string as "no folder".
        Return ""

    End Function

#End Region 'Sub Mails hinzufügen

#End Region 'Public Functions

#Region "Internal Function"

    ''' <summary>
    ''' Saves an Outlook mail into a folder under the first free number: Email_NNN.msg unless
    ''' onlyHtml is set, and always Email_NNN.html. It returns the names relative to the folder plus
    ''' any HTML companion folder name. On Nothing input or on any error it returns False with three
    ''' empty strings, after showing a message box in the error case.
    ''' </summary>
    Private Function SaveEmail(ByVal mailItemSet As Outlook.MailItem, filesPathSet As String, onlyHtml As Boolean) As (Success As Boolean, FileNameMsg As String, FileNameHtml As String, DirectoryName As String)

        m_logger.LogInfo("EmailReminderSettingsHandling.SaveEmail Start", 1090)
        If mailItemSet IsNot Nothing Then

            m_logger.LogInfo("EmailReminderSettingsHandling.SaveEmail E-Mail existiert", 1090)
            Try

                ' The folder is created on demand, so callers may pass a path that does not exist
                ' yet.
                If Not Directory.Exists(filesPathSet) Then
                    m_logger.LogInfo("EmailReminderSettingsHandling.SaveEmail Verzeichnis existiert nicht", 1090)
                    Directory.CreateDirectory(filesPathSet)
                    m_logger.LogInfo("EmailReminderSettingsHandling.SaveEmail Verzeichnis erstellt", 1090)
                End If

                If Directory.Exists(filesPathSet) Then

                    m_logger.LogInfo("EmailReminderSettingsHandling.SaveEmail Verzeichnis existiert", 1090)

                    ' Numbering starts at 001, and a number is skipped if either of its two files
                    ' exists, so the .msg and .html always share a number. For example, with
                    ' Email_001.msg, Email_001.html and Email_002.html present, the loop settles
                    ' on 003. The 000 format pads to three digits, and 1000 and above simply print
                    ' more digits.
                    Dim i As Long = 1
                    Dim fzEmailReminderMailMsg As String
                    Dim fzEmailReminderMailHtml As String
                    Do
                        fzEmailReminderMailMsg = $"Email_{i:000}.msg"
                        fzEmailReminderMailHtml = $"Email_{i:000}.html"
                        i += 1
                    Loop While File.Exists(System.IO.Path.Combine(filesPathSet, fzEmailReminderMailMsg)) Or File.Exists(System.IO.Path.Combine(filesPathSet, fzEmailReminderMailHtml))

                    ' With onlyHtml set, the .msg is left out here because CheckMainFile moves the
                    ' original .msg into place under this name instead.
                    If Not onlyHtml Then
                        m_logger.LogInfo($"EmailReminderSettingsHandling.SaveEmail Speichere E-Mail als {System.IO.Path.Combine(filesPathSet, fzEmailReminderMailMsg)}", 1090)
                        mailItemSet.SaveAs(System.IO.Path.Combine(filesPathSet, fzEmailReminderMailMsg), Outlook.OlSaveAsType.olMSG)
                    End If

                    m_logger.LogInfo($"EmailReminderSettingsHandling.SaveEmail Speichere E-Mail als {System.IO.Path.Combine(filesPathSet, fzEmailReminderMailHtml)}", 1090)
                    ' The HTML export can create a companion folder next to the HTML file; it is
                    ' looked up right after the save.
                    mailItemSet.SaveAs(System.IO.Path.Combine(filesPathSet, fzEmailReminderMailHtml), Outlook.OlSaveAsType.olHTML)

                    ' The companion folder is found by the same "base name plus hyphen" prefix
                    ' rule that CheckMainFile uses, and the first match is taken.
                    Dim filesDirectorys() As String = Directory.GetDirectories(filesPathSet, $"{Path.GetFileNameWithoutExtension(fzEmailReminderMailHtml)}-*")
                    Dim filesDirectory As String = ""
                    If filesDirectorys IsNot Nothing AndAlso filesDirectorys.Count > 0 Then
                        filesDirectory = Path.GetFileName(filesDirectorys(0))
                    End If

                    Return (True, fzEmailReminderMailMsg, fzEmailReminderMailHtml, filesDirectory)

                End If

            Catch ex As Exception

                Dim inner As Exception = ex

                Do While inner IsNot Nothing
                    m_logger.LogError("EmailReminderSettingsHandling.SaveEmail Fehler: " & inner.Message, 1090)
                    inner = inner.InnerException
                Loop
                MsgBox($"EmailReminderSettingsHandling.SaveEmail {m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_MsgBox_Error)}: {ex.Message}", , m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))

            End Try

        End If

        Return (False, "", "", "")

    End Function

#Region "Color ids"

    ''' <summary>
    ''' Swaps in a new dictionary, so the ids handed out by the previous read no longer apply.
    ''' </summary>
    Private Sub ResetColorIds()
        m_colorIds = New Dictionary(Of String, Integer)
    End Sub

    ''' <summary>
    ''' The key is trimmed and lower-cased, so differences in case or in surrounding spaces share
    ''' one id. An unseen address gets the current count as its id: the first sender gets 0, the
    ''' next distinct one 1, and a repeat of the first again 0. A blank address returns 0 without
    ''' adding an entry, so it shares the first sender's id.
    ''' </summary>
    Private Function GetColorIdFromEmail(emailAddressSet As String) As Integer

        Dim colorId As Integer = 0

        ' The map is never Nothing after construction or ResetColorIds, but it is recreated here
        ' if it is.
        If m_colorIds Is Nothing Then
            m_colorIds = New Dictionary(Of String, Integer)
        End If

        If Not String.IsNullOrWhiteSpace(emailAddressSet) Then

            If m_colorIds.ContainsKey(emailAddressSet.Trim.ToLower) Then
                colorId = m_colorIds(emailAddressSet.Trim.ToLower)
            Else
                colorId = m_colorIds.Count
                m_colorIds.Add(emailAddressSet.Trim.ToLower, colorId)
            End If

        End If

        Return colorId

    End Function

    ''' <summary>
    ''' Ermittelt aus einer E-Mail-Adresse die Anfangsbuchstaben.
    ''' </summary>
    ''' <param name="emailAddressSet">Die E-Mail-Adresse.</param>
    ''' <returns>Die Anfangsbuchstaben.</returns>
    Private Function GetInitialsFromEmail(emailAddressSet As String) As String

        Dim initials As String = ""
        If Not String.IsNullOrEmpty(emailAddressSet) Then

            ' Splits at every '.' and '@' and takes the upper-cased first character of the first
            ' two non-blank parts. For example, parts "ab", "cd", "ef" give "AC". With parts "",
            ' "ab", "" it gives just "A", and a string with no separators gives one letter.
            Dim emailAddressParts() As String = emailAddressSet.Split(New Char() {".", "@"})
            Dim i As Long = 0
            ' Stops after two letters or when the parts run out. Trim before Substring is safe,
            ' because a part that is not whitespace keeps at least one character after trimming.
            Do While initials.Length < 2 AndAlso i < emailAddressParts.Count
                If Not String.IsNullOrWhiteSpace(emailAddressParts(i)) Then
                    initials = $"{initials}{emailAddressParts(i).Trim.Substring(0, 1).ToUpper}"
                End If
                i += 1
            Loop

        End If

        Return initials

    End Function

#End Region 'Color ids

#Region "Last changes info"

    ''' <summary>
    ''' Wraps the repeat label in parentheses. NoRepeat and unknown values yield an empty string,
    ''' with no brackets.
    ''' </summary>
    Public Function GetRepeatTypeInfoWithBrackets(ByVal repeatType As EmailReminderRepeatType) As String

        Dim info As String = GetRepeatTypeInfo(repeatType).Trim
        If Not String.IsNullOrEmpty(info) Then
            info = $"({info})"
        End If
        Return info

    End Function

    ''' <summary>
    ''' NoRepeat and any unknown value both give an empty string, which the bracket variant relies
    ''' on to add no brackets.
    ''' </summary>
    Public Function GetRepeatTypeInfo(ByVal repeatType As EmailReminderRepeatType) As String

        Select Case repeatType
            Case EmailReminderRepeatType.NoRepeat
                Return ""
            Case EmailReminderRepeatType.Daily
                Return m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_RepeatTypeDaily)
            Case EmailReminderRepeatType.Weekly
                Return m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_RepeatTypeWeekly)
            Case EmailReminderRepeatType.Monthly
                Return m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_RepeatTypeMonthly)
            Case EmailReminderRepeatType.Yearly
                Return m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_RepeatTypeYearly)
            Case Else
                Return ""
        End Select

    End Function

#End Region 'Last changes info

#End Region 'Internal Function

#Region "Internal Friend"

    ''' <summary>
    ''' Resolves the folder through CheckMainFile, which can migrate the reminder and rewrite its
    ''' XML as a side effect. It returns an empty string for Nothing arguments, a part that is not
    ''' an email, or a missing folder. It does not check that the HTML file itself exists.
    ''' </summary>
    Friend Function GetHtmlFilePath(emailReminderSet As EmailReminder, emailReminderFileDataSet As EmailReminderFileData) As String

        If emailReminderSet IsNot Nothing AndAlso emailReminderFileDataSet IsNot Nothing Then

            Dim reminderPathFiles As String = CheckMainFile(emailReminderSet)
            If Directory.Exists(reminderPathFiles) AndAlso emailReminderFileDataSet.FileType = EmailReminderFileType.Email AndAlso emailReminderFileDataSet.FileDataEmail IsNot Nothing Then
                Return System.IO.Path.Combine(reminderPathFiles, emailReminderFileDataSet.FileDataEmail.FileNameHtml)
            End If

        End If
        Return ""

    End Function

    ''' <summary>
    ''' Works like GetHtmlFilePath but returns the .msg path. It declares no return type, so its
    ''' result is typed Object.
    ''' </summary>
    Friend Function GetFileDataFilePath(emailReminderSet As EmailReminder, emailReminderFileDataSet As EmailReminderFileData)

        If emailReminderSet IsNot Nothing AndAlso emailReminderFileDataSet IsNot Nothing Then

            Dim reminderPathFiles As String = CheckMainFile(emailReminderSet)
            If Directory.Exists(reminderPathFiles) AndAlso emailReminderFileDataSet.FileType = EmailReminderFileType.Email AndAlso emailReminderFileDataSet.FileDataEmail IsNot Nothing Then
                Return System.IO.Path.Combine(reminderPathFiles, emailReminderFileDataSet.FileDataEmail.FileNameMsg)
            End If

        End If
        Return ""

    End Function

    ''' <summary>
    ''' Finds the first occurrence after now by stepping forward from NextReminderDate according to
    ''' the repeat type, keeping the time of day. A value one day before now means "no next date".
    ''' That value is returned when the settings or their repeat part are Nothing, when the
    ''' type-specific settings are missing, for NoRepeat, and after the end date unless
    ''' noCheckOfEndDate is set.
    ''' </summary>
    Public Function GetNextReminderDate(ers As EmailReminderSettings, Optional noCheckOfEndDate As Boolean = False) As DateTime

        ' The fallback lies in the past, so callers can recognize "no further reminder" by
        ' comparing the result with now.
        Dim nextReminderDate As DateTime = Date.Now.AddDays(-1)

        Try

            If ers IsNot Nothing AndAlso ers.ReminderRepeatSettings IsNot Nothing Then
                Select Case ers.ReminderRepeatSettings.RepeatType
                    Case EmailReminderRepeatType.Daily
                        If ers.ReminderRepeatSettings.RepeatSettingsDaily IsNot Nothing Then
                            Select Case ers.ReminderRepeatSettings.RepeatSettingsDaily.DayType
                                Case EmailReminderRepeatDayType.AllNDays
                                    ' Adds RepeatDays until the date passes now, so RepeatDays has
                                    ' to be positive. For example, starting 10 days ago with
                                    ' RepeatDays 3 gives 7, 4 and 1 days ago, then 2 days ahead.
                                    nextReminderDate = ers.NextReminderDate.ReminderDate
                                    Do
                                        nextReminderDate = nextReminderDate.AddDays(ers.ReminderRepeatSettings.RepeatSettingsDaily.RepeatDays)
                                    Loop While nextReminderDate <= Date.Now
                                Case EmailReminderRepeatDayType.AllWorkDays
                                    ' Steps one day at a time until the date is after now and
                                    ' falls Monday to Friday. For example, starting Friday 9:00
                                    ' with now later that Friday skips Saturday and Sunday and
                                    ' returns Monday 9:00.
                                    nextReminderDate = ers.NextReminderDate.ReminderDate
                                    Do
                                        nextReminderDate = nextReminderDate.AddDays(1)
                                    Loop Until nextReminderDate > Date.Now And nextReminderDate.DayOfWeek <> DayOfWeek.Saturday And nextReminderDate.DayOfWeek <> DayOfWeek.Sunday
                            End Select
                        End If
                    Case EmailReminderRepeatType.Weekly
                        If ers.ReminderRepeatSettings.RepeatSettingsWeekly IsNot Nothing Then
                            ' Walks one day at a time. On every Monday it jumps RepeatWeeks minus
                            ' one whole weeks ahead, so RepeatWeeks 2 skips every other week. It
                            ' accepts the first day after now whose weekday flag is 1, so at least
                            ' one flag must be set.
                            nextReminderDate = ers.NextReminderDate.ReminderDate
                            Do
                                nextReminderDate = nextReminderDate.AddDays(1)
                                ' The final Monday test makes every Monday enter the block even
                                ' when it is not flagged, so that the week jump still happens at
                                ' each week boundary.
                                If (nextReminderDate.DayOfWeek = DayOfWeek.Monday AndAlso ers.ReminderRepeatSettings.RepeatSettingsWeekly.Monday = 1) OrElse
                                    (nextReminderDate.DayOfWeek = DayOfWeek.Tuesday AndAlso ers.ReminderRepeatSettings.RepeatSettingsWeekly.Tuesday = 1) OrElse
                                    (nextReminderDate.DayOfWeek = DayOfWeek.Wednesday AndAlso ers.ReminderRepeatSettings.RepeatSettingsWeekly.Wednesday = 1) OrElse
                                    (nextReminderDate.DayOfWeek = DayOfWeek.Thursday AndAlso ers.ReminderRepeatSettings.RepeatSettingsWeekly.Thursday = 1) OrElse
                                    (nextReminderDate.DayOfWeek = DayOfWeek.Friday AndAlso ers.ReminderRepeatSettings.RepeatSettingsWeekly.Friday = 1) OrElse
                                    (nextReminderDate.DayOfWeek = DayOfWeek.Saturday AndAlso ers.ReminderRepeatSettings.RepeatSettingsWeekly.Saturday = 1) OrElse
                                    (nextReminderDate.DayOfWeek = DayOfWeek.Sunday AndAlso ers.ReminderRepeatSettings.RepeatSettingsWeekly.Sunday = 1) OrElse
                                    nextReminderDate.DayOfWeek = DayOfWeek.Monday Then
                                    If nextReminderDate.DayOfWeek = DayOfWeek.Monday Then
                                        nextReminderDate = nextReminderDate.AddDays(7 * (ers.ReminderRepeatSettings.RepeatSettingsWeekly.RepeatWeeks - 1))
                                    End If
                                    ' A Monday is accepted only if its own flag is 1. For example,
                                    ' with Wednesday and Friday flagged and RepeatWeeks 2,
                                    ' starting on a Friday passes Saturday and Sunday, jumps from
                                    ' Monday to the Monday a week later, and settles on the
                                    ' Wednesday after it.
                                    If nextReminderDate > Date.Now And ((nextReminderDate.DayOfWeek <> DayOfWeek.Monday) Or (nextReminderDate.DayOfWeek = DayOfWeek.Monday And ers.ReminderRepeatSettings.RepeatSettingsWeekly.Monday = 1)) Then
                                        Exit Do
                                    End If
                                End If
                            Loop
                        End If
                    Case EmailReminderRepeatType.Monthly
                        If ers.ReminderRepeatSettings.RepeatSettingsMonthly IsNot Nothing Then
                            ' Each pass rewinds to the 1st of the current month, adds RepeatMonths
                            ' and then picks the day, repeating until the result is after now.
                            nextReminderDate = ers.NextReminderDate.ReminderDate
                            Do

                                ' Rewinding by single days rather than building a new date keeps
                                ' the time of day.
                                Do While nextReminderDate.Day > 1
                                    nextReminderDate = nextReminderDate.AddDays(-1)
                                Loop
                                nextReminderDate = nextReminderDate.AddMonths(ers.ReminderRepeatSettings.RepeatSettingsMonthly.RepeatMonths)
                                Select Case ers.ReminderRepeatSettings.RepeatSettingsMonthly.RepeatDayType
                                    Case EmailReminderMonthDayType.DayOfMonth
                                        ' Moves to day DayOfTheMonth. When the month is too short,
                                        ' the addition runs into the next month. For example, day
                                        ' 31 in a 30-day month lands on the 1st of the next month,
                                        ' and the loop below steps back to the 30th.
                                        nextReminderDate = nextReminderDate.AddDays(ers.ReminderRepeatSettings.RepeatSettingsMonthly.DayOfTheMonth - 1)
                                        ' Stepping back stops at the first day numbered 28 or
                                        ' higher, which is the last day of the short month. With
                                        ' day 30 in a 28-day February, it goes from the 2nd of
                                        ' March back through the 1st to the 28th.
                                        If ers.ReminderRepeatSettings.RepeatSettingsMonthly.DayOfTheMonth > 28 And nextReminderDate.Day < ers.ReminderRepeatSettings.RepeatSettingsMonthly.DayOfTheMonth Then
                                            Do
                                                nextReminderDate = nextReminderDate.AddDays(-1)
                                            Loop While nextReminderDate.Day < 28
                                        End If
                                    Case EmailReminderMonthDayType.DayOfWeek
                                        ' Weekday with Monday first numbers Monday as 1 through
                                        ' Sunday as 7, so DayOfTheWeek must lie in that range.
                                        ' Week n starts the search on day 1 + 7(n−1): for example,
                                        ' the 2nd Tuesday is the first Tuesday on or after the
                                        ' 8th.
                                        If ers.ReminderRepeatSettings.RepeatSettingsMonthly.WeekOfTheMonth <= 4 Then
                                            nextReminderDate = nextReminderDate.AddDays(7 * (ers.ReminderRepeatSettings.RepeatSettingsMonthly.WeekOfTheMonth - 1))
                                            Do While Weekday(nextReminderDate, FirstDayOfWeek.Monday) <> ers.ReminderRepeatSettings.RepeatSettingsMonthly.DayOfTheWeek
                                                nextReminderDate = nextReminderDate.AddDays(1)
                                            Loop
                                        Else
                                            ' A week number above 4 means the last such weekday:
                                            ' go to the 1st of the next month, then step back
                                            ' until the weekday matches.
                                            nextReminderDate = nextReminderDate.AddMonths(1)
                                            Do
                                                nextReminderDate = nextReminderDate.AddDays(-1)
                                            Loop While Weekday(nextReminderDate, FirstDayOfWeek.Monday) <> ers.ReminderRepeatSettings.RepeatSettingsMonthly.DayOfTheWeek
                                        End If
                                End Select
                            Loop While nextReminderDate <= Date.Now

                        End If
                    Case EmailReminderRepeatType.Yearly
                        If ers.ReminderRepeatSettings.RepeatSettingsYearly IsNot Nothing Then
                            ' Same scheme as monthly, but each pass rewinds to the first day of
                            ' January, adds RepeatYears, then Month minus one months, before
                            ' picking the day.
                            nextReminderDate = ers.NextReminderDate.ReminderDate
                            Do

                                Do While nextReminderDate.Day > 1
                                    nextReminderDate = nextReminderDate.AddDays(-1)
                                Loop
                                ' Stepping back by months from a 1st keeps the day at 1, so this
                                ' ends on the first day of January.
                                Do While nextReminderDate.Month > 1
                                    nextReminderDate = nextReminderDate.AddMonths(-1)
                                Loop
                                nextReminderDate = nextReminderDate.AddYears(ers.ReminderRepeatSettings.RepeatSettingsYearly.RepeatYears)
                                nextReminderDate = nextReminderDate.AddMonths(ers.ReminderRepeatSettings.RepeatSettingsYearly.Month - 1)
                                Select Case ers.ReminderRepeatSettings.RepeatSettingsYearly.RepeatDayType
                                    Case EmailReminderMonthDayType.DayOfMonth
                                        nextReminderDate = nextReminderDate.AddDays(ers.ReminderRepeatSettings.RepeatSettingsYearly.DayOfTheMonth - 1)
                                        If ers.ReminderRepeatSettings.RepeatSettingsYearly.DayOfTheMonth > 28 And nextReminderDate.Day < ers.ReminderRepeatSettings.RepeatSettingsYearly.DayOfTheMonth Then
                                            Do
                                                nextReminderDate = nextReminderDate.AddDays(-1)
                                            Loop While nextReminderDate.Day < 28
                                        End If
                                    Case EmailReminderMonthDayType.DayOfWeek
                                        If ers.ReminderRepeatSettings.RepeatSettingsYearly.WeekOfTheMonth <= 4 Then
                                            nextReminderDate = nextReminderDate.AddDays(7 * (ers.ReminderRepeatSettings.RepeatSettingsYearly.WeekOfTheMonth - 1))
                                            Do While Weekday(nextReminderDate, FirstDayOfWeek.Monday) <> ers.ReminderRepeatSettings.RepeatSettingsYearly.DayOfTheWeek
                                                nextReminderDate = nextReminderDate.AddDays(1)
                                            Loop
                                        Else
                                            nextReminderDate = nextReminderDate.AddMonths(1)
                                            Do
                                                nextReminderDate = nextReminderDate.AddDays(-1)
                                            Loop While Weekday(nextReminderDate, FirstDayOfWeek.Monday) <> ers.ReminderRepeatSettings.RepeatSettingsYearly.DayOfTheWeek
                                        End If
                                End Select
                            Loop While nextReminderDate <= Date.Now

                        End If
                End Select
                ' A date after RepeatEndDate turns back into the past fallback, and
                ' noCheckOfEndDate skips this test. For NoRepeat the result is already the
                ' fallback and stays unchanged.
                If Not noCheckOfEndDate Then
                    If nextReminderDate > ers.ReminderRepeatSettings.RepeatEndDate Then
                        nextReminderDate = Date.Now.AddDays(-1)
                    End If
                End If
            End If

        Catch ex As Exception

            ' Errors are only logged. The value reached before the error is returned, which can be
            ' the fallback or a date partway through the stepping.
            Dim inner As Exception = ex

            Do While inner IsNot Nothing
                m_logger.LogError($"EmailReminderSettingsHandling.GetNextReminderDate: Fehler: {inner.Message}", 55052)
                inner = inner.InnerException
            Loop

        End Try

        Return nextReminderDate

    End Function

    ''' <summary>
    ''' Speichert den E-Mail-Reminder.
    ''' </summary>
    ''' <param name="dataToSave">Die zu speichernden Daten.</param>
    ''' <returns>Status, ob Daten gespeichert werden konnten und ggf. Fehlermeldung.</returns>
    Public Function SaveEmailReminder(dataToSave As EmailReminder) As (Success As Boolean, ErrorText As String)

        ' Overwrites the XML at FilePath with the reminder's Settings and stamps DateUpdated. The
        ' message files are not touched. As in ReadAllEmailReminders, a successful save still
        ' returns the placeholder text.
        Dim success As Boolean = False
        Dim errorText = m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_ErrorSaveEmailReminderDummy)

        m_logger.LogInfo("EmailReminderSettingsHandling.SaveEmailReminder: Start", 55130)
        Try
            Dim fullPathEmailReminder As String = dataToSave.FilePath
            ' The old file is removed first and the settings are written again in full under the
            ' same path.
            If File.Exists(fullPathEmailReminder) Then
                m_logger.LogInfo($"EmailReminderSettingsHandling.SaveEmailReminder: Datei {fullPathEmailReminder} existiert, löschen", 55131)
                File.Delete(fullPathEmailReminder)
                m_logger.LogInfo($"EmailReminderSettingsHandling.SaveEmailReminder: Datei gelöschen", 55132)
            End If

            ' Stamping before serialization stores the new time in the file; it also changes the
            ' caller's settings object.
            dataToSave.Settings.DateUpdated = DateTime.Now

            Dim fileStreamWriter As New FileStream(fullPathEmailReminder, FileMode.Create, FileAccess.Write)
            Dim xmlWriter As New XmlTextWriter(fileStreamWriter, System.Text.Encoding.UTF8)
            xmlWriter.Formatting = Formatting.Indented

            Dim serializerWriter As XmlSerializer
            serializerWriter = New XmlSerializer(GetType(EmailReminderSettings), New XmlRootAttribute("EmailReminderSettings"))
            serializerWriter.Serialize(xmlWriter, dataToSave.Settings)
            xmlWriter.Close()

            m_logger.LogInfo($"EmailReminderSettingsHandling.SaveEmailReminder: Datei {fullPathEmailReminder} geschrieben", 55133)
            success = True
        Catch ex As Exception
            Dim inner As Exception = ex
            ' The error text is built the same way as in ReadAllEmailReminders: the header, then
            ' each message down the inner-exception chain.
            errorText = m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_ErrorSaveEmailReminderHeader) & ": "
            Do While inner IsNot Nothing
                m_logger.LogError("EmailReminderSettingsHandling.SaveEmailReminder: Fehler: " & inner.Message, 55149)
                errorText = $"{errorText} {inner.Message}."
                inner = inner.InnerException
            Loop
        End Try

        Return (success, errorText)
    End Function

    ''' <summary>
    ''' Löscht die übergebene E-Mail-Reminder-Eintragung.
    ''' </summary>
    ''' <param name="dataToDelete">Die zu löschenden Daten.</param>
    Public Function DeleteEmailReminder(dataToDelete As EmailReminder) As (Success As Boolean, ErrorText As String)

        ' Removes the XML, the absolute .msg path and the reminder's file folder with everything
        ' in it. The steps run in sequence, so a failure partway leaves the earlier deletions in
        ' place and reports Success False with the error chain.
        Dim success As Boolean = False
        Dim errorText = m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_ErrorDeleteEmailReminderDummy)

        m_logger.LogInfo("EmailReminderSettingsHandling.DeleteEmailReminder: Start", 55160)
        Try
            Dim fullPathEmailReminder As String = dataToDelete.FilePath
            If File.Exists(fullPathEmailReminder) Then
                m_logger.LogInfo($"EmailReminderSettingsHandling.DeleteEmailReminder: Daten-Datei {dataToDelete.FilePath} existiert, löschen", 55161)
                File.Delete(dataToDelete.FilePath)
                m_logger.LogInfo($"EmailReminderSettingsHandling.DeleteEmailReminder: Daten-Datei gelöschen", 55162)
            End If

            ' File.Exists returns False for Nothing or an empty path, so reminders without a
            ' stored .msg path skip this step.
            If File.Exists(dataToDelete.Settings.FilePathEmailMsg) Then
                m_logger.LogInfo($"EmailReminderSettingsHandling.DeleteEmailReminder: E-Mail-Datei {dataToDelete.Settings.FilePathEmailMsg} existiert, löschen", 55163)
                File.Delete(dataToDelete.Settings.FilePathEmailMsg)
                m_logger.LogInfo($"EmailReminderSettingsHandling.DeleteEmailReminder: E-Mail-Datei gelöschen", 55164)
            End If

            ' The folder is found by the same two rules CheckMainFile uses: the stored
            ' DirectoryName, or else the XML name without its extension.
            Dim reminderPathFiles As String = ""
            If Not String.IsNullOrEmpty(dataToDelete.Settings.DirectoryName) Then
                reminderPathFiles = System.IO.Path.Combine(Path.GetDirectoryName(dataToDelete.FilePath), dataToDelete.Settings.DirectoryName)
            Else
                reminderPathFiles = System.IO.Path.Combine(Path.GetDirectoryName(dataToDelete.FilePath), Path.GetFileNameWithoutExtension(dataToDelete.FilePath))
            End If
            If Directory.Exists(reminderPathFiles) Then
                ' The recursive delete also removes the .msg, .html and companion folders that
                ' SaveEmail created.
                Directory.Delete(reminderPathFiles, True)
            End If

            success = True
        Catch ex As Exception
            Dim inner As Exception = ex
            errorText = m_languageHelper.GetResource(EmailReminderLanguageResource.EmailReminderSettingsHandling_ErrorDeleteEmailReminderHeader) & ": "
            Do While inner IsNot Nothing
                m_logger.LogError("EmailReminderSettingsHandling.DeleteEmailReminder: Fehler: " & inner.Message, 55149)
                errorText = $"{errorText} {inner.Message}."
                inner = inner.InnerException
            Loop
        End Try

        Return (success, errorText)
    End Function

#End Region 'Internal Friend

#Region "Friend Fucntions"

    ''' <summary>
    ''' Lists the .msg paths that exist on disk: the main mail first, then the additional ones in
    ''' stored order. HTML files are not included. CheckMainFile runs first and can migrate the
    ''' reminder, and the reminder must not be Nothing.
    ''' </summary>
    Public Function GetAllAttachments(ByVal emailReminderSet As EmailReminder) As List(Of String)

        Dim emailReminderAttachments As New List(Of String)

        Dim reminderPathFiles As String = CheckMainFile(emailReminderSet)

        emailReminderAttachments.AddRange(GetPartAttachments(emailReminderSet.Settings.MainFileData, reminderPathFiles))

        If emailReminderSet.Settings.AdditionalFiles IsNot Nothing Then
            For Each part As EmailReminderFileData In emailReminderSet.Settings.AdditionalFiles
                emailReminderAttachments.AddRange(GetPartAttachments(part, reminderPathFiles))
            Next
        End If

        Return emailReminderAttachments

    End Function

    ''' <summary>
    ''' Returns at most one path, and only for email parts whose .msg exists in the given folder.
    ''' Other file types or Nothing give an empty list. An email part must carry FileDataEmail.
    ''' </summary>
    Public Function GetPartAttachments(ByVal part As EmailReminderFileData, ByVal pathFiles As String) As List(Of String)

        Dim emailReminderAttachments As New List(Of String)

        If part IsNot Nothing Then
            If part.FileType = EmailReminderFileType.Email Then
                If File.Exists(System.IO.Path.Combine(pathFiles, part.FileDataEmail.FileNameMsg)) Then
                    emailReminderAttachments.Add(System.IO.Path.Combine(pathFiles, part.FileDataEmail.FileNameMsg))
                End If
            End If
        End If

        Return emailReminderAttachments

    End Function

    ''' <summary>
    ''' Ermittelt den Betreff aus dem ReminderItem.
    ''' </summary>
    ''' <param name="item">Das ReminderItem.</param>
    ''' <returns>Den Betreff oder eine lerre Zeichenfolge.</returns>
    Public Function GetSubjectFromEmailReminderFileData(item As EmailReminderFileData) As String
        ' Only email parts carry a subject, which is taken from the stored data; other types give
        ' an empty string. The item must not be Nothing.
        If item.FileType = EmailReminderFileType.Email Then
            Return item.FileDataEmail.Subject
        End If
        Return ""
    End Function

#End Region 'Friend Fucntions

End Class
