' Sends due email reminders through the Outlook session and reports whether any stored reminder
' has one of the caller's addresses as its sender. HandleEmailReminderAndCheckForShow reads all
' stored reminders from the shared settings handler, checks each sender against the caller's
' addresses and passes every reminder to HandleOneReminder, which decides whether it is due. A due
' reminder goes to SendReminderEmail, which builds an Outlook mail with the reminder file and its
' attachments and an HTML body from CreateEmailReminderBody and its date and repeat text helpers.
' After a successful send the reminder gets a done date and a new next date and is then saved or
' deleted; after a failed send it stays as it was. State is shared through DRARODORGlob: the
' reminder settings' active flag is set for a run, and the multi-send flag is set around each
' send.
Imports WelleRex.DRARODORGlobalsHelper
Imports VelteRix
Imports System.IO
Imports Microsoft.Office.Interop.Outlook

Namespace WelleRex
''' <summary>
''' Klasse stellt Funktionen zur Behandlung der Email Erinnerungen bereit. 
''' </summary>
''' <remarks></remarks>
Public Class EmailReminderHandler

    ''' <summary>
    ''' Die Basis-EreignisID für das Logging. 
    ''' </summary>
    ''' <remarks></remarks>
    Private mjEventId As Integer = 204000

    ''' <summary>
    ''' Behandelt den Start der Email Erinnerung. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Function HandleEmailReminderAndCheckForShow(userEmailAddressesSet As List(Of String)
                                                       ) As Boolean
        ' Stays False unless a stored reminder's sender address matches one of the caller's
        ' addresses. Suppression and a missing Outlook application both skip that check, so they
        ' return False.
        Dim retVal As Boolean = False

        'E-Mail Adressen der Sender speichern
        Dim mySenderAddresses As New List(Of String)
        ' The caller's addresses are lowercased and deduplicated so the later Contains checks
        ' ignore case; two entries that differ only in case become one entry. This runs before the
        ' Try, so a Nothing entry makes ToLower throw straight to the caller.
        For Each myAddr As String In userEmailAddressesSet
            If Not mySenderAddresses.Contains(myAddr.ToLower) Then
                mySenderAddresses.Add(myAddr.ToLower)
            End If
        Next


        ' Exceptions from reading or from the loop are logged and swallowed here. A failure ends
        ' the loop over the remaining reminders, but the method still lowers the active flag and
        ' returns.
        Try
            ' Each log event ID is the base field plus a fixed offset, for example 204000 + 50 =
            ' 204050 for this start message. The catch blocks of the other methods reuse offsets
            ' 50 and 51.
            DRARODORGlob.WriteLog("EmailReminderHandler.HandleEmailReminder: Start", mjEventId + 50)

            If Not DRARODORGlob.EmailReminderSettings.EmailReminderSuppress Then
                ' The active flag is raised while reminders are processed and lowered after the
                ' Try, both on success and after a logged error. The suppressed branch never
                ' raises it but still reaches that final reset.
                DRARODORGlob.EmailReminderSettings.EmailReminderIsActive = True


                ' Holds the lowercased SMTP addresses of all accounts in the Outlook session, with
                ' no duplicates removed. HandleOneReminder uses this list as the set of usable
                ' senders, separately from the caller's addresses that decide the return value.
                Dim mySenderAddressSet As New List(Of String)
                'Postfächer checken
                DRARODORGlob.WriteLog("EmailReminderHandler.HandleEmailReminder: Lese Absenderadressen", mjEventId + 51)
                ' Without an Outlook application nothing is read or sent, and the method returns
                ' False.
                If DRARODORGlob IsNot Nothing AndAlso DRARODORGlob.Application IsNot Nothing Then
                    For Each myAccount As Account In DRARODORGlob.Application.Session.Accounts
                        DRARODORGlob.WriteLog($"EmailReminderHandler.HandleEmailReminder: Adresse: {myAccount.SmtpAddress.ToLower}", mjEventId + 58)
                        mySenderAddressSet.Add(myAccount.SmtpAddress.ToLower)
                    Next
                    DRARODORGlob.WriteLog("EmailReminderHandler.HandleEmailReminder: Absenderadressen gelesen", mjEventId + 52)

                    ' The tuple's first item is checked as a success flag and its third as the
                    ' list of reminders; no other tuple item is used here.
                    Dim tupleResult = DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling.ReadAllEmailReminders()
                    ' Reminders are processed only when reading succeeded and returned at least
                    ' one reminder; a Nothing or empty list skips the loop.
                    If tupleResult.Item1 AndAlso tupleResult.Item3 IsNot Nothing AndAlso tupleResult.Item3.Count > 0 Then
                        For Each reminderDataSet In tupleResult.Item3
                            ' This match only sets the return value; it does not decide whether
                            ' the reminder is sent.
                            If mySenderAddresses.Contains(reminderDataSet.Settings.SenderEmailAddress.ToLower) Then
                                'die Erinnerung kann gezeigt werden
                                retVal = True
                            End If
                            ' Every reminder that was read is handed on, whether or not its sender
                            ' matched. HandleOneReminder catches its own errors, so an error
                            ' inside it does not stop this loop.
                            HandleOneReminder(reminderDataSet, mySenderAddressSet)
                        Next
                    End If
                End If

            Else
                DRARODORGlob.WriteLog("EmailReminderHandler.HandleEmailReminder: Reminder unterdrücken", mjEventId + 57)
            End If



            DRARODORGlob.WriteLog("EmailReminderHandler.HandleEmailReminder: Ende", mjEventId + 55)

        Catch ex As System.Exception
            ' Logs the message of the exception and then of each nested inner exception in turn,
            ' outermost first, all under the same event ID.
            Dim innerExc As System.Exception = ex
            Do While innerExc IsNot Nothing
                DRARODORGlob.WriteLog($"EmailReminderHandler.HandleEmailReminder: Fehler: {innerExc.Message}", mjEventId + 56)
                innerExc = innerExc.InnerException
            Loop
        End Try

        ' The reset sits after the Try so that the flag is lowered even when an error was logged.
        DRARODORGlob.EmailReminderSettings.EmailReminderIsActive = False
        Return retVal
    End Function


    ''' <summary>
    ''' Behandelt die Daten einer Email Erinnerung
    ''' </summary>
    ''' <param name="reminderDataSet">Die Email Erinnerung</param>
    ''' <param name="mySenderAddresses">Liste der gültigen Absender-E-Mail Adressen.</param>
    ''' <remarks></remarks>
    Private Sub HandleOneReminder(ByRef reminderDataSet As EmailReminder,
                                  mySenderAddresses As List(Of String))
        ' Decides whether one reminder is due, sends it and then stores the outcome. After a
        ' successful send the reminder is saved with its new next date, or deleted when its series
        ' has ended; when nothing was sent, the stored reminder is not touched. Any exception is
        ' logged and swallowed so the caller's loop goes on.
        Try

            ' Only reminders of type Reminder that have a next date are processed. All
            ' others are left as they are.
            If reminderDataSet IsNot Nothing AndAlso
               reminderDataSet.Settings.ReminderType = EmailReminderType.Reminder AndAlso
               reminderDataSet.Settings.NextReminderDate IsNot Nothing Then
                'Erinnerung der nächsten Euinnerung verarbeiten

                Dim deleteReminderSettings As Boolean = False
                ' Set only by a successful send. Together with deleteReminderSettings it chooses
                ' between saving, deleting and doing nothing at the end.
                Dim wasDone As Boolean = False
                ' Now and yesterday are captured once, so the due check and the later
                ' end-of-series check compare against the same moment.
                Dim now As Date = Date.Now
                ' This is exactly one day before the current moment, not midnight. It marks
                ' reminders that are overdue by at least a day.
                Dim yesterday As Date = Date.Now.AddDays(-1)

                Dim mySenderAddress As String = reminderDataSet.Settings.SenderEmailAddress.ToLower
                ' A blank stored sender falls back to the first session account, so the
                ' known-sender test below passes for it. First throws on an empty account list,
                ' and the Catch logs that.
                If String.IsNullOrWhiteSpace(mySenderAddress) Then
                    mySenderAddress = mySenderAddresses.First.ToLower
                End If

                DRARODORGlob.WriteLog($"EmailReminderHandler.HandleOneEmailReminderFile: Absenderadresse: {mySenderAddress}, Erinnerungsdatum: {reminderDataSet.Settings.NextReminderDate.ReminderDate:dd.MM.yyyy HH:mm:ss}", mjEventId + 59)

                ' A reminder is sent when its sender is a session account and its date has passed,
                ' or, for any sender, when its date lies at least a day back. For example, checked
                ' at 10:00 today, a reminder due at 09:00 yesterday is sent even for an unknown
                ' sender, while one due at 11:00 yesterday is sent only for a known sender.
                If (mySenderAddresses.Contains(mySenderAddress) And reminderDataSet.Settings.NextReminderDate.ReminderDate <= now) Or
                    reminderDataSet.Settings.NextReminderDate.ReminderDate <= yesterday Then

                    'muss gesendet werden
                    DRARODORGlob.WriteLog($"EmailReminderHandler.HandleOneEmailReminderFile: Muss gesendet werden.", mjEventId + 59)
                    ' The chosen address is passed on so that SendReminderEmail can pick the
                    ' matching account. For an address that is not a session account, it sends
                    ' through the first account and names the address in the body.
                    wasDone = SendReminderEmail(reminderDataSet,
                                                mySenderAddress)
                    ' The reminder is updated only after a successful send. A failed send leaves
                    ' wasDone False, so the reminder keeps its old date and stays due.
                    If wasDone Then
                        DRARODORGlob.WriteLog($"EmailReminderHandler.HandleOneEmailReminderFile: Wurde gesendet.", mjEventId + 59)
                        'Zu den erledigten Erinnerungen hinzufügen und das nächste Datum berechnen. 
                        reminderDataSet.Settings.DoneReminderDates.Add(New EmailReminderDate(Date.Now))
                        ' The done date, taken from a fresh Date.Now rather than the captured now,
                        ' is added before the next date is computed, so GetNextReminderDate sees
                        ' the updated settings. Its result overwrites the date in place, and the
                        ' settings now describe the following occurrence.
                        reminderDataSet.Settings.NextReminderDate.ReminderDate = DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling.GetNextReminderDate(reminderDataSet.Settings, False)

                        ' The series ends when there are no repeat settings, the type is NoRepeat,
                        ' or the computed next date lies before the moment captured at the start.
                        ' This comparison uses the new date written just above, not the date that
                        ' was due.
                        deleteReminderSettings = reminderDataSet.Settings.ReminderRepeatSettings Is Nothing OrElse
                                                  reminderDataSet.Settings.ReminderRepeatSettings.RepeatType = EmailReminderRepeatType.NoRepeat OrElse
                                                  reminderDataSet.Settings.NextReminderDate.ReminderDate < now
                    End If
                End If

                ' Deleting takes precedence over saving. Saving is reached only for a sent
                ' reminder whose series goes on, so its new done date and next date are stored.
                If deleteReminderSettings Then
                    DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling.DeleteEmailReminder(reminderDataSet)
                ElseIf wasDone Then
                    DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling.SaveEmailReminder(reminderDataSet)
                End If
            End If

        Catch ex As System.Exception
            Dim innerExc As System.Exception = ex
            Do While innerExc IsNot Nothing
                DRARODORGlob.WriteLog($"EmailReminderHandler.HandleOneReminder: Fehler: {innerExc.Message}", mjEventId + 50)
                innerExc = innerExc.InnerException
            Loop
        End Try
    End Sub


#Region "Email Erinnerung generieren"
    ''' <summary>
    ''' Generiert die Informationen des Datums der Reminder E-Mail. 
    ''' </summary>
    ''' <param name="reminderDate">Das Datum der Reminder-Email</param>
    ''' <returns>Die Information als String</returns>
    ''' <remarks></remarks>
    Private Function CreateReminderDateInfo(reminderDate As DateTime) As String
        ' Builds the HTML line stating when the reminder was due. The date text, the time and the
        ' hour word go into a bold orange span, that span is placed into a localized template, and
        ' the result is wrapped in a black 10pt span. Dates other than today and yesterday use the
        ' template key containing reminderDateInfoDate; those two cases use the key containing
        ' reminderDateInfo.
        Dim dateString As String = $"{reminderDate:dd.MM.yyyy}"
        Dim htmlLine As String = DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderDateInfoDate.terminatedForWithPlaceholder")
        ' Only the date part is compared, so any time today selects the word for today. For a
        ' reminder due today at 14:30, the inner text becomes the today word, then ", 14:30", then
        ' the hour word.
        If reminderDate.Date = Date.Today Then
            dateString = DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderDateInfo.today")
            htmlLine = DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderDateInfo.terminatedForWithPlaceholder")
        ElseIf reminderDate.Date = Date.Today.AddDays(-1) Then
            dateString = DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderDateInfo.yesterday")
            htmlLine = DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderDateInfo.terminatedForWithPlaceholder")
        End If

        ' The inner span is built first and then placed into the template's {0} placeholder, so
        ' the template resource must contain that placeholder. A stray brace in it makes
        ' String.Format throw, and SendReminderEmail's Catch then logs the error.
        Dim dateStringHourTerminatedFor As String = $"<b><span style='font-size:10.0pt;font-family:""Segoe UI"",sans-serif;color:#FF6600'>{dateString}, {reminderDate:HH:mm} {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderDateInfo.Hour")}</span></b>"

        'Put in holder 
        dateStringHourTerminatedFor = String.Format(htmlLine, dateStringHourTerminatedFor)

        Return $"<span style='font-size:10.0pt;font-family:""Segoe UI"",sans-serif;color:black'>{dateStringHourTerminatedFor}</span>"
    End Function

    ''' <summary>
    ''' Generiert die Informationen über die Wiederholung der E-Mail. 
    ''' </summary>
    ''' <param name="reminderRepeatSettings">Die Informationen über die Wiederholung</param>
    ''' <param name="reminderDate">Das Datum der Reminder-Email</param>
    ''' <returns>Die Information als String</returns>
    ''' <remarks></remarks>
    Private Function CreateReminderRepeatInfo(reminderRepeatSettings As EmailReminderRepeatSettings,
                                              reminderDate As Date) As String
        ' Returns one plain-text line describing the repeat rule: the localized repeat word, a
        ' colon, the rule and, for repeating rules, the reminder's time and the end date as
        ' dd.MM.yyyy. The time comes from the reminder date that is passed in, not from the repeat
        ' settings. Nothing settings and NoRepeat both give the text for no repetition.
        If reminderRepeatSettings Is Nothing Then
            Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.repeat")}: {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.no")}"
        Else
            Select Case reminderRepeatSettings.RepeatType
                Case EmailReminderRepeatType.NoRepeat
                    Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.repeat")}: {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.no")}"
                Case EmailReminderRepeatType.Daily
                    ' Only the daily sub-settings are read in this branch. A DayType that matches
                    ' neither case falls through to the text for no repetition at the end.
                    Select Case reminderRepeatSettings.RepeatSettingsDaily.DayType
                        Case EmailReminderRepeatDayType.AllNDays
                            ' A count of 1 gives the plain daily word. Any other count, including
                            ' 0, is written in the every N. day form, for example every 3. day.
                            If reminderRepeatSettings.RepeatSettingsDaily.RepeatDays = 1 Then
                                Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.repeat")}: {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.daily.daily")}, {reminderDate:HH:mm} {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.hourTo")} {reminderRepeatSettings.RepeatEndDate:dd.MM.yyyy}"
                            Else
                                Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.repeat")}: {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.daily.every")} {reminderRepeatSettings.RepeatSettingsDaily.RepeatDays}. {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.daily.day")}, {reminderDate:HH:mm} {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.hourTo")} {reminderRepeatSettings.RepeatEndDate:dd.MM.yyyy}"
                            End If
                        Case EmailReminderRepeatDayType.AllWorkDays
                            Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.repeat")}: {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.daily.everyWorkday")}, {reminderDate:HH:mm} {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.hourTo")} {reminderRepeatSettings.RepeatEndDate:dd.MM.yyyy}"
                    End Select
                Case EmailReminderRepeatType.Weekly
                    ' Days flagged with 1 are collected from Monday to Sunday through
                    ' AddDayToDayList; any other value leaves that day out. For example, Monday =
                    ' 1 and Thursday = 1 give the two localized day words joined by a comma.
                    Dim dayList As String = ""
                    If reminderRepeatSettings.RepeatSettingsWeekly.Monday = 1 Then
                        dayList = AddDayToDayList(dayList, DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.daily.onMonday"))
                    End If
                    If reminderRepeatSettings.RepeatSettingsWeekly.Tuesday = 1 Then
                        dayList = AddDayToDayList(dayList, DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.daily.onTuesday"))
                    End If
                    If reminderRepeatSettings.RepeatSettingsWeekly.Wednesday = 1 Then
                        dayList = AddDayToDayList(dayList, DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.daily.onWednesday"))
                    End If
                    If reminderRepeatSettings.RepeatSettingsWeekly.Thursday = 1 Then
                        dayList = AddDayToDayList(dayList, DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.daily.onThursday"))
                    End If
                    If reminderRepeatSettings.RepeatSettingsWeekly.Friday = 1 Then
                        dayList = AddDayToDayList(dayList, DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.daily.onFriday"))
                    End If
                    If reminderRepeatSettings.RepeatSettingsWeekly.Saturday = 1 Then
                        dayList = AddDayToDayList(dayList, DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.daily.onSaturday"))
                    End If
                    If reminderRepeatSettings.RepeatSettingsWeekly.Sunday = 1 Then
                        dayList = AddDayToDayList(dayList, DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.daily.onSunday"))
                    End If
                    ' A RepeatWeeks value of 1 gives the weekly word; any other value gives the
                    ' every N. week form. When no day is flagged, the day list is empty and two
                    ' commas appear in a row.
                    If reminderRepeatSettings.RepeatSettingsWeekly.RepeatWeeks = 1 Then
                        Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.repeat")}: {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.weekly.weekly")}, {dayList}, {reminderDate:HH:mm} {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.hourTo")} {reminderRepeatSettings.RepeatEndDate:dd.MM.yyyy}"
                    Else
                        Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.repeat")}: {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.weekly.every")} {reminderRepeatSettings.RepeatSettingsWeekly.RepeatWeeks}. {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.weekly.week")}, {dayList}, {reminderDate:HH:mm} {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.hourTo")} {reminderRepeatSettings.RepeatEndDate:dd.MM.yyyy}"
                    End If
                Case EmailReminderRepeatType.Monthly
                    ' Unlike daily and weekly, only values above 1 switch to the every N. form
                    ' here, so 0 or a negative count still reads as monthly, and the yearly branch
                    ' works the same way.
                    Dim repeatString As String = DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.monthly.monthly")
                    If reminderRepeatSettings.RepeatSettingsMonthly.RepeatMonths > 1 Then
                        repeatString = $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.monthly.every")} {reminderRepeatSettings.RepeatSettingsMonthly.RepeatMonths}. {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.monthly.month")}"
                    End If
                    ' GetDayOfMonthText returns an empty string for an unknown day type, which
                    ' leaves an empty slot between the commas.
                    Dim dayOfTheMonthString As String = GetDayOfMonthText(reminderRepeatSettings.RepeatSettingsMonthly)
                    Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.repeat")}: {repeatString}, {dayOfTheMonthString}, {reminderDate:HH:mm} {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.hourTo")} {reminderRepeatSettings.RepeatEndDate:dd.MM.yyyy}"
                Case EmailReminderRepeatType.Yearly
                    Dim repeatString As String = DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.yearly.yearly")
                    If reminderRepeatSettings.RepeatSettingsYearly.RepeatYears > 1 Then
                        repeatString = $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.yearly.every")} {reminderRepeatSettings.RepeatSettingsYearly.RepeatYears}. {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.yearly.year")}"
                    End If
                    ' GetDayOfYearText returns Nothing for an unknown day type, and the
                    ' interpolation writes that as empty text.
                    Dim dayOfTheYearString As String = GetDayOfYearText(reminderRepeatSettings.RepeatSettingsYearly)
                    Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.repeat")}: {repeatString}, {dayOfTheYearString}, {reminderDate:HH:mm} {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.hourTo")} {reminderRepeatSettings.RepeatEndDate:dd.MM.yyyy}"
            End Select
        End If


        ' Reached when the repeat type matches no case above, or when a daily DayType matches
        ' neither option.
        Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.repeat")}: {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.no")}"
    End Function

    ''' <summary>
    ''' Sendet die Erinnerungs-E-Mail. 
    ''' </summary>
    ''' <param name="reminderDataSet">Dataset der Erinnerungs-E-Mail</param>
    ''' <param name="senderAddressSet">Die Absender des Postfachs</param>
    ''' <returns>Die erfolgreiche Aktion als boolean</returns>
    ''' <remarks></remarks>
    Private Function SendReminderEmail(reminderDataSet As EmailReminder,
                                       senderAddressSet As String) As Boolean
        ' Builds and sends one Outlook mail for the reminder and returns True only when Send
        ' returned without throwing. Every exception is logged and turned into False, so
        ' HandleOneReminder records no done date and neither saves nor deletes the reminder.
        Try
            ' Outlook collections start at index 1, so this is the first account, and it stays the
            ' sender when the requested address matches no account. In that case showSender stays
            ' True, and the body names the requested address because the mail goes out from a
            ' different account.
            Dim mySender As Account = DRARODORGlob.Application.Session.Accounts.Item(1)
            Dim showSender As Boolean = True
            ' The comparison ignores case and culture, and the first matching account wins. A
            ' blank address skips the search, and the body then leaves out the sender line.
            If Not String.IsNullOrWhiteSpace(senderAddressSet) Then
                For Each mySenderAccount As Account In DRARODORGlob.Application.Session.Accounts
                    If mySenderAccount.SmtpAddress.Equals(senderAddressSet, StringComparison.InvariantCultureIgnoreCase) Then
                        mySender = mySenderAccount
                        showSender = False
                        Exit For
                    End If
                Next
            Else
                showSender = False
            End If

            ' The recipient and subject come straight from the stored settings; the subject gets a
            ' fixed prefix in front of the stored subject text.
            Dim myMailItem As MailItem = DRARODORGlob.Application.CreateItem(OlItemType.olMailItem)
            myMailItem.SendUsingAccount = mySender
            myMailItem.To = reminderDataSet.Settings.RecipientEmailAddress
            myMailItem.Subject = $"**DRARODOR E-Mail Reminder** {reminderDataSet.Settings.EmailSubject}"

            ' Attachments are added in this order: the stored attachment files, then the
            ' reminder's own file at FilePath, then the logo if it exists. Type.Missing fills the
            ' optional COM parameters of Attachments.Add, so their defaults apply.
            Dim allAttachments As List(Of String) = DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling.GetAllAttachments(reminderDataSet)
            If allAttachments IsNot Nothing Then
                For Each attach In allAttachments
                    myMailItem.Attachments.Add(attach, Type.Missing, Type.Missing, Type.Missing)
                Next
            End If
            myMailItem.Attachments.Add(reminderDataSet.FilePath, Type.Missing, Type.Missing, Type.Missing)

            ' The logo is looked up under Resources in the application's local path. When the file
            ' is missing, logoName stays empty and CreateEmailReminderBody leaves the header text
            ' unchanged.
            Dim logoPath As String = Path.Combine(DRARODORGlob.DrarodorApp.DrarodorLocalPath, "Resources", "DRARODOR_ER_LOGO.JPG")
            Dim logoName As String = ""
            If File.Exists(logoPath) Then
                myMailItem.Attachments.Add(logoPath, Type.Missing, Type.Missing, Type.Missing)
                logoName = "DRARODOR_ER_LOGO.jpg"
            End If

            ' The body is built after all attachments are added. It receives showSender and the
            ' requested address for the optional sender line.
            myMailItem.HTMLBody = CreateEmailReminderBody(reminderDataSet,
                                                          logoName,
                                                          showSender,
                                                          senderAddressSet)

            ' MultiSendOn is True while Send runs and is set back to False once it returns or throws.
            DRARODORGlob.ArchivHandlingData.MultiSendOn = True
            Try
                myMailItem.Send()
            Finally
                DRARODORGlob.ArchivHandlingData.MultiSendOn = False
            End Try

            ' Reached only when Send completed; the Finally block has already reset MultiSendOn by
            ' this point.
            Return True
        Catch ex As System.Exception
            ' Logs the exception chain the same way the other methods do, under this method's
            ' event ID.
            Dim innerExc As System.Exception = ex
            Do While innerExc IsNot Nothing
                DRARODORGlob.WriteLog($"EmailReminderHandler.SendReminderEmail: Fehler: {innerExc.Message}", mjEventId + 51)
                innerExc = innerExc.InnerException
            Loop

        End Try

        ' Reached only after a logged exception.
        Return False
    End Function

    ''' <summary>
    ''' Fügt den Tag am Ende der Tagesliste an. Wenn die Liste leer war, wird nichts einfügt. 
    ''' </summary>
    ''' <param name="listDaysSet">Die Liste wo der Tag angefügt wird. </param>
    ''' <param name="dayAdd">Der Tag der angefügt werden soll. </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AddDayToDayList(listDaysSet As String,
                                     dayAdd As String) As String
        ' Appends a day to a comma-separated list, adding the separator only when the list so far
        ' is not blank. An empty list plus Monday gives Monday, and adding Tuesday then gives
        ' Monday, Tuesday. A list of only spaces counts as blank and gets no separator.
        Dim retVal As String = listDaysSet
        If Not String.IsNullOrWhiteSpace(retVal) Then
            retVal &= ", "
        End If
        retVal &= dayAdd
        Return retVal
    End Function

    ''' <summary>
    ''' Zeigt den Info-Text von Tag im Monat an. 
    ''' </summary>
    ''' <param name="repeatSettingsMonthly">Die Monat-Informationen</param>
    ''' <returns>Der Info-Text</returns>
    ''' <remarks></remarks>
    Private Function GetDayOfMonthText(repeatSettingsMonthly As EmailReminderRepeatSettingsMonthly) As String
        ' Describes the day within the month for the monthly rule. A fixed day gives the on word,
        ' the number and a period, for example on 15.; the weekday type gives a weekday within a
        ' week of the month. Any other day type gives an empty string.
        Select Case repeatSettingsMonthly.RepeatDayType
            Case EmailReminderMonthDayType.DayOfMonth
                Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.dayOn")} {repeatSettingsMonthly.DayOfTheMonth}."
            Case EmailReminderMonthDayType.DayOfWeek
                ' Week 5 replaces the ordinal with the localized last word. So week 2 reads as on
                ' 2. followed by the weekday name, while week 5 reads as last followed by it.
                Dim dayString As String = $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.dayOn")} {repeatSettingsMonthly.WeekOfTheMonth}."
                If repeatSettingsMonthly.WeekOfTheMonth = 5 Then
                    dayString = DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.dayLast")
                End If
                ' With FirstDayOfWeek.Monday, DayOfTheWeek 1 is Monday and 7 is Sunday.
                ' WeekdayName throws for values outside 1 to 7 and returns the name in the current
                ' culture's language.
                Return $"{dayString} {WeekdayName(repeatSettingsMonthly.DayOfTheWeek, False, FirstDayOfWeek.Monday)}"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Zeigt den Info-Text von Tag im Jahr an. 
    ''' </summary>
    ''' <param name="repeatSettingsYearly">Die Jahr-Informationen</param>
    ''' <returns>Der Info-Text</returns>
    ''' <remarks></remarks>
    Private Function GetDayOfYearText(repeatSettingsYearly As EmailReminderRepeatSettingsYearly) As String
        ' Has the same shape as GetDayOfMonthText but adds the month name from Month, which
        ' MonthName expects as a value from 1 to 12. Unlike the monthly helper, an unknown day
        ' type returns Nothing here.
        Select Case repeatSettingsYearly.RepeatDayType
            Case EmailReminderMonthDayType.DayOfMonth
                ' The day and the month name are joined by a period with no space, so the month
                ' name follows directly after on 15.
                Return $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.dayOn")} {repeatSettingsYearly.DayOfTheMonth}.{MonthName(repeatSettingsYearly.Month, False)}"
            Case EmailReminderMonthDayType.DayOfWeek
                Dim dayString As String = $"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.dayOn")} {repeatSettingsYearly.WeekOfTheMonth}."
                If repeatSettingsYearly.WeekOfTheMonth = 5 Then
                    dayString = DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.dayLast")
                End If
                ' The weekday form puts the localized in-month word before the month name: last or
                ' the ordinal, then the weekday name, then that word, then the month name.
                Return $"{dayString} {WeekdayName(repeatSettingsYearly.DayOfTheWeek, False, FirstDayOfWeek.Monday)} {DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderRepeatInfo.MonthIn")} {MonthName(repeatSettingsYearly.Month, False)}"
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Generiert die E-Mail als HTML. 
    ''' </summary>
    ''' <param name="reminderDataSet">Dataset der Erinnerungs-E-Mail</param>
    ''' <param name="logoName">Der Name des Logos</param>
    ''' <param name="showSetSender">Option, ob der Absenderinfo-Text angezeigt wird</param>
    ''' <param name="senderAddressSet">Die Absenderadresse</param>
    ''' <returns>Erinnerungs-Email als HTML</returns>
    ''' <remarks></remarks>
    Private Function CreateEmailReminderBody(reminderDataSet As EmailReminder,
                                             logoName As String,
                                             showSetSender As Boolean,
                                             senderAddressSet As String) As String
        ' Assembles the HTML body line by line in a list that is joined at the end. The parts are
        ' a style block and then a table with rows for the remarks, a spacer, the header, further
        ' spacers, the due-date line, the repeat line and an optional sender line.
        Dim retList As New List(Of String)
        ' The header resource is localized text; it gains HTML only through the optional logo
        ' replacement below.
        Dim replText As String = DRARODORGlob.GetResourceString("ui.emailReminder.email.header")
        If Not String.IsNullOrWhiteSpace(logoName) Then
            ' Every occurrence of "DRARODOR " in the header, matched with its trailing space and
            ' exact case, is replaced by the inline image followed by a non-breaking space.
            replText = replText.Replace("DRARODOR ", $"<img width=44 height=19 id=""Grafik_x0020_1"" src=""{logoName}"" alt=""DRARODOR"">&nbsp;")
        End If
        retList.Add("<html xmlns:v=""urn: schemas-Microsoft - com: vml"" xmlns:o=""urn: schemas-Microsoft - com: Office : Office"" xmlns:w=""urn: schemas-Microsoft - com: Office : word"" xmlns:m=""http: //schemas.microsoft.com/office/2004/12/omml"" xmlns=""http://www.w3.org/TR/REC-html40"">")

        retList.Add("<head>")
        ' Fixed CSS for the Mso classes and fonts used by the rows below, wrapped in an HTML
        ' comment inside the style element.
        retList.Add("<style>")
        retList.Add("<!--")
        retList.Add("/* Font Definitions */")
        retList.Add("@font-face")
        retList.Add("{font-family:""Cambria Math"";")
        retList.Add("panose-1:2 4 5 3 5 4 6 3 2 4;}")
        retList.Add("@font-face")
        retList.Add("{font-family:Calibri;")
        retList.Add("panose-1:2 15 5 2 2 2 4 3 2 4;}")
        retList.Add("@font-face")
        retList.Add("{font-family:""Gill Sans MT"";")
        retList.Add("panose-1:2 11 5 2 2 1 4 2 2 3;}")
        retList.Add("@font-face")
        retList.Add("{font-family:""Segoe UI"";")
        retList.Add("panose-1:2 11 5 2 4 2 4 2 2 3;}")
        retList.Add("/* Style Definitions */")
        retList.Add("p.MsoNormal, li.MsoNormal, div.MsoNormal")
        retList.Add("{margin:0cm;")
        retList.Add("margin-bottom:.0001pt;")
        retList.Add("font-size:11.0pt;")
        retList.Add("font-family:""Calibri"",sans-serif;}")
        retList.Add("a:link, span.MsoHyperlink")
        retList.Add("{mso-style-priority:99;")
        retList.Add("color:#009DE0;")
        retList.Add("text-decoration:underline;}")
        retList.Add("a:visited, span.MsoHyperlinkFollowed")
        retList.Add("{mso-style-priority:99;")
        retList.Add("color:#009DE0;")
        retList.Add("text-decoration:underline;}")
        retList.Add("p.msonormal0, li.msonormal0, div.msonormal0")
        retList.Add("{mso-style-name:msonormal;")
        retList.Add("mso-margin-top-alt:auto;")
        retList.Add("margin-right:0cm;")
        retList.Add("mso-margin-bottom-alt:auto;")
        retList.Add("margin-left:0cm;")
        retList.Add("font-size:12.0pt;")
        retList.Add("font-family:""Times New Roman"",serif;}")
        retList.Add("span.E-MailFormatvorlage18")
        retList.Add("{mso-style-type:personal;")
        retList.Add("font-family:""Calibri"",sans-serif;")
        retList.Add("color:windowtext;}")
        retList.Add("span.E-MailFormatvorlage19")
        retList.Add("{mso-style-type:personal;")
        retList.Add("font-family:""Gill Sans MT"",sans-serif;")
        retList.Add("color:black;")
        retList.Add("font-weight:normal;")
        retList.Add("font-style:normal;}")
        retList.Add("span.E-MailFormatvorlage20")
        retList.Add("{mso-style-type:personal-reply;")
        retList.Add("font-family:""Gill Sans MT"",sans-serif;")
        retList.Add("color:black;")
        retList.Add("font-weight:normal;")
        retList.Add("font-style:normal;}")
        retList.Add(".MsoChpDefault")
        retList.Add("{mso-style-type:export-only;")
        retList.Add("font-size:10.0pt;}")
        retList.Add("@page WordSection1")
        retList.Add("{size:612.0pt 792.0pt;")
        retList.Add("margin:70.85pt 70.85pt 2.0cm 70.85pt;}")
        retList.Add("div.WordSection1")
        retList.Add("{page:WordSection1;}")
        retList.Add("-->")
        retList.Add("</style>")
        retList.Add("</head>")
        retList.Add("<body lang=DE link=blue vlink=purple>")
        retList.Add("<p class=MsoNormal><o:p>&nbsp;</o:p></p>")
        retList.Add("<table class=MsoNormalTable border=0 cellspacing=0 cellpadding=0 width=""95%"" style='width:95.0%'>")
        retList.Add("<tr>")
        retList.Add("<td style='background:white;padding:.75pt .75pt .75pt .75pt' id=EmailRemarks>")
        retList.Add("<p class=MsoNormal align=center style='text-align:center'>")
        retList.Add("<span style='font-size:12.0pt;font-family:""Segoe UI"",sans-serif;color:black'>")
        ' Blank remarks leave this cell with only its empty paragraph marker.
        If Not String.IsNullOrWhiteSpace(reminderDataSet.Settings.Remarks) Then
            ' CR LF pairs are replaced first so that each line break yields one <br>; lone CR and
            ' LF characters that remain are converted afterwards. For example, a, CR LF, b becomes
            ' a<br>b, not a<br><br>b.
            retList.Add(reminderDataSet.Settings.Remarks.Replace(vbNewLine, "<br>").Replace(vbCr, "<br>").Replace(vbLf, "<br>"))
        End If
        retList.Add("<o:p/>")
        retList.Add("</span>")
        retList.Add("</p>")
        retList.Add("</td>")
        retList.Add("</tr>")

        retList.Add("<tr><td style='background:white;padding:.75pt .75pt .75pt .75pt' id=EmailTopSpace><p class=MsoNormal><span style='font-size:10.0pt;font-family:""Segoe UI"",sans-serif;color:black'><o:p>&nbsp;</o:p></span></p></td></tr>")

        retList.Add("<tr>")
        retList.Add("<td style='background:white;padding:.75pt .75pt .75pt .75pt'>")
        retList.Add("<p class=MsoNormal align=center style='text-align:center'>")
        retList.Add("<span style='font-size:11.0pt;font-family:""Segoe UI"",sans-serif;color:#009DE0'>")
        ' Holds the header, with the logo image in place of the prefix when a logo was attached.
        retList.Add(replText)
        retList.Add("<o:p/>")
        retList.Add("</span>")
        retList.Add("</p>")
        retList.Add("</td>")
        retList.Add("</tr>")

        ' These two lines add four empty spacer rows between the header and the date lines.
        retList.Add("<tr><td style='background:white;padding:.75pt .75pt .75pt .75pt' id=EmailTopSpace></td></tr><tr><td style='background:white;padding:.75pt .75pt .75pt .75pt' id=EmailTopSpace></td></tr>")
        retList.Add("<tr><td style='background:white;padding:.75pt .75pt .75pt .75pt' id=EmailTopSpace></td></tr><tr><td style='background:white;padding:.75pt .75pt .75pt .75pt' id=EmailTopSpace></td></tr>")

        retList.Add("<tr>")
        retList.Add("<td style='background:white;padding:.75pt .75pt .75pt .75pt' id=EmailRemarks>")
        retList.Add("<p class=MsoNormal align=center style='text-align:center'>")
        retList.Add("<span style='font-size:10.0pt;font-family:""Segoe UI"",sans-serif;color:black'>")
        ' Both info lines read NextReminderDate while it still holds the due date, because
        ' HandleOneReminder overwrites it only after this mail has been sent.
        retList.Add(CreateReminderDateInfo(reminderDataSet.Settings.NextReminderDate.ReminderDate))
        retList.Add("</span>")
        retList.Add("</p>")
        retList.Add("</td>")
        retList.Add("</tr>")
        retList.Add("<tr>")
        retList.Add("<td style='background:white;padding:.75pt .75pt .75pt .75pt' id=EmailRemarks>")
        retList.Add("<p class=MsoNormal align=center style='text-align:center'>")
        retList.Add("<span style='font-size:10.0pt;font-family:""Segoe UI"",sans-serif;color:black'>")
        retList.Add(CreateReminderRepeatInfo(reminderDataSet.Settings.ReminderRepeatSettings, reminderDataSet.Settings.NextReminderDate.ReminderDate))
        retList.Add("<o:p/>")
        retList.Add("</span>")
        retList.Add("</p>")
        retList.Add("</td>")
        retList.Add("</tr>")

        ' Shown only when SendReminderEmail fell back to the first account for a non-blank address
        ' that matched no account, so the recipient still sees the intended sender address.
        If showSetSender Then
            retList.Add("<tr>")
            retList.Add("<td style='background:white;padding:.75pt .75pt .75pt .75pt' id=EmailRemarks>")
            retList.Add("<p class=MsoNormal align=center style='text-align:center'>")
            retList.Add("<span style='font-size:10.0pt;font-family:""Segoe UI"",sans-serif;color:black'>")
            retList.Add($"{DRARODORGlob.GetResourceString("ui.emailReminder.email.reminderSenderInfo.SentFrom")}: {senderAddressSet}")
            retList.Add("<o:p/>")
            retList.Add("</span>")
            retList.Add("</p>")
            retList.Add("</td>")
            retList.Add("</tr>")
        End If

        retList.Add("</table>")

        retList.Add("</br>")
        retList.Add("</body>")
        retList.Add("</html>")

        ' The lines are joined with CR LF, and SendReminderEmail assigns the resulting string to
        ' HTMLBody.
        Return String.Join(vbNewLine, retList.ToArray())
    End Function
#End Region
End Class
End Namespace
