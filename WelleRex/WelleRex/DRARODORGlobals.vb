' Central state holder for the add-in. The constructor creates the logging handler first, then the
' settings, application, archive and language objects, and exposes them as properties to the rest
' of the add-in. Initialize must be called after construction to apply the UI skin and load add-in
' data and configuration; failures in those guarded steps are logged and still end with the
' initialized flag set. Most methods either hand off to the logging, configuration, language or
' archive helpers, or start companion executables under DrarodorApp.DrarodorLocalPath. CRM calls
' go over a named pipe scoped to the current Windows user, and the reminder recipient list is kept
' as a five-entry most-recent list mirrored into an XML file and the config file.
Imports VelteRix

Namespace WelleRex
Public Class DRARODORGlobals
#Region "private vars"
    ''' <summary>
    ''' Logging handler owned by this instance; every log and log-path method of this class routes
    ''' through it, so it must exist before anything logs.
    ''' </summary>
    Private m_loggingHandling As LoggingHandling
#End Region
#Region "public properties"
    Public Property AddInData As AddInData
    Public Property DrarodorApp As DRARODORApplication
    Public Property EmailReminderSettings As EmailReminderSettings
    Public Property ProjectManagementSettings As ProjectManagementSettings
    Public Property DrarodorWebApiSettings As DrarodorWebApiSettings
    Public Property LanguageResourceHandling As LanguageResourceHandling
    Public Property ArchivHandlingData As ArchivHandlingData
    ''' <summary>
    ''' Outlook application object; it is not set here, and GetAccountAddresses reads its
    ''' Session.Accounts, so it must be assigned before that call.
    ''' </summary>
    Public Application As Microsoft.Office.Interop.Outlook.Application

    ''' <summary>
    ''' Configuration handler created in the constructor and given the logging handler only in
    ''' Initialize; CreateConfigFile, DeleteConfigFile, ReadDrarodorUsers, GetUserImage and the
    ''' reminder methods pass work to it.
    ''' </summary>
    Private m_configrationHandling As ConfigurationHandling
    ''' <summary>
    ''' False after construction, set True at the end of Initialize even when a guarded step failed,
    ''' so it means Initialize has run, not that every step succeeded.
    ''' </summary>
    Public Property IsInitalized As Boolean
    ''' <summary>
    ''' True only while Initialize is between its start and end.
    ''' </summary>
    Public Property InitalizeRunning As Boolean
    Public Property Ribbon As Microsoft.Office.Core.IRibbonUI
    Public Property refreshFromTimer As Boolean
#End Region

#Region "public read only properties"
    ''' <summary>
    ''' Not cached: each read makes a fresh pipe connection attempt through
    ''' CheckDrarodorCrmAvailable.
    ''' </summary>
    ReadOnly Property DrarodorCrmAvailable As Boolean
        Get
            Return CheckDrarodorCrmAvailable()
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Builds every owned helper with the flags cleared; AddInData receives this instance.
    ''' </summary>
    Sub New()
        refreshFromTimer = False
        IsInitalized = False
        InitalizeRunning = False
        ' LoggingHandling must be initialized first
        m_loggingHandling = New LoggingHandling
        WriteSystemLog("DRARODORGlobal.new", 21)
        AddInData = New AddInData(Me)
        DrarodorApp = New DRARODORApplication
        EmailReminderSettings = New EmailReminderSettings
        ProjectManagementSettings = New ProjectManagementSettings
        DrarodorWebApiSettings = New DrarodorWebApiSettings
        m_configrationHandling = New ConfigurationHandling
        ArchivHandlingData = New ArchivHandlingData
        LanguageResourceHandling = New LanguageResourceHandling
    End Sub


    ''' <summary>
    ''' Two independent guarded steps: a skin failure is logged and loading still runs. In the
    ''' second block, an exception from AddInData.Initialize skips the configuration initialization.
    ''' Each exception is logged once per level of its inner-exception chain and then swallowed.
    ''' </summary>
    Public Sub Initialize()
        DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORGlobals.Initialize Start", 26100)
        IsInitalized = False
        InitalizeRunning = True

        Try
            Call DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(DevExpress.LookAndFeel.SkinStyle.Office2019White)
        Catch ex As Exception
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORGlobals.Initialize, Fehler: " + cEx.Message, 26103)
                cEx = cEx.InnerException
            Loop
        End Try

        Try
            DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORGlobals.Initialize vor AddInData.Initialize()", 26104)
            AddInData.Initialize()
            DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORGlobals.Initialize nach AddInData.Initialize()", 26105)
            ' Configuration initialization receives the logging handler created in the
            ' constructor.
            m_configrationHandling.Initialize(m_loggingHandling)
            DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORGlobals.Initialize nach m_configrationHandling.Initialize(m_loggingHandling)", 26106)
        Catch ex As Exception
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORGlobals.Initialize, Fehler: " + cEx.Message, 26107)
                cEx = cEx.InnerException
            Loop
        End Try

        ' Reached after caught failures too, so callers cannot tell from these flags whether
        ' loading succeeded.
        IsInitalized = True
        InitalizeRunning = False

        DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORGlobals.Initialize Ende", 26109)

    End Sub


    ''' <summary>
    ''' Creates the directory, including missing parent folders, only when it does not already
    ''' exist.
    ''' </summary>
    Sub CheckDirectory(ByVal PathToCheck As String)
        If Not IO.Directory.Exists(PathToCheck) Then
            IO.Directory.CreateDirectory(PathToCheck)
        End If
    End Sub

    ''' <summary>
    ''' The command line is plain concatenation of executable path, CallCommand and CallOption
    ''' separated by spaces, so arguments with spaces must be quoted by the caller. Foreground False
    ''' starts the program minimized without focus; Wait is handed to Shell to block until the
    ''' program exits.
    ''' </summary>
    Sub StartDRARODORMessenger(ByVal CallCommand As String, ByVal CallOption As String, ByVal Wait As Boolean, ByVal Foreground As Boolean)
        WriteSystemLog("DRARODORGlobal.StartDRARODORMessenger: " & DrarodorApp.DrarodorLocalPath & "\DRARODORMessageVonEmail.exe " & CallCommand & " " & CallOption, 1130)
        Dim DisplayConst As Microsoft.VisualBasic.AppWinStyle = Microsoft.VisualBasic.AppWinStyle.NormalFocus
        If Not Foreground Then DisplayConst = Microsoft.VisualBasic.AppWinStyle.MinimizedNoFocus
        Shell(DrarodorApp.DrarodorLocalPath & "\DRARODORMessageVonEmail.exe " & CallCommand & " " & CallOption, DisplayConst, Wait)
    End Sub

    ''' <summary>
    ''' Starts the inquiry executable in the foreground and returns immediately, since Shell is
    ''' called without waiting.
    ''' </summary>
    Sub StartDRARODORAnfrageEmail(ByVal CallCommand As String)
        WriteSystemLog("DRARODORGlobal.StartDRARODORAnfrageEmail: " & DrarodorApp.DrarodorLocalPath & "\DRARODORAnfrageEmail.exe " & CallCommand, 1140)
        Shell(DrarodorApp.DrarodorLocalPath & "\DRARODORAnfrageEmail.exe " & CallCommand, Microsoft.VisualBasic.AppWinStyle.NormalFocus)
    End Sub

    ''' <summary>
    ''' Returns the child process exit code, or -1 when starting or waiting throws. aoOnlyFiles
    ''' selects the post-archiving executable, any other option the main archiving executable. The
    ''' data path is wrapped in double quotes so it stays one argument, e.g. C:\Temp\mails.xml gives
    ''' /multi_email:1 /email_data:"C:\Temp\mails.xml".
    ''' </summary>
    Function StartDRARODOROutlookArchivForMultiEmails(ByVal FilePathData As String, ByVal archiveOption As COAArchiveOption) As Integer
        StartDRARODOROutlookArchivForMultiEmails = -1
        Try
            Dim proc As Process
            If archiveOption = COAArchiveOption.aoOnlyFiles Then
                WriteSystemLog("DRARODORGlobal.StartDRARODOROutlookArchivForMultiEmails: " & DrarodorApp.DrarodorLocalPath & "\DRARODOROutlookNachArchivierung.exe /multi_email:1 /email_data:" + Chr(34) + FilePathData + Chr(34), 1150)
                proc = Process.Start(DrarodorApp.DrarodorLocalPath & "\DRARODOROutlookNachArchivierung.exe", "/multi_email:1 /email_data:" + Chr(34) + FilePathData + Chr(34))
                proc.WaitForExit()
            Else
                WriteSystemLog("DRARODORGlobal.StartDRARODOROutlookArchivForMultiEmails: " & DrarodorApp.DrarodorLocalPath & "\DRARODOROutlookArchivierung.exe /multi_email:1 /email_data:" + Chr(34) + FilePathData + Chr(34), 1150)
                proc = Process.Start(DrarodorApp.DrarodorLocalPath & "\DRARODOROutlookArchivierung.exe", "/multi_email:1 /email_data:" + Chr(34) + FilePathData + Chr(34))
                proc.WaitForExit()
            End If

            WriteSystemLog("DRARODORGlobal.StartDRARODOROutlookArchivForMultiEmails Nach Warten", 1151)
            ' ExitCode is only readable once the process has exited, so the -1 default stays
            ' otherwise.
            If proc.HasExited Then
                WriteSystemLog("DRARODORGlobal.StartDRARODOROutlookArchivForMultiEmails HasExited", 1152)
                StartDRARODOROutlookArchivForMultiEmails = proc.ExitCode
            End If
            WriteSystemLog("DRARODORGlobal.StartDRARODOROutlookArchivForMultiEmails Ende: " & StartDRARODOROutlookArchivForMultiEmails.ToString, 1152)
        Catch ex As Exception
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.StartDRARODOROutlookArchivForMultiEmails, Fehler: " + cEx.Message, 43)
                cEx = cEx.InnerException
            Loop
        End Try
    End Function

    ''' <summary>
    ''' Checks only the main archiving executable, not the post-archiving one used for aoOnlyFiles.
    ''' </summary>
    Function CheckArchiveToolExists() As Boolean
        CheckArchiveToolExists = System.IO.File.Exists(DrarodorApp.DrarodorLocalPath & "\DRARODOROutlookArchivierung.exe")
    End Function

    ''' <summary>
    ''' Every listed action needs a complete installation; inquiry, newsletter and archive actions
    ''' also need their own permission flag. An action not listed yields False. A False result shows
    ''' a localized message box unless SuppressInfo is True.
    ''' </summary>
    Function CheckFunctionAvailible(ByVal ActionType As COAAction, Optional ByVal SuppressInfo As Boolean = False) As Boolean
        CheckFunctionAvailible = False
        WriteSystemLog("DRARODORGlobal.CheckFunctionAvailible Start: " & ActionType.ToString, 1160)
        Select Case ActionType
            Case COAAction.COA_FT_CallInfo,
             COAAction.COA_FT_CallArchiv,
             COAAction.COA_FT_NewOrder,
             COAAction.COA_FT_NewOffer,
             COAAction.COA_FT_NewLetter,
             COAAction.COA_FT_AddBoilerPlateText
                If DrarodorApp.InstallationComplete Then
                    CheckFunctionAvailible = True
                End If
            Case COAAction.COA_FT_SelectSupplier,
             COAAction.COA_FT_SendInquiry
                ' Both flags are evaluated; either being False blocks the action.
                If DrarodorApp.InstallationComplete And DrarodorApp.InquiryAllowed Then
                    CheckFunctionAvailible = True
                End If
            Case COAAction.COA_FT_SendNewsletter
                If DrarodorApp.InstallationComplete And DrarodorApp.NewsletterAllowed Then
                    CheckFunctionAvailible = True
                End If
            Case COAAction.COA_FT_Archive
                If DrarodorApp.InstallationComplete And DrarodorApp.ArchiveAllowed Then
                    CheckFunctionAvailible = True
                End If
        End Select

        If Not CheckFunctionAvailible And Not SuppressInfo Then
            MsgBox(DRARODORGlobalsHelper.DRARODORGlob.GetResourceString("ui.message.functionNotAvailible"))
        End If
        WriteSystemLog("DRARODORGlobal.CheckFunctionAvailible Ende: " & CheckFunctionAvailible, 1161)
    End Function

    ''' <summary>
    ''' Uses the older lookup of LanguageResourceHandling.
    ''' </summary>
    Function GetResourceString(ByVal ResourceId As String) As String
        GetResourceString = LanguageResourceHandling.GetResourceStringOld(ResourceId)
    End Function

    Function Resource_Description(ByVal ResourceId As Integer) As String
        Resource_Description = LanguageResourceHandling.Resource_Description(ResourceId)
    End Function

    Sub LoadLanguageStrings(ByVal languageFilePath As String)
        Call LanguageResourceHandling.LoadLanguageStringsOld(languageFilePath)
    End Sub

    ''' <summary>
    ''' Returns Object as passed through from DrarodorApp.CheckGlobalActive.
    ''' </summary>
    Function CheckGlobalActive(ByVal globalNo As Long) As Object
        CheckGlobalActive = DrarodorApp.CheckGlobalActive(globalNo)
    End Function

    ''' <summary>
    ''' Returns the cached user list; when it is Nothing the configuration handler re-reads it and
    ''' the property is read again, which can still be Nothing if the re-read sets nothing.
    ''' </summary>
    Friend Function ReadDrarodorUsers() As ProjectManagementDrarodorUsers
        If ProjectManagementSettings.PmDrarodorUsers IsNot Nothing Then
            ReadDrarodorUsers = ProjectManagementSettings.PmDrarodorUsers
        Else
            m_configrationHandling.ReadDrarodorUsers()        'neu einlesen
            ReadDrarodorUsers = ProjectManagementSettings.PmDrarodorUsers
        End If
    End Function

    Private Function CheckDrarodorCrmAvailable() As Boolean
        Dim pipeName As String = "drarodor.crm." & System.Security.Principal.WindowsIdentity.GetCurrent().Name
        ' Versuche eine Verbindung zum NamedPipeServerStream herzustellen
        Dim client As New DRARODOR.PipeCommunications.PipeClient(Nothing, pipeName)
        Dim pipeStream As IO.Pipes.PipeStream
        Try
            ' A zero timeout probes without waiting; a successful connection is closed at once
            ' because only reachability is tested.
            pipeStream = client.Connect(0)
            pipeStream.Close()
            Return True
        Catch ex As TimeoutException
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.CheckProjectManagementAvailible, Fehler (TimeoutException): " + cEx.Message, 43)
                cEx = cEx.InnerException
            Loop
            Return False
        Catch ex As ArgumentOutOfRangeException
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.CheckProjectManagementAvailible, Fehler (ArgumentOutOfRangeException): " + cEx.Message, 43)
                cEx = cEx.InnerException
            Loop
            Return False
        Catch ex As InvalidOperationException
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.CheckProjectManagementAvailible, Fehler (InvalidOperationException): " + cEx.Message, 43)
                cEx = cEx.InnerException
            Loop
            Return False
        Catch ex As IO.IOException
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.CheckProjectManagementAvailible, Fehler (IOException): " + cEx.Message, 43)
                cEx = cEx.InnerException
            Loop
            Return True
        Catch ex As Exception
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.CheckProjectManagementAvailible, Fehler (Exception): " + cEx.Message, 43)
                cEx = cEx.InnerException
            Loop
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one Main.SearchContact request and reads one reply over the same per-user pipe;
    ''' returns True only when the reply header equals OK ignoring case, and False for any other
    ''' header or any exception.
    ''' </summary>
    Friend Function CallCrmByMailAddress(ByVal emailAddress As String) As Boolean
        Dim pipeName As String = "drarodor.crm." & System.Security.Principal.WindowsIdentity.GetCurrent().Name
        ' Versuche eine Verbindung zum NamedPipeServerStream herzustellen
        Dim client As New DRARODOR.PipeCommunications.PipeClient(Nothing, pipeName)
        Try
            Dim pipeStream As IO.Pipes.PipeStream = client.Connect(0)

            Dim messageText As String = $"{{ ""SearchValue"":""{emailAddress}"" }}"

            Dim nachricht As DRARODOR.PipeCommunications.PipeMessage = DRARODOR.PipeCommunications.MessageHelper.TextMessage("Main.SearchContact", messageText)
            DRARODOR.PipeCommunications.MessageHelper.WriteMessage(pipeStream, nachricht)

            nachricht = DRARODOR.PipeCommunications.MessageHelper.GetMessage(pipeStream)

            Dim nachrichtHeader As String = nachricht.Header
            Dim nachrichtText As String = DRARODOR.PipeCommunications.MessageHelper.GetContentAsString(nachricht)

            ' A non-OK header is logged with the reply text before False is returned.
            If Not nachrichtHeader.Equals("OK", StringComparison.InvariantCultureIgnoreCase) Then
                WriteLog("DRARODORGlobals.CallCrmByMailAddress, Fehler (Ausführung): (" & nachrichtHeader & ") " & nachrichtText, 43)
            End If
            pipeStream.Close()
            Return nachrichtHeader.Equals("OK", StringComparison.InvariantCultureIgnoreCase)
        Catch ex As TimeoutException
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.CallCrmByMailAddress, Fehler (TimeoutException): " + cEx.Message, 43)
                cEx = cEx.InnerException
            Loop
        Catch ex As ArgumentOutOfRangeException
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.CallCrmByMailAddress, Fehler (ArgumentOutOfRangeException): " + cEx.Message, 43)
                cEx = cEx.InnerException
            Loop
        Catch ex As InvalidOperationException
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.CallCrmByMailAddress, Fehler (InvalidOperationException): " + cEx.Message, 43)
                cEx = cEx.InnerException
            Loop
        Catch ex As IO.IOException
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.CallCrmByMailAddress, Fehler (IOException): " + cEx.Message, 43)
                cEx = cEx.InnerException
            Loop
        Catch ex As Exception
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.CallCrmByMailAddress, Fehler (Exception): " + cEx.Message, 43)
                cEx = cEx.InnerException
            Loop
        End Try
        Return False
    End Function

    Sub SaveEmailArchivingNeededChangings()
        ArchivHandlingData.SaveEmailArchivingNeededChangings()
    End Sub

    Sub ReadEmailArchivingNeededChangings()
        ArchivHandlingData.ReadEmailArchivingNeededChangings()
    End Sub

    ''' <summary>
    ''' Collects the SMTP addresses of the Outlook session accounts whose address is not blank;
    ''' blank ones are logged and skipped. An exception ends the loop, is logged, and the addresses
    ''' gathered so far are returned.
    ''' </summary>
    Function GetAccountAddresses() As List(Of String)
        GetAccountAddresses = New List(Of String)
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("DRARODORGlobals.GetAccountAddresses: Start", 22800)
        Try
            For Each accountItem As Microsoft.Office.Interop.Outlook.Account In Application.Session.Accounts
                If accountItem IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(accountItem.SmtpAddress) Then
                    DRARODORGlobalsHelper.DRARODORGlob.WriteLog($"DRARODORGlobals.GetAccountAddresses: Adresse: {accountItem.SmtpAddress}, {accountItem.DisplayName}, {accountItem.UserName}, {accountItem.AccountType}", 22803)
                    GetAccountAddresses.Add(accountItem.SmtpAddress)
                Else
                    DRARODORGlobalsHelper.DRARODORGlob.WriteLog($"DRARODORGlobals.GetAccountAddresses: leere Adresse {accountItem.SmtpAddress}, {accountItem.DisplayName}, {accountItem.UserName}, {accountItem.AccountType}", 22804)
                End If
            Next accountItem
        Catch ex As Exception
            Dim cEx As Exception = ex
            Do While cEx IsNot Nothing
                WriteLog("DRARODORGlobals.GetAccountAddresses, Fehler: " + cEx.Message, 22251)
                cEx = cEx.InnerException
            Loop
        End Try
    End Function

    ''' <summary>
    ''' Keeps a most-recent-first list of at most five lowercased addresses: all copies are removed,
    ''' the address goes to the front, entries past index 4 are dropped. E.g. [a,b,c,d,e] plus "C"
    ''' gives [c,a,b,d,e]; plus "f" gives [f,a,b,c,d]. The XML file and the config file are then
    ''' rewritten.
    ''' </summary>
    Friend Sub SetReminderLastRecipientAddresses(recipientEmailAddress As String)
        While EmailReminderSettings.EmailReminderLastRecipientAddresses.Contains(recipientEmailAddress.ToLower)
            EmailReminderSettings.EmailReminderLastRecipientAddresses.Remove(recipientEmailAddress.ToLower)
        End While
        EmailReminderSettings.EmailReminderLastRecipientAddresses.Insert(0, recipientEmailAddress.ToLower)
        ' Loops rather than removing once, so a list that was already longer than five is also cut
        ' back.
        While EmailReminderSettings.EmailReminderLastRecipientAddresses.Count > 5
            EmailReminderSettings.EmailReminderLastRecipientAddresses.RemoveAt(5)
        End While
        CreateAddressInfoInDrarodorClient()
        m_configrationHandling.CreateConfigFile()
    End Sub

    ''' <summary>
    ''' Rewrites the file from scratch: an existing file is deleted, then a UTF-16,
    ''' four-space-indented document is written with an email_reminder_addresses root holding an
    ''' account_addresses group from the current Outlook accounts and a last_recipient_addresses
    ''' group from the recent list.
    ''' </summary>
    Public Sub CreateAddressInfoInDrarodorClient()
        Dim filePath As String = IO.Path.Combine(Me.DrarodorApp.DrarodorLocalPath, "WelleRexEmailReminderAddresses.xml")
        If System.IO.File.Exists(filePath) Then System.IO.File.Delete(filePath)

        Dim writer As New System.Xml.XmlTextWriter(filePath, New System.Text.UnicodeEncoding())
        writer.Formatting = Xml.Formatting.Indented
        writer.Indentation = 4
        writer.WriteStartDocument()
        writer.WriteStartElement("email_reminder_addresses")

        writer.WriteStartElement("account_addresses")
        Dim accountAddresses As List(Of String) = GetAccountAddresses()
        If accountAddresses IsNot Nothing Then
            For Each accountAddress As String In accountAddresses
                writer.WriteElementString("account_address", accountAddress)
            Next accountAddress
        End If
        writer.WriteEndElement()

        writer.WriteStartElement("last_recipient_addresses")
        If EmailReminderSettings.EmailReminderLastRecipientAddresses IsNot Nothing Then
            For Each lastRecipientAddress As String In EmailReminderSettings.EmailReminderLastRecipientAddresses
                writer.WriteElementString("last_recipient_address", lastRecipientAddress)
            Next lastRecipientAddress
        End If
        writer.WriteEndElement()

        writer.WriteEndElement()
        ' Close flushes and releases the file; without it the document can stay incomplete and
        ' locked.
        writer.Close()
    End Sub

    ''' <summary>
    ''' Acts only when auto-show is on and the scheduled time has passed. The executable is started
    ''' without waiting, and the schedule advances even if it is missing: interval 4 at 10:00 sets
    ''' the next show to 14:00, then the config file is saved.
    ''' </summary>
    Friend Sub ShowEmailReminderOverview()

        If EmailReminderSettings.EmailReminderOverviewAutoShow And EmailReminderSettings.EmailReminderOverviewNextShowDateTime < Date.Now Then
            Dim drarodorEmailReminderOverviewPath As String = IO.Path.Combine(Me.DrarodorApp.DrarodorLocalPath, "DRARODOREmailReminderAnzeige.exe")
            If System.IO.File.Exists(drarodorEmailReminderOverviewPath) Then
                Shell($"{drarodorEmailReminderOverviewPath} /CheckFiltered:1", AppWinStyle.NormalFocus, False)
            End If
            EmailReminderSettings.EmailReminderOverviewLastShowDateTime = Date.Now
            EmailReminderSettings.EmailReminderOverviewNextShowDateTime = EmailReminderSettings.EmailReminderOverviewLastShowDateTime.AddHours(EmailReminderSettings.EmailReminderOverviewAutoShowInterval)
            m_configrationHandling.CreateConfigFile()
        End If
    End Sub

    Sub CreateConfigFile()
        m_configrationHandling.CreateConfigFile()
    End Sub

    Sub DeleteConfigFile()
        m_configrationHandling.DeleteConfigFile()
    End Sub

    ''' <summary>
    ''' System log entries always carry an explicit event id, while WriteLog below defaults it to 0.
    ''' </summary>
    Sub WriteSystemLog(ByVal LogEntry As String, ByVal EventId As Integer)
        m_loggingHandling.WriteSystemLog(LogEntry, EventId)
    End Sub

    Sub WriteLog(ByVal LogEntry As String, Optional ByVal EventId As Integer = 0)
        m_loggingHandling.WriteLog(LogEntry, EventId)
    End Sub


    Sub SetLogFilePath(logFilePathSet As String)
        m_loggingHandling.SetLogFilePath(logFilePathSet)
    End Sub

    Function GetLogFilePath() As String
        Return m_loggingHandling.GetLogFilePath()
    End Function

    Function GetUserImage(userCodeSet As String) As Drawing.Bitmap
        Return m_configrationHandling.GetUserImage(userCodeSet)
    End Function

End Class


End Namespace
