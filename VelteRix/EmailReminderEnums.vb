''' <summary>
''' Art des Reminders. Im XML als Zahl gespeichert. Nur Reminder werden im Hintergrund versendet.
''' </summary>
Public Enum EmailReminderType
    Reminder = 0
    Task = 1
End Enum

''' <summary>
''' Art einer Datei des Reminders. Im XML als Zahl gespeichert.
''' </summary>
Public Enum EmailReminderFileType
    Email = 0
End Enum

''' <summary>
''' Art der Wiederholung. Im XML als Zahl gespeichert.
''' </summary>
Public Enum EmailReminderRepeatType
    NoRepeat = 0
    Daily = 1
    Weekly = 2
    Monthly = 3
    Yearly = 4
End Enum

''' <summary>
''' Tägliche Wiederholung: alle n Tage oder jeden Werktag (Montag bis Freitag).
''' </summary>
Public Enum EmailReminderRepeatDayType
    AllNDays = 0
    AllWorkDays = 1
End Enum

''' <summary>
''' Monatliche/jährliche Wiederholung: fester Tag im Monat oder n-ter (bzw. letzter) Wochentag.
''' </summary>
Public Enum EmailReminderMonthDayType
    DayOfMonth = 0
    DayOfWeek = 1
End Enum

''' <summary>
''' SelectReminder wählt einen Reminder aus (modal), OverviewAndChange zeigt, ändert und löscht.
''' </summary>
Public Enum FrmEmailReminderOverviewShowType
    SelectReminder = 0
    OverviewAndChange = 1
End Enum

''' <summary>
''' Texte, die über den LanguageHelper geholt werden; der Zahlenwert (eigener Block ab 656000)
''' geht an die Lookup-Funktion.
''' </summary>
Public Enum EmailReminderLanguageResource
    CmdCancel = 656001
    CmdOk = 656002
    EmailReminderSettingsHandling_ErrorDeleteEmailReminderDummy = 656100
    EmailReminderSettingsHandling_ErrorDeleteEmailReminderHeader = 656101
    EmailReminderSettingsHandling_ErrorReadEmailRemindersDummy = 656102
    EmailReminderSettingsHandling_ErrorReadEmailRemindersHeader = 656103
    EmailReminderSettingsHandling_ErrorSaveEmailReminderDummy = 656104
    EmailReminderSettingsHandling_ErrorSaveEmailReminderHeader = 656105
    EmailReminderSettingsHandling_MsgBox_Error = 656106
    EmailReminderSettingsHandling_ReminderTypeReminder = 656107
    EmailReminderSettingsHandling_ReminderTypeTask = 656108
    FrmEmailReminderOverviewItem_NextReminderDateHeader = 656200
    FrmEmailReminderOverviewItem_RecipientHeader = 656201
    FrmEmailReminderOverviewItem_SenderHeader = 656202
    FrmEmailReminderOverview_ButtonChange = 656300
    FrmEmailReminderOverview_ButtonDelete = 656301
    FrmEmailReminderOverview_ButtonEnd = 656302
    FrmEmailReminderOverview_ButtonTake = 656303
    FrmEmailReminderOverview_FilterHeader = 656304
    FrmEmailReminderOverview_FilterSenderAll = 656305
    FrmEmailReminderOverview_FilterSenderHeader = 656306
    FrmEmailReminderOverview_FilterSenderOwn = 656307
    FrmEmailReminderOverview_FilterSortByCreationDate = 656308
    FrmEmailReminderOverview_FilterSortByHeader = 656309
    FrmEmailReminderOverview_FilterSortByNextReminderDate = 656310
    FrmEmailReminderOverview_FilterSortBySender = 656311
    FrmEmailReminderOverview_FilterSortDirectionAsc = 656312
    FrmEmailReminderOverview_FilterSortDirectionDesc = 656313
    FrmEmailReminderOverview_FilterSortDirectionHeader = 656314
    FrmEmailReminderOverview_FilterTypeTeader = 656315
    FrmEmailReminderOverview_Header = 656316
    FrmEmailReminderOverview_MsgBox_AskDeleteSelectedReminder = 656317
    FrmEmailReminderOverview_MsgBox_NoRemindersFound = 656318
    FrmEmailReminderOverview_MsgBox_PleaseSelectReminder = 656319
    FrmEmailReminderOverview_PreviewHeader = 656320
    FrmEmailReminderOverview_Progress_DeleteData_Header = 656321
    FrmEmailReminderOverview_Progress_DeleteData_Reminder = 656322
    FrmEmailReminderOverview_Progress_LoadData_Header = 656323
    FrmEmailReminderOverview_Progress_LoadData_Reminders = 656324
    FrmEmailReminderOverview_Progress_SaveData_Header = 656325
    FrmEmailReminderOverview_Progress_SaveData_SaveReminder = 656326
    FrmEmailReminderOverview_Result_Delete = 656327
    FrmEmailReminderSettings_Header = 656400
    FrmEmailReminderSettings_RepeatTypeDaily = 656401
    FrmEmailReminderSettings_RepeatTypeMonthly = 656402
    FrmEmailReminderSettings_RepeatTypeWeekly = 656403
    FrmEmailReminderSettings_RepeatTypeYearly = 656404
    FrmEmailReminderSettings_Version = 656405
    FrmEmailReminderSettings_RepeatTypeNoRepeat = 656406
    FrmEmailReminderSettings_TypeHeader = 656407
    FrmEmailReminderSettings_SenderHeader = 656408
    FrmEmailReminderSettings_RecipientHeader = 656409
    FrmEmailReminderSettings_DateHeader = 656410
    FrmEmailReminderSettings_RepeatHeader = 656411
    FrmEmailReminderSettings_RepeatEvery = 656412
    FrmEmailReminderSettings_DayTypeAllNDays = 656413
    FrmEmailReminderSettings_DayTypeAllWorkDays = 656414
    FrmEmailReminderSettings_MonthDayTypeDayOfMonth = 656415
    FrmEmailReminderSettings_MonthDayTypeDayOfWeek = 656416
    FrmEmailReminderSettings_WeekOfTheMonthLast = 656417
    FrmEmailReminderSettings_RepeatEndDateHeader = 656418
    FrmEmailReminderSettings_RemarksHeader = 656419
    FrmEmailReminderSettings_MsgBox_RecipientMissing = 656420
    FrmEmailReminderSettings_MsgBox_NoWeekdaySelected = 656421
    FrmEmailReminderSettings_MsgBox_EndDateBeforeDate = 656422
End Enum
