Imports DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
Imports DRARODOR.UI.WindowsFormsElements
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports Microsoft.Office.Interop

''' <summary>
''' Bearbeitet einen Reminder: Typ, Absender, Empfänger, Datum, Wiederholung mit Enddatum und
''' Bemerkung. ResultValue ist nach OK der bearbeitete Reminder, sonst Nothing.
''' </summary>
Public Class FrmEmailReminderSettings
    Inherits XtraForm

#Region "internal definitions"
    ''' <summary>
    ''' Eintrag der Auswahllisten: ToString liefert den angezeigten Text, Value den Wert.
    ''' </summary>
    Private Class ValueItem
        ''' <summary>
        ''' Read-only auto-properties; the constructor is the only place the text and the value are
        ''' set.
        ''' </summary>
        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As Integer
        Public Sub New(nameSet As String, valueSet As Integer)
            Name = nameSet
            Value = valueSet
        End Sub
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class
#End Region

#Region "private definitions"
    Private m_emailReminderSettingsHandling As EmailReminderSettingsHandling
    Private m_loggingHelper As LoggingHelper
    Private m_languageHelper As LanguageHelper
    ''' <summary>
    ''' Only its FirstReminderDate is read again, in the OK handler, to keep the first date of an
    ''' edited reminder.
    ''' </summary>
    Private m_originalSettings As EmailReminderSettings
    ''' <summary>
    ''' Set only by the OK handler after validation succeeds; the Cancel handler sets it back to
    ''' Nothing.
    ''' </summary>
    Private m_resultValue As EmailReminderSettings = Nothing
    ''' <summary>
    ''' One 10-point font shared by most fields; Init creates it before the first AddHeader or
    ''' AddField call uses it.
    ''' </summary>
    Private m_fontSettings As Font

    Private m_tlpMain As DRARODORTableLayoutPanelSub
    Private m_cbType As DRARODORDevExComboBoxList
    Private m_cbSender As DRARODORDevExComboBoxList
    Private m_cbRecipient As DRARODORDevExComboBox
    Private m_deDate As DRARODORDevExDateEdit
    Private m_teTime As DRARODORDevExTimeEdit
    ''' <summary>
    ''' WithEvents so that a change of the repeat type refills the day-type list and updates which
    ''' fields are visible.
    ''' </summary>
    Private WithEvents m_cbRepeatType As DRARODORDevExComboBoxList
    Private m_lblRepeatEvery As DRARODORDevExLabelDataHeader
    Private m_seRepeatEvery As DRARODORDevExSpinEdit
    Private m_lblRepeatUnit As DRARODORDevExLabelDataHeader
    Private m_cbMonth As DRARODORDevExComboBoxList
    ''' <summary>
    ''' A change here only updates which fields are visible; the list itself is filled by
    ''' ShowDayTypes.
    ''' </summary>
    Private WithEvents m_cbDayType As DRARODORDevExComboBoxList
    Private m_seDayOfTheMonth As DRARODORDevExSpinEdit
    Private m_cbWeekOfTheMonth As DRARODORDevExComboBoxList
    Private m_cbDayOfTheWeek As DRARODORDevExComboBoxList
    Private m_tlpWeekdays As DRARODORTableLayoutPanelSub
    ''' <summary>
    ''' Index 0 is Monday and index 6 is Sunday, which matches Weekday(date, FirstDayOfWeek.Monday)
    ''' - 1 and the flag order used in ShowRepeatSettings and CreateRepeatSettings.
    ''' </summary>
    Private m_chkWeekdays As List(Of DRARODORDevExCheckBox)
    Private m_lblRepeatEndDate As DRARODORDevExLabelDataHeader
    Private m_deRepeatEndDate As DRARODORDevExDateEdit
    Private m_meRemarks As DRARODORDevExMemoEdit
    Private WithEvents m_buttonOk As DRARODORDevExButton
    Private WithEvents m_buttonCancel As DRARODORDevExButton
#End Region

#Region "public definitions"
    ''' <summary>
    ''' Der bearbeitete Reminder nach OK; Nothing, wenn abgebrochen wurde.
    ''' </summary>
    Public ReadOnly Property ResultValue As EmailReminderSettings
        Get
            Return m_resultValue
        End Get
    End Property
#End Region

#Region "construction"
    ''' <summary>
    ''' Ändern eines vorhandenen Reminders (aus der Übersicht).
    ''' </summary>
    Public Sub New(emailReminderSet As EmailReminder, emailReminderSettingsHandlingSet As EmailReminderSettingsHandling, loggingHelperSet As LoggingHelper, languageHelperSet As LanguageHelper, userEmailAddressesSet As List(Of String), lastRecipientAddressesSet As List(Of String))
        ' The stored settings object itself becomes m_originalSettings, and the subject shown
        ' comes from the stored settings rather than from a mail item.
        Init(emailReminderSettingsHandlingSet, loggingHelperSet, languageHelperSet, emailReminderSet.Settings, emailReminderSet.Settings.EmailSubject, userEmailAddressesSet, lastRecipientAddressesSet)
    End Sub

    ''' <summary>
    ''' Neuer Reminder zu einer E-Mail. Der Absender ist vorbelegt mit defaultSenderSet.
    ''' </summary>
    Public Sub New(emailReminderSettingsHandlingSet As EmailReminderSettingsHandling, loggingHelperSet As LoggingHelper, languageHelperSet As LanguageHelper, exportPathSet As String, mailItemSet As Outlook.MailItem, accountAddressesSet As List(Of String), lastRecipientAddressesSet As List(Of String), defaultSenderSet As String)
        ' The recipient defaults to the most recent recipient; with no recent recipients it falls
        ' back to the default sender address.
        Dim recipient As String = defaultSenderSet
        If lastRecipientAddressesSet IsNot Nothing AndAlso lastRecipientAddressesSet.Count > 0 Then
            recipient = lastRecipientAddressesSet(0)
        End If
        ' The proposed date is tomorrow at 08:00, so a form opened on a Tuesday proposes Wednesday
        ' 08:00.
        Dim newSettings As New EmailReminderSettings(EmailReminderType.Reminder, defaultSenderSet, recipient, Date.Today.AddDays(1).AddHours(8), "")
        ' Ohne erstes Datum wird beim Anlegen das eingegebene Datum das erste und das nächste.
        newSettings.FirstReminderDate = Nothing
        ' Without a mail item the subject header is empty.
        Init(emailReminderSettingsHandlingSet, loggingHelperSet, languageHelperSet, newSettings, If(mailItemSet Is Nothing, "", mailItemSet.Subject), accountAddressesSet, lastRecipientAddressesSet)
    End Sub

    ''' <summary>
    ''' Builds the whole form in code, one table row after another, with row counting the current
    ''' row. The helpers and the font are assigned first because AddHeader and AddField use them.
    ''' ShowRepeatSettings runs last because it writes into controls created further down.
    ''' </summary>
    Private Sub Init(emailReminderSettingsHandlingSet As EmailReminderSettingsHandling, loggingHelperSet As LoggingHelper, languageHelperSet As LanguageHelper, settingsSet As EmailReminderSettings, subjectSet As String, senderAddressesSet As List(Of String), lastRecipientAddressesSet As List(Of String))
        Dim row As Integer = 0
        Dim senders As New List(Of Object)
        Dim recipients As New List(Of Object)

        m_emailReminderSettingsHandling = emailReminderSettingsHandlingSet
        m_loggingHelper = loggingHelperSet
        m_languageHelper = languageHelperSet
        m_originalSettings = settingsSet

        ' UserLookAndFeel.Default is the default look and feel that DevExpress controls share, so
        ' the Office 2019 White skin also applies to other DevExpress forms in the process that
        ' use it.
        UserLookAndFeel.Default.SetSkinStyle(SkinStyle.Office2019White)
        Me.Icon = My.Resources.undo_blue_64_ico
        Me.Text = m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header)
        Me.BackColor = Color.White
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ClientSize = New Size(640, 510)
        m_fontSettings = New Font(Me.Font.FontFamily, 10.0!, FontStyle.Regular)

        ' 4 Spalten: Überschrift, drei Felder; eine Zeile je Angabe.
        m_tlpMain = New DRARODORTableLayoutPanelSub(4, 12)
        m_tlpMain.Dock = DockStyle.Fill
        m_tlpMain.Padding = New Padding(8)
        m_tlpMain.ColumnStyles.Clear()
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 34))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33))
        m_tlpMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33))
        m_tlpMain.RowStyles.Clear()
        ' There are 12 rows: row 10 (remarks) is 120 pixels high and the rest are 34 each. That
        ' gives 11 × 34 + 120 = 494, plus 8 + 8 of padding, which equals the client height of 510.
        For i As Integer = 0 To 11
            m_tlpMain.RowStyles.Add(New RowStyle(SizeType.Absolute, If(i = 10, 120, 34)))
        Next
        Me.Controls.Add(m_tlpMain)

        ' The subject of the mail is shown in bold across all four columns as the first row.
        Dim lblSubject As New DRARODORDevExLabelDataHeader(subjectSet, New Font(Me.Font.FontFamily, 10.0!, FontStyle.Bold))
        m_tlpMain.Controls.Add(lblSubject, 0, row)
        m_tlpMain.SetColumnSpan(lblSubject, 4)
        row += 1

        AddHeader(EmailReminderLanguageResource.FrmEmailReminderSettings_TypeHeader, row)
        ' Each entry pairs the localized type name with the enum value, so SelectValue and
        ' SelectedValue work with the numbers.
        m_cbType = New DRARODORDevExComboBoxList(New List(Of Object) From {
            New ValueItem(m_emailReminderSettingsHandling.GetTypeDescription(EmailReminderType.Reminder), EmailReminderType.Reminder),
            New ValueItem(m_emailReminderSettingsHandling.GetTypeDescription(EmailReminderType.Task), EmailReminderType.Task)}, m_fontSettings)
        AddField(m_cbType, row, 1, 3)
        ' If the stored type matches no entry, nothing is selected and SelectedValue later returns
        ' 0, which is Reminder.
        SelectValue(m_cbType, settingsSet.ReminderType)
        row += 1

        AddHeader(EmailReminderLanguageResource.FrmEmailReminderSettings_SenderHeader, row)
        If senderAddressesSet IsNot Nothing Then senders.AddRange(senderAddressesSet)
        ' The stored sender is added at the top when it is not among the offered addresses
        ' (compared case-insensitively), so an edited reminder still shows its own sender.
        If Not String.IsNullOrWhiteSpace(settingsSet.SenderEmailAddress) AndAlso Not senders.Exists(Function(x) CStr(x).Equals(settingsSet.SenderEmailAddress, StringComparison.OrdinalIgnoreCase)) Then
            senders.Insert(0, settingsSet.SenderEmailAddress)
        End If
        m_cbSender = New DRARODORDevExComboBoxList(senders, m_fontSettings)
        AddField(m_cbSender, row, 1, 3)
        ' FindIndex returns -1 for an empty or unknown sender, and Math.Max turns that into the
        ' first entry. For example, senders {a, b} with an empty stored sender select a.
        If senders.Count > 0 Then m_cbSender.SelectedIndex = Math.Max(0, senders.FindIndex(Function(x) CStr(x).Equals(settingsSet.SenderEmailAddress, StringComparison.OrdinalIgnoreCase)))
        row += 1

        AddHeader(EmailReminderLanguageResource.FrmEmailReminderSettings_RecipientHeader, row)
        If lastRecipientAddressesSet IsNot Nothing Then recipients.AddRange(lastRecipientAddressesSet)
        ' The recipient field is an editable combo box: recent recipients are offered, but any
        ' text can be typed, and the stored address is placed in the text.
        m_cbRecipient = New DRARODORDevExComboBox(recipients, m_fontSettings, HorzAlignment.Default)
        AddField(m_cbRecipient, row, 1, 3)
        m_cbRecipient.Text = settingsSet.RecipientEmailAddress
        row += 1

        ' Beim Ändern wird das nächste Erinnerungsdatum bearbeitet, beim Anlegen das erste.
        Dim reminderDate As Date = If(settingsSet.NextReminderDate Is Nothing, Date.Today.AddDays(1).AddHours(8), settingsSet.NextReminderDate.ReminderDate)
        AddHeader(EmailReminderLanguageResource.FrmEmailReminderSettings_DateHeader, row)
        ' Date and time are edited in two controls; the OK handler combines the date part of one
        ' with the time of day of the other.
        m_deDate = New DRARODORDevExDateEdit(reminderDate.Date, m_fontSettings)
        AddField(m_deDate, row, 1, 2)
        m_teTime = New DRARODORDevExTimeEdit(reminderDate)
        AddField(m_teTime, row, 3, 1)
        row += 1

        AddHeader(EmailReminderLanguageResource.FrmEmailReminderSettings_RepeatHeader, row)
        ' No entry is selected yet; ShowRepeatSettings selects the stored repeat type at the end
        ' of Init.
        m_cbRepeatType = New DRARODORDevExComboBoxList(New List(Of Object) From {
            New ValueItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_RepeatTypeNoRepeat), EmailReminderRepeatType.NoRepeat),
            New ValueItem(m_emailReminderSettingsHandling.GetRepeatTypeInfo(EmailReminderRepeatType.Daily), EmailReminderRepeatType.Daily),
            New ValueItem(m_emailReminderSettingsHandling.GetRepeatTypeInfo(EmailReminderRepeatType.Weekly), EmailReminderRepeatType.Weekly),
            New ValueItem(m_emailReminderSettingsHandling.GetRepeatTypeInfo(EmailReminderRepeatType.Monthly), EmailReminderRepeatType.Monthly),
            New ValueItem(m_emailReminderSettingsHandling.GetRepeatTypeInfo(EmailReminderRepeatType.Yearly), EmailReminderRepeatType.Yearly)}, m_fontSettings)
        AddField(m_cbRepeatType, row, 1, 3)
        row += 1

        ' Intervall (alle n Tage/Wochen/Monate/Jahre) und beim jährlichen der Monat.
        m_lblRepeatEvery = AddHeader(EmailReminderLanguageResource.FrmEmailReminderSettings_RepeatEvery, row)
        ' The interval is limited to 1 to 99 for every repeat type.
        m_seRepeatEvery = New DRARODORDevExSpinEdit(1)
        m_seRepeatEvery.Properties.MinValue = 1
        m_seRepeatEvery.Properties.MaxValue = 99
        AddField(m_seRepeatEvery, row, 1, 1)
        m_lblRepeatUnit = New DRARODORDevExLabelDataHeader("", m_fontSettings)
        AddField(m_lblRepeatUnit, row, 2, 1)
        Dim months As New List(Of Object)
        For month As Integer = 1 To 12
            ' MonthName gives the full month name in the current culture; values 1 to 12 match
            ' Month in the yearly settings.
            months.Add(New ValueItem(MonthName(month, False), month))
        Next
        m_cbMonth = New DRARODORDevExComboBoxList(months, m_fontSettings)
        AddField(m_cbMonth, row, 3, 1)
        row += 1

        ' Tagesart: täglich alle n Tage/werktags; monatlich/jährlich Tag im Monat/n-ter Wochentag.
        m_cbDayType = New DRARODORDevExComboBoxList(New List(Of Object), m_fontSettings)
        AddField(m_cbDayType, row, 1, 1)
        ' The default day of the month is the day of the reminder date, within the range 1 to 31.
        m_seDayOfTheMonth = New DRARODORDevExSpinEdit(reminderDate.Day)
        m_seDayOfTheMonth.Properties.MinValue = 1
        m_seDayOfTheMonth.Properties.MaxValue = 31
        Dim weeks As New List(Of Object)
        For week As Integer = 1 To 4
            weeks.Add(New ValueItem($"{week}.", week))
        Next
        ' Weeks 1 to 4, then value 5 for the localized label of the last week, matching
        ' WeekOfTheMonth where 5 means the last week.
        weeks.Add(New ValueItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_WeekOfTheMonthLast), 5))
        m_cbWeekOfTheMonth = New DRARODORDevExComboBoxList(weeks, m_fontSettings)
        ' Tag im Monat und n-te Woche teilen sich eine Zelle; sichtbar ist je nach Tagesart eins.
        Dim panelDay As New Panel
        panelDay.Controls.Add(m_seDayOfTheMonth)
        panelDay.Controls.Add(m_cbWeekOfTheMonth)
        AddField(panelDay, row, 2, 1)
        Dim weekdays As New List(Of Object)
        For weekday As Integer = 1 To 7
            ' With FirstDayOfWeek.Monday the values run from 1 = Monday to 7 = Sunday, matching
            ' DayOfTheWeek in the month-day settings.
            weekdays.Add(New ValueItem(WeekdayName(weekday, False, FirstDayOfWeek.Monday), weekday))
        Next
        m_cbDayOfTheWeek = New DRARODORDevExComboBoxList(weekdays, m_fontSettings)
        AddField(m_cbDayOfTheWeek, row, 3, 1)
        row += 1

        ' Wochentage der wöchentlichen Wiederholung, Montag bis Sonntag.
        m_tlpWeekdays = New DRARODORTableLayoutPanelSub(7, 1)
        m_tlpWeekdays.ColumnStyles.Clear()
        m_chkWeekdays = New List(Of DRARODORDevExCheckBox)
        For weekday As Integer = 1 To 7
            ' Seven equal columns of 100 / 7, or about 14.29 percent each.
            m_tlpWeekdays.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0! / 7))
            Dim chkWeekday As New DRARODORDevExCheckBox(WeekdayName(weekday, True, FirstDayOfWeek.Monday), m_fontSettings)
            m_chkWeekdays.Add(chkWeekday)
            m_tlpWeekdays.Controls.Add(chkWeekday, weekday - 1, 0)
        Next
        AddField(m_tlpWeekdays, row, 1, 3)
        row += 1

        m_lblRepeatEndDate = AddHeader(EmailReminderLanguageResource.FrmEmailReminderSettings_RepeatEndDateHeader, row)
        ' A proposed end date one year from today; ShowRepeatSettings replaces it when a repeat is
        ' stored.
        m_deRepeatEndDate = New DRARODORDevExDateEdit(Date.Today.AddYears(1), m_fontSettings)
        AddField(m_deRepeatEndDate, row, 1, 2)
        row += 1

        AddHeader(EmailReminderLanguageResource.FrmEmailReminderSettings_RemarksHeader, row)
        m_meRemarks = New DRARODORDevExMemoEdit(m_fontSettings)
        m_meRemarks.Text = settingsSet.Remarks
        AddField(m_meRemarks, row, 1, 3)
        row += 1

        m_buttonOk = New DRARODORDevExButton(m_languageHelper.GetResource(EmailReminderLanguageResource.CmdOk), m_fontSettings)
        AddField(m_buttonOk, row, 2, 1)
        m_buttonCancel = New DRARODORDevExButton(m_languageHelper.GetResource(EmailReminderLanguageResource.CmdCancel), m_fontSettings)
        AddField(m_buttonCancel, row, 3, 1)
        ' Enter triggers the OK handler and Esc triggers the Cancel handler.
        Me.AcceptButton = m_buttonOk
        Me.CancelButton = m_buttonCancel

        ' Must stay the last step, since it selects values in and hides controls that are all
        ' created above.
        ShowRepeatSettings(settingsSet.ReminderRepeatSettings, reminderDate)
    End Sub

    ''' <summary>
    ''' Returns the label so that the caller can keep it and hide it later, as done for the interval
    ''' and end-date labels.
    ''' </summary>
    Private Function AddHeader(resourceSet As EmailReminderLanguageResource, rowSet As Integer) As DRARODORDevExLabelDataHeader
        Dim label As New DRARODORDevExLabelDataHeader(m_languageHelper.GetResource(resourceSet), m_fontSettings)
        m_tlpMain.Controls.Add(label, 0, rowSet)
        Return label
    End Function

    ''' <summary>
    ''' Every field gets a 2-pixel margin and is placed in the given row, column and column span.
    ''' </summary>
    Private Sub AddField(controlSet As Control, rowSet As Integer, columnSet As Integer, columnSpanSet As Integer)
        controlSet.Margin = New Padding(2)
        m_tlpMain.Controls.Add(controlSet, columnSet, rowSet)
        m_tlpMain.SetColumnSpan(controlSet, columnSpanSet)
    End Sub
#End Region

#Region "private methods"
    ''' <summary>
    ''' Searches linearly for the first item with that value. When no item matches, the current
    ''' selection stays unchanged. The cast expects every item to be a ValueItem, which holds for
    ''' each combo box this is called with; the sender list holds plain strings and is never passed
    ''' here.
    ''' </summary>
    Private Shared Sub SelectValue(comboBoxSet As DRARODORDevExComboBoxList, valueSet As Integer)
        For i As Integer = 0 To comboBoxSet.Properties.Items.Count - 1
            If CType(comboBoxSet.Properties.Items(i), ValueItem).Value = valueSet Then
                comboBoxSet.SelectedIndex = i
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns 0 when nothing is selected or the item is not a ValueItem; for the enum lists 0 is
    ''' the first member (Reminder, NoRepeat, AllNDays, DayOfMonth).
    ''' </summary>
    Private Shared Function SelectedValue(comboBoxSet As DRARODORDevExComboBoxList) As Integer
        Dim item As ValueItem = TryCast(comboBoxSet.SelectedItem, ValueItem)
        Return If(item Is Nothing, 0, item.Value)
    End Function

    ''' <summary>
    ''' Überträgt eine vorhandene Wiederholung in die Felder. Ohne Wiederholung gelten die Vorgaben
    ''' aus dem Erinnerungsdatum (Wochentag, Tag, Monat).
    ''' </summary>
    Private Sub ShowRepeatSettings(repeatSettingsSet As EmailReminderRepeatSettings, reminderDateSet As Date)
        Dim repeatType As EmailReminderRepeatType = EmailReminderRepeatType.NoRepeat
        Dim weekdayOfDate As Integer = Weekday(reminderDateSet, FirstDayOfWeek.Monday)

        SelectValue(m_cbMonth, reminderDateSet.Month)
        ' The week of the month is (Day + 6) \ 7, capped at 5. For example, day 15 gives 21 \ 7 =
        ' 3 (third week), day 22 gives 4, and days 29 to 31 give 5 (last).
        SelectValue(m_cbWeekOfTheMonth, Math.Min(5, (reminderDateSet.Day + 6) \ 7))
        SelectValue(m_cbDayOfTheWeek, weekdayOfDate)
        ' Only the date's own weekday is checked as the default; for a stored weekly repeat, the
        ' loop below sets all seven boxes.
        m_chkWeekdays(weekdayOfDate - 1).Checked = True

        If repeatSettingsSet IsNot Nothing Then
            repeatType = repeatSettingsSet.RepeatType
            m_deRepeatEndDate.DateTime = repeatSettingsSet.RepeatEndDate
            Select Case repeatType
                Case EmailReminderRepeatType.Daily
                    m_seRepeatEvery.Value = repeatSettingsSet.RepeatSettingsDaily.RepeatDays
                Case EmailReminderRepeatType.Weekly
                    With repeatSettingsSet.RepeatSettingsWeekly
                        m_seRepeatEvery.Value = .RepeatWeeks
                        ' The flags are in Monday-to-Sunday order, the same as the check boxes;
                        ' only the value 1 counts as checked.
                        Dim flags() As Integer = { .Monday, .Tuesday, .Wednesday, .Thursday, .Friday, .Saturday, .Sunday}
                        For i As Integer = 0 To 6
                            m_chkWeekdays(i).Checked = (flags(i) = 1)
                        Next
                    End With
                Case EmailReminderRepeatType.Monthly
                    m_seRepeatEvery.Value = repeatSettingsSet.RepeatSettingsMonthly.RepeatMonths
                    ShowMonthDay(repeatSettingsSet.RepeatSettingsMonthly)
                Case EmailReminderRepeatType.Yearly
                    m_seRepeatEvery.Value = repeatSettingsSet.RepeatSettingsYearly.RepeatYears
                    SelectValue(m_cbMonth, repeatSettingsSet.RepeatSettingsYearly.Month)
                    ShowMonthDay(repeatSettingsSet.RepeatSettingsYearly)
            End Select
        End If

        ' Whether or not selecting the repeat type raises the change handler, ShowDayTypes then
        ' refills the day-type list and selects its first entry. For that reason the stored day
        ' type can only be selected after this point.
        SelectValue(m_cbRepeatType, repeatType)
        ShowDayTypes(repeatType)
        If repeatSettingsSet IsNot Nothing Then
            Select Case repeatType
                Case EmailReminderRepeatType.Daily
                    SelectValue(m_cbDayType, repeatSettingsSet.RepeatSettingsDaily.DayType)
                Case EmailReminderRepeatType.Monthly
                    SelectValue(m_cbDayType, repeatSettingsSet.RepeatSettingsMonthly.RepeatDayType)
                Case EmailReminderRepeatType.Yearly
                    SelectValue(m_cbDayType, repeatSettingsSet.RepeatSettingsYearly.RepeatDayType)
            End Select
        End If
        ' Visibility is set once more, after both combo boxes hold their final selection.
        ShowRepeatControls()
    End Sub

    ''' <summary>
    ''' Füllt die Tagesart passend zur Wiederholung.
    ''' </summary>
    Private Sub ShowDayTypes(repeatTypeSet As EmailReminderRepeatType)
        ' For NoRepeat and Weekly the list stays empty, so SelectedValue on it returns 0.
        m_cbDayType.Properties.Items.Clear()
        Select Case repeatTypeSet
            Case EmailReminderRepeatType.Daily
                m_cbDayType.Properties.Items.Add(New ValueItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_DayTypeAllNDays), EmailReminderRepeatDayType.AllNDays))
                m_cbDayType.Properties.Items.Add(New ValueItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_DayTypeAllWorkDays), EmailReminderRepeatDayType.AllWorkDays))
            Case EmailReminderRepeatType.Monthly, EmailReminderRepeatType.Yearly
                m_cbDayType.Properties.Items.Add(New ValueItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_MonthDayTypeDayOfMonth), EmailReminderMonthDayType.DayOfMonth))
                m_cbDayType.Properties.Items.Add(New ValueItem(m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_MonthDayTypeDayOfWeek), EmailReminderMonthDayType.DayOfWeek))
        End Select
        If m_cbDayType.Properties.Items.Count > 0 Then
            ' The first entry is selected so that a day type is always set after a repeat type
            ' change.
            m_cbDayType.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Zeigt nur die Felder, die zur gewählten Wiederholung und Tagesart gehören.
    ''' </summary>
    Private Sub ShowRepeatControls()
        ' The day-type number means AllNDays/AllWorkDays for a daily repeat and
        ' DayOfMonth/DayOfWeek for a monthly or yearly one; both pairs use 0 and 1. Because of
        ' this it is compared with the enum that matches the repeat type.
        Dim repeatType As EmailReminderRepeatType = SelectedValue(m_cbRepeatType)
        Dim dayType As Integer = SelectedValue(m_cbDayType)
        Dim withMonthDay As Boolean = (repeatType = EmailReminderRepeatType.Monthly Or repeatType = EmailReminderRepeatType.Yearly)
        ' Visible eines Felds liefert False, solange das Formular nicht angezeigt ist: daher jede
        ' Bedingung einmal berechnen und nicht von einem Feld auf das andere übertragen.
        Dim withRepeat As Boolean = repeatType <> EmailReminderRepeatType.NoRepeat
        ' A daily repeat on every work day has no interval, so the spin edit and unit are hidden;
        ' the label stays visible because withRepeat is still true.
        Dim withRepeatEvery As Boolean = withRepeat And Not (repeatType = EmailReminderRepeatType.Daily And dayType = EmailReminderRepeatDayType.AllWorkDays)
        ' For example, Monthly with DayOfWeek (1) shows the week and weekday lists and hides the
        ' day-of-month spin edit.
        Dim withWeekOfTheMonth As Boolean = withMonthDay And dayType = EmailReminderMonthDayType.DayOfWeek

        m_lblRepeatEvery.Visible = withRepeat
        m_seRepeatEvery.Visible = withRepeatEvery
        m_lblRepeatUnit.Visible = withRepeatEvery
        ' The unit text is updated even when the unit label is hidden.
        m_lblRepeatUnit.Text = m_emailReminderSettingsHandling.GetRepeatTypeInfo(repeatType)
        m_cbMonth.Visible = repeatType = EmailReminderRepeatType.Yearly
        m_cbDayType.Visible = repeatType = EmailReminderRepeatType.Daily Or withMonthDay
        m_seDayOfTheMonth.Visible = withMonthDay And dayType = EmailReminderMonthDayType.DayOfMonth
        m_cbWeekOfTheMonth.Visible = withWeekOfTheMonth
        m_cbDayOfTheWeek.Visible = withWeekOfTheMonth
        m_tlpWeekdays.Visible = repeatType = EmailReminderRepeatType.Weekly
        m_lblRepeatEndDate.Visible = withRepeat
        m_deRepeatEndDate.Visible = withRepeat
    End Sub

    ''' <summary>
    ''' Baut die Wiederholung aus den Feldern; Nothing ohne Wiederholung.
    ''' </summary>
    Private Function CreateRepeatSettings() As EmailReminderRepeatSettings
        ' All fields are read whether they are visible or not, so a monthly repeat also stores the
        ' hidden week and weekday values.
        Dim every As Integer = CInt(m_seRepeatEvery.Value)
        ' The end date is moved to the last second of the chosen day, e.g. a day at 00:00 becomes
        ' 23:59:59 of that day, so a reminder later on the end day still counts as before it.
        Dim endDate As Date = m_deRepeatEndDate.DateTime.Date.AddDays(1).AddSeconds(-1)
        Dim dayType As Integer = SelectedValue(m_cbDayType)

        ' NoRepeat matches no case and ends with Nothing below.
        Select Case CType(SelectedValue(m_cbRepeatType), EmailReminderRepeatType)
            Case EmailReminderRepeatType.Daily
                ' dayType is 0 or 1 from the list that ShowDayTypes filled for the daily repeat.
                Return New EmailReminderRepeatSettings(endDate, New EmailReminderRepeatSettingsDaily(dayType, every))
            Case EmailReminderRepeatType.Weekly
                ' Each check box becomes a flag of 1 (checked) or 0, in the same order that
                ' ShowRepeatSettings reads back.
                Dim weekly As New EmailReminderRepeatSettingsWeekly With {.RepeatWeeks = every}
                weekly.Monday = If(m_chkWeekdays(0).Checked, 1, 0)
                weekly.Tuesday = If(m_chkWeekdays(1).Checked, 1, 0)
                weekly.Wednesday = If(m_chkWeekdays(2).Checked, 1, 0)
                weekly.Thursday = If(m_chkWeekdays(3).Checked, 1, 0)
                weekly.Friday = If(m_chkWeekdays(4).Checked, 1, 0)
                weekly.Saturday = If(m_chkWeekdays(5).Checked, 1, 0)
                weekly.Sunday = If(m_chkWeekdays(6).Checked, 1, 0)
                Return New EmailReminderRepeatSettings(endDate, weekly)
            Case EmailReminderRepeatType.Monthly
                Return New EmailReminderRepeatSettings(endDate, New EmailReminderRepeatSettingsMonthly With {
                    .RepeatMonths = every, .RepeatDayType = dayType, .DayOfTheMonth = CInt(m_seDayOfTheMonth.Value),
                    .WeekOfTheMonth = SelectedValue(m_cbWeekOfTheMonth), .DayOfTheWeek = SelectedValue(m_cbDayOfTheWeek)})
            Case EmailReminderRepeatType.Yearly
                Return New EmailReminderRepeatSettings(endDate, New EmailReminderRepeatSettingsYearly With {
                    .RepeatYears = every, .Month = SelectedValue(m_cbMonth), .RepeatDayType = dayType, .DayOfTheMonth = CInt(m_seDayOfTheMonth.Value),
                    .WeekOfTheMonth = SelectedValue(m_cbWeekOfTheMonth), .DayOfTheWeek = SelectedValue(m_cbDayOfTheWeek)})
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Values of WeekOfTheMonth above 5 are shown as the last week; a value that matches no entry
    ''' leaves the default taken from the date.
    ''' </summary>
    Private Sub ShowMonthDay(monthDaySet As EmailReminderRepeatSettingsMonthDay)
        m_seDayOfTheMonth.Value = monthDaySet.DayOfTheMonth
        SelectValue(m_cbWeekOfTheMonth, Math.Min(5, monthDaySet.WeekOfTheMonth))
        SelectValue(m_cbDayOfTheWeek, monthDaySet.DayOfTheWeek)
    End Sub

    ''' <summary>
    ''' Information box with the localized text and the form header as its title; the form stays
    ''' open afterwards.
    ''' </summary>
    Private Sub ShowMessage(resourceSet As EmailReminderLanguageResource)
        MsgBox(m_languageHelper.GetResource(resourceSet), MsgBoxStyle.Information, m_languageHelper.GetResource(EmailReminderLanguageResource.FrmEmailReminderSettings_Header))
    End Sub
#End Region

#Region "event handlers"
    ''' <summary>
    ''' Refills the day types first (selecting their first entry), then updates visibility from the
    ''' new pair of selections.
    ''' </summary>
    Private Sub m_cbRepeatType_SelectedValueChanged(sender As Object, e As EventArgs) Handles m_cbRepeatType.SelectedValueChanged
        ShowDayTypes(SelectedValue(m_cbRepeatType))
        ShowRepeatControls()
    End Sub

    Private Sub m_cbDayType_SelectedValueChanged(sender As Object, e As EventArgs) Handles m_cbDayType.SelectedValueChanged
        ShowRepeatControls()
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order: recipient, weekdays for a weekly repeat, then the end date. The
    ''' first failure shows a message and leaves the form open with m_resultValue unchanged.
    ''' </summary>
    Private Sub m_buttonOk_Click(sender As Object, e As EventArgs) Handles m_buttonOk.Click
        Dim recipient As String = If(m_cbRecipient.Text, "").Trim
        ' Only the time of day is taken from the time editor, e.g. the chosen day at 00:00 plus
        ' 08:30 gives 08:30 on that day.
        Dim reminderDate As Date = m_deDate.DateTime.Date.Add(m_teTime.Time.TimeOfDay)
        Dim repeatSettings As EmailReminderRepeatSettings

        ' The recipient must not be empty and must contain an "@".
        If recipient.Length = 0 OrElse Not recipient.Contains("@") Then
            ShowMessage(EmailReminderLanguageResource.FrmEmailReminderSettings_MsgBox_RecipientMissing)
            Exit Sub
        End If
        repeatSettings = CreateRepeatSettings()
        If repeatSettings IsNot Nothing Then
            ' A weekly repeat needs at least one checked weekday.
            If repeatSettings.RepeatType = EmailReminderRepeatType.Weekly AndAlso Not m_chkWeekdays.Exists(Function(x) x.Checked) Then
                ShowMessage(EmailReminderLanguageResource.FrmEmailReminderSettings_MsgBox_NoWeekdaySelected)
                Exit Sub
            End If
            ' The end date has already been moved to 23:59:59 of its day, so an end day equal to
            ' the reminder day passes this check.
            If repeatSettings.RepeatEndDate < reminderDate Then
                ShowMessage(EmailReminderLanguageResource.FrmEmailReminderSettings_MsgBox_EndDateBeforeDate)
                Exit Sub
            End If
        End If

        ' Das erste Datum bleibt beim Ändern erhalten; das bearbeitete Datum ist das nächste.
        m_resultValue = New EmailReminderSettings(SelectedValue(m_cbType), If(CStr(m_cbSender.SelectedItem), ""), recipient, reminderDate, If(m_meRemarks.Text, ""))
        ' The original first date is kept only when it is earlier than the edited date. For a new
        ' reminder it is Nothing, and when the date is moved earlier the value from the
        ' EmailReminderSettings constructor stays.
        If m_originalSettings.FirstReminderDate IsNot Nothing AndAlso m_originalSettings.FirstReminderDate.ReminderDate < reminderDate Then
            ' A new EmailReminderDate is created, so the result does not share this date object
            ' with the original settings.
            m_resultValue.FirstReminderDate = New EmailReminderDate(m_originalSettings.FirstReminderDate.ReminderDate)
        End If
        ' Nothing when no repeat is selected.
        m_resultValue.ReminderRepeatSettings = repeatSettings
        m_loggingHelper.LogInfo($"FrmEmailReminderSettings: Reminder für {recipient} am {reminderDate:dd.MM.yyyy HH:mm}", 55200)
        ' Setting DialogResult before closing lets a ShowDialog caller see OK and read
        ' ResultValue.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub m_buttonCancel_Click(sender As Object, e As EventArgs) Handles m_buttonCancel.Click
        ' Clears any result so that the caller sees Nothing after a cancel.
        m_resultValue = Nothing
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

End Class
