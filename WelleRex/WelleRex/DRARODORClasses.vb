' Runs an external mail-job program once at startup and then on a repeating timer, reads the XML
' result file it writes, sends every mail listed there, deletes the file, and asks the reminder
' handler whether to show the email reminder overview. The constructor starts a background thread
' that runs the startup pass before it creates the timer. The timer handler switches the timer off
' while a frequent pass runs and back on afterwards. The remaining classes hold data: order item
' values with shared patterns for reading prices, quantities, article codes and addresses from
' text, column header pairs, and recipient data whose CheckAndSetData builds the salutation and
' address line.
Imports DRARODORGlobalsHelper
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

Namespace WelleRex
Public Class COAMailJobHandler
    ''' <summary>
    ''' Milliseconds: 5 * 60 * 1000 = 300000, five minutes. The timer is stopped during each run and
    ''' restarted after it, so this is the gap between the end of one run and the start of the next.
    ''' </summary>
    Private frequentRoutineInterval As Double = 5 * 60 * 1000
    ''' <summary>
    ''' Base event id. Each method adds its own offset: +1 start, +10..14 timer, +20..26 frequent
    ''' routine, +30..33 result handling.
    ''' </summary>
    Private mjEventId As Integer = 202000
    ''' <summary>
    ''' The timer is created only in initializeMailJobs, so it is Nothing until the startup pass has
    ''' ended. WithEvents lets the Handles clause attach mailJobTimer_Elapsed.
    ''' </summary>
    Private WithEvents mailJobTimer As Timers.Timer
    ''' <summary>
    ''' Set and cleared only in the Elapsed handler. A tick that arrives while it is True skips the
    ''' run but still re-enables the timer.
    ''' </summary>
    Private frequentRoutineIsRunning As Boolean
    ''' <summary>
    ''' The startup and frequent passes use this same instance.
    ''' </summary>
    Private m_EmailReminderHandler As New EmailReminderHandler

    ''' <summary>
    ''' Returns at once. The startup pass and the timer setup run on the new thread, so creating the
    ''' handler never waits for the external process.
    ''' </summary>
    Public Sub New()
        Dim initializer As New Threading.Thread(AddressOf initializeMailJobs)
        initializer.Start()
    End Sub

    Private Sub initializeMailJobs()
        ' The startup run finishes before the timer exists, so the first frequent run can never
        ' overlap it. An error of the startup run is logged, and the timer is still set up.
        Try
            Call startupRoutine()
        Catch ex As Exception
            DRARODORGlob.WriteLog("COAMailJobHandler.initializeMailJobs: Fehler: " & ex.Message, mjEventId + 1)
        End Try

        mailJobTimer = New Timers.Timer
        ' With a debugger attached, runs come every 10 seconds instead of every five minutes.
        If System.Diagnostics.Debugger.IsAttached Then
            mailJobTimer.Interval = 10 * 1000
        Else
            mailJobTimer.Interval = frequentRoutineInterval
        End If
        mailJobTimer.Enabled = True
    End Sub

    Private Sub startupRoutine()

        DRARODORGlob.WriteLog("COAMailJobHandler.startupRoutine Start startup Automail routine", mjEventId)
        ' The child process gets this path and is expected to write its results there. The name
        ' carries the start time to the second.
        Dim resultFile As String = IO.Path.Combine(DRARODORGlob.DrarodorApp.DRARODORLocalTempPath, "Emails" & Now.ToString("yyyyMMdd_HHmmss") & ".xml")
        ' The path is wrapped in double quotes so a temp folder with spaces still reaches the
        ' child as one argument.
        Dim job As New ProcessStartInfo(IO.Path.Combine(DRARODORGlob.DrarodorApp.DrarodorLocalPath, "DRARODORMailJob.exe"), "--mode=startup --resultPath=""" & resultFile & """")
        Dim p As Process = Process.Start(job)
        ' There is no timeout, so this call blocks for as long as the child runs. The result file
        ' is read only after the child has exited.
        p.WaitForExit()
        ' If the child wrote no file, nothing is sent, but the reminder check below still runs.
        If IO.File.Exists(resultFile) Then
            handleResultFile(resultFile)
            ' The file is deleted only after every mail in it was sent. If reading or sending
            ' throws, the file stays in place and the exception reaches the caller's catch.
            IO.File.Delete(resultFile)
        End If

        ' Account addresses are fetched fresh on each pass. The overview is shown only when the
        ' handler returns True.
        If m_EmailReminderHandler.HandleEmailReminderAndCheckForShow(DRARODORGlob.GetAccountAddresses()) Then
            DRARODORGlob.ShowEmailReminderOverview()
        End If
    End Sub

    ''' <summary>
    ''' Follows the same steps as startupRoutine with mode frequent, and writes a log entry at each
    ''' step (offsets +20 to +26). It is called only from the timer handler, which catches its
    ''' exceptions.
    ''' </summary>
    Private Sub frequentRoutine()
        DRARODORGlob.WriteLog("COAMailJobHandler.frequentRoutine Start frequent Automail routine", mjEventId + 20)
        Dim resultFile As String = IO.Path.Combine(DRARODORGlob.DrarodorApp.DRARODORLocalTempPath, "Emails" & Now.ToString("yyyyMMdd_HHmmss") & ".xml")
        Dim job As New ProcessStartInfo(IO.Path.Combine(DRARODORGlob.DrarodorApp.DrarodorLocalPath, "DRARODORMailJob.exe"), "--mode=frequent --resultPath=""" & resultFile & """")
        Dim p As Process = Process.Start(job)
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.frequentRoutine: DRARODORMailJob.exe gestartet", mjEventId + 21)
        p.WaitForExit()
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.frequentRoutine: DRARODORMailJob.exe beendet", mjEventId + 22)
        If IO.File.Exists(resultFile) Then
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.frequentRoutine: Datei vorhanden: " & resultFile, mjEventId + 23)
            handleResultFile(resultFile)
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.frequentRoutine: Datei verarbeitet", mjEventId + 24)
            IO.File.Delete(resultFile)
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.frequentRoutine: Datei gelöscht", mjEventId + 25)
        Else
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.frequentRoutine: Datei nicht vorhanden: " & resultFile, mjEventId + 26)
        End If

        If m_EmailReminderHandler.HandleEmailReminderAndCheckForShow(DRARODORGlob.GetAccountAddresses()) Then
            DRARODORGlob.ShowEmailReminderOverview()
        End If
    End Sub

    Private Sub handleResultFile(ByVal filePath As String)
        Dim xmlImporter As New MailJobXmlImporter(filePath)
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.handleResultFile: Start", mjEventId + 30)
        Dim emaillist As List(Of MailJobData) = xmlImporter.ReadXmlFile
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.handleResultFile: Datei gelesen, Anzahl E-Mails: " & emaillist.Count.ToString, mjEventId + 31)
        ' An empty list sends nothing and writes no +33 entry.
        If emaillist.Count > 0 Then
            For Each email As MailJobData In emaillist
                ' Mails are sent one at a time in file order. An exception from Send ends the
                ' loop, so the later mails are not sent and the file is not deleted.
                email.Send()
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.handleResultFile: E-Mail gesendet", mjEventId + 32)
            Next
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.startupRoutine: E-Mails gesendet", mjEventId + 33)
        End If

    End Sub

    Private Sub mailJobTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles mailJobTimer.Elapsed
        ' Switched off first so no further tick fires during a long run. Setting it back on at the
        ' end restarts the full interval.
        mailJobTimer.Enabled = False
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.mailJobTimer_Elapsed: Start", mjEventId + 10)
        If Not frequentRoutineIsRunning Then
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.mailJobTimer_Elapsed: nicht aktiv", mjEventId + 11)
            frequentRoutineIsRunning = True
            ' An error of the run ends only this run; the flag is cleared and the timer switched
            ' back on below, so the next run still comes.
            Try
                frequentRoutine()
            Catch ex As Exception
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.mailJobTimer_Elapsed: Fehler: " & ex.Message, mjEventId + 14)
            End Try
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.mailJobTimer_Elapsed: Routine beendet", mjEventId + 12)
            frequentRoutineIsRunning = False
        End If
        ' This also runs when the flag was already set, so a skipped tick does not leave the timer
        ' stopped.
        mailJobTimer.Enabled = True
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAMailJobHandler.mailJobTimer_Elapsed: Timer wieder aktiviert", mjEventId + 13)

    End Sub

End Class

''' <summary>
''' The attributes let XmlSerializer map this class to a root element named OrderItems. The shared
''' patterns are not serialized, only the three instance properties.
''' </summary>
<Serializable()> _
<XmlRoot("OrderItems")> _
Public Class COAOrderItemData

    ''' <summary>
    ''' Matches an amount with a euro sign or EUR before or after it. "EUR 12,50" puts "12,50" in
    ''' group 3, and "12,50€" puts it in group 4. The number needs at least two characters, so "€5"
    ''' does not match.
    ''' </summary>
    Public Shared ReadOnly PriceRegex As New Regex("(€|(EUR))\s?(\d+[\.\s,\d]+)|(\d+[\.\s,\d]+)(€|(EUR))", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Matches a quantity of 1 to 7 digits at the start or after whitespace, followed by Stk,
    ''' Stück, "x ", whitespace or the end. "3 Stk" gives quantity "3".
    ''' </summary>
    Public Shared ReadOnly QuantityRegex As New Regex("(^|\s)(?<quantity>\d{1,7})(\s*(Stk|Stück|x\s|\s|$))", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' A code must contain a digit followed by 3 to 25 word, slash, backslash, dot or dash
    ''' characters. "AB-1234" gives artcode "AB-1234". The lookahead rejects a match followed by
    ''' commas or dots and then a digit.
    ''' </summary>
    Public Shared ReadOnly ArticleCodeRegex As New Regex("(?<artcode>(\w|\/|\\|\.|\-)*\d+(\w|\/|\\|\.|\-){3,25})(?!\,*\.*\d)", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' "Artikel-Nr.: X-100" gives artcode "X-100". The prefix accepts Art or Artikel, an optional
    ''' ".-", "." or "-", then Nr or Nummer and optional dots and colons.
    ''' </summary>
    Public Shared ReadOnly PrefixedArticleCodeRegex As New Regex("((Art|Artikel)(\.-|\.|-|\s*)\s*(Nr|Nummer)\.*:*\s*)(?<artcode>(\w|\/|\\|\.|\-){3,25})", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Group 1 captures an address found anywhere in longer text, because the pattern has no
    ''' anchors. The last part of the domain must be 2 to 4 characters.
    ''' </summary>
    Public Shared ReadOnly EmailRegex As New Regex("([\w-\.]+@([\w-]+\.)+[\w-]{2,4})", RegexOptions.IgnoreCase)

    Public Property ArticleNumber As String
    Public Property Quantity As Double
    Public Property Price As Double

End Class

''' <summary>
''' Pairs a column header with a column index. Both are kept as text and start as empty strings
''' rather than Nothing.
''' </summary>
Public Class RecipientHeaderData

    Private m_ColumnHeader As String = ""
    Private m_ColumnIndex As String = ""

    Public Property ColumnHeader As String
        Get
            Return m_ColumnHeader
        End Get
        Set(value As String)
            m_ColumnHeader = value
        End Set
    End Property

    Public Property ColumnIndex As String
        Get
            Return m_ColumnIndex
        End Get
        Set(value As String)
            m_ColumnIndex = value
        End Set
    End Property

End Class
''' <summary>
''' Pairs a column header with its value for one customer. Both start as empty strings.
''' </summary>
Public Class NewsletterCustomerData

    Private m_ColumnHeader As String = ""
    Private m_ColumnValue As String = ""

    Public Property ColumnHeader As String
        Get
            Return m_ColumnHeader
        End Get
        Set(value As String)
            m_ColumnHeader = value
        End Set
    End Property

    Public Property ColumnValue As String
        Get
            Return m_ColumnValue
        End Get
        Set(value As String)
            m_ColumnValue = value
        End Set
    End Property

End Class

Public Class COARecipientData
    ''' <summary>
    ''' Shared by all instances, so changing it affects every later CheckAndSetData call on any
    ''' recipient.
    ''' </summary>
    Public Shared AddCommaAfterSalutation As Boolean = True
    Private _SupName As String = ""
    Private _SupSalutation As String = ""
    Private _SupEmail As String = ""
    Private _CpDescription As String = ""
    Private _CpName As String = ""
    Private _CpSalutation As String = ""
    Private _CpEmail As String = ""
    Private _Email As String = ""
    Private _EmailShow As String = ""
    Private _Salutation As String = ""
    ''' <summary>
    ''' Each instance starts with its own empty Collection. The type of the items is not checked.
    ''' </summary>
    Private m_CustomerData As New Collection
    Private m_Subject As String = ""

    Public Property SupName As String
        Get
            Return _SupName
        End Get
        Set(value As String)
            _SupName = value
        End Set
    End Property
    Public Property SupSalutation As String
        Get
            Return _SupSalutation
        End Get
        Set(value As String)
            _SupSalutation = value
        End Set
    End Property
    Public Property SupEmail As String
        Get
            Return _SupEmail
        End Get
        Set(value As String)
            _SupEmail = value
        End Set
    End Property
    Public Property CpDescription As String
        Get
            Return _CpDescription
        End Get
        Set(value As String)
            _CpDescription = value
        End Set
    End Property
    Public Property CpName As String
        Get
            Return _CpName
        End Get
        Set(value As String)
            _CpName = value
        End Set
    End Property
    Public Property CpSalutation As String
        Get
            Return _CpSalutation
        End Get
        Set(value As String)
            _CpSalutation = value
        End Set
    End Property
    Public Property CpEmail As String
        Get
            Return _CpEmail
        End Get
        Set(value As String)
            _CpEmail = value
        End Set
    End Property
    ''' <summary>
    ''' Email, EmailShow and Salutation are filled only by CheckAndSetData and stay empty until it
    ''' has run.
    ''' </summary>
    Public ReadOnly Property Email As String
        Get
            Return _Email
        End Get
    End Property
    Public ReadOnly Property EmailShow As String
        Get
            Return _EmailShow
        End Get
    End Property
    Public ReadOnly Property Salutation As String
        Get
            Return _Salutation
        End Get
    End Property
    ''' <summary>
    ''' Contact person values take precedence over supplier values for the salutation, the name and
    ''' the address. Returns True only when one of the two email fields is non-empty.
    ''' </summary>
    Public Function CheckAndSetData() As Boolean
        Dim mailCanBeSent As Boolean = False
        ' Len returns 0 for Nothing as well as for "", so both fall back to the supplier
        ' salutation.
        If Len(_CpSalutation) > 0 Then
            _Salutation = _CpSalutation
        Else
            _Salutation = _SupSalutation
        End If

        If AddCommaAfterSalutation Then

            ' "Hello " becomes "Hello,", and "Hello," becomes "Hello,," and then "Hello,". An
            ' empty salutation becomes ",".
            _Salutation = Trim(_Salutation) & ","
            _Salutation = Replace(_Salutation, ",,", ",")
        Else
            ' Strips every trailing comma, so "Hello,," becomes "Hello". A space after the comma
            ' stops the loop, so "Hello, " stays unchanged. The whitespace check keeps Substring
            ' from running on an empty string.
            While Not String.IsNullOrWhiteSpace(_Salutation) AndAlso _Salutation.Substring(_Salutation.Length - 1) = ","
                _Salutation = _Salutation.Substring(0, _Salutation.Length - 1)
            End While
        End If

        If Len(_CpName) > 0 Then
            _Email = _CpName
        ElseIf Len(_SupName) > 0 Then
            _Email = _SupName
        Else
            ' Falls back to a localized resource text when neither name is set.
            _Email = DRARODORGlob.GetResourceString("ui.email.recipient")
        End If
        ' The name and the address can come from different sources. For example, CpName "Sales"
        ' with only SupEmail x set gives Email "Sales <x>" and EmailShow "x".
        If Len(_CpEmail) > 0 Then
            _Email = _Email & " <" & _CpEmail & ">"
            _EmailShow = _CpEmail
            mailCanBeSent = True
        ElseIf Len(_SupEmail) > 0 Then
            _Email = _Email & " <" & _SupEmail & ">"
            _EmailShow = _SupEmail
            mailCanBeSent = True
        End If
        ' When neither address is set, the result is False, Email holds only the display name, and
        ' EmailShow keeps its earlier value.
        Return mailCanBeSent
    End Function
    Public Property CustomerData As Collection
        Get
            Return m_CustomerData
        End Get
        Set(value As Collection)
            m_CustomerData = value
        End Set
    End Property
    Public Property Subject As String
        Get
            Return m_Subject
        End Get
        Set(value As String)
            m_Subject = value
        End Set
    End Property
End Class
End Namespace
