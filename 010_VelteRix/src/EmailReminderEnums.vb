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
''' Texte, die über den LanguageHelper geholt werden; der Zahlenwert geht an die Lookup-Funktion.
''' </summary>
Public Enum EmailReminderLanguageResource
    CmdCancel = 1
    CmdOk = 2
    EmailReminderSettingsHandling_ErrorDeleteEmailReminderDummy = 100
    EmailReminderSettingsHandling_ErrorDeleteEmailReminderHeader = 101
    EmailReminderSettingsHandling_ErrorReadEmailRemindersDummy = 102
    EmailReminderSettingsHandling_ErrorReadEmailRemindersHeader = 103
    EmailReminderSettingsHandling_ErrorSaveEmailReminderDummy = 104
    EmailReminderSettingsHandling_ErrorSaveEmailReminderHeader = 105
    EmailReminderSettingsHandling_MsgBox_Error = 106
    EmailReminderSettingsHandling_ReminderTypeReminder = 107
    EmailReminderSettingsHandling_ReminderTypeTask = 108
    FrmEmailReminderOverviewItem_NextReminderDateHeader = 200
    FrmEmailReminderOverviewItem_RecipientHeader = 201
    FrmEmailReminderOverviewItem_SenderHeader = 202
    FrmEmailReminderOverview_ButtonChange = 300
    FrmEmailReminderOverview_ButtonDelete = 301
    FrmEmailReminderOverview_ButtonEnd = 302
    FrmEmailReminderOverview_ButtonTake = 303
    FrmEmailReminderOverview_FilterHeader = 304
    FrmEmailReminderOverview_FilterSenderAll = 305
    FrmEmailReminderOverview_FilterSenderHeader = 306
    FrmEmailReminderOverview_FilterSenderOwn = 307
    FrmEmailReminderOverview_FilterSortByCreationDate = 308
    FrmEmailReminderOverview_FilterSortByHeader = 309
    FrmEmailReminderOverview_FilterSortByNextReminderDate = 310
    FrmEmailReminderOverview_FilterSortBySender = 311
    FrmEmailReminderOverview_FilterSortDirectionAsc = 312
    FrmEmailReminderOverview_FilterSortDirectionDesc = 313
    FrmEmailReminderOverview_FilterSortDirectionHeader = 314
    FrmEmailReminderOverview_FilterTypeTeader = 315
    FrmEmailReminderOverview_Header = 316
    FrmEmailReminderOverview_MsgBox_AskDeleteSelectedReminder = 317
    FrmEmailReminderOverview_MsgBox_NoRemindersFound = 318
    FrmEmailReminderOverview_MsgBox_PleaseSelectReminder = 319
    FrmEmailReminderOverview_PreviewHeader = 320
    FrmEmailReminderOverview_Progress_DeleteData_Header = 321
    FrmEmailReminderOverview_Progress_DeleteData_Reminder = 322
    FrmEmailReminderOverview_Progress_LoadData_Header = 323
    FrmEmailReminderOverview_Progress_LoadData_Reminders = 324
    FrmEmailReminderOverview_Progress_SaveData_Header = 325
    FrmEmailReminderOverview_Progress_SaveData_SaveReminder = 326
    FrmEmailReminderOverview_Result_Delete = 327
    FrmEmailReminderSettings_Header = 400
    FrmEmailReminderSettings_RepeatTypeDaily = 401
    FrmEmailReminderSettings_RepeatTypeMonthly = 402
    FrmEmailReminderSettings_RepeatTypeWeekly = 403
    FrmEmailReminderSettings_RepeatTypeYearly = 404
    FrmEmailReminderSettings_Version = 405
    FrmEmailReminderSettings_RepeatTypeNoRepeat = 406
    FrmEmailReminderSettings_TypeHeader = 407
    FrmEmailReminderSettings_SenderHeader = 408
    FrmEmailReminderSettings_RecipientHeader = 409
    FrmEmailReminderSettings_DateHeader = 410
    FrmEmailReminderSettings_RepeatHeader = 411
    FrmEmailReminderSettings_RepeatEvery = 412
    FrmEmailReminderSettings_DayTypeAllNDays = 413
    FrmEmailReminderSettings_DayTypeAllWorkDays = 414
    FrmEmailReminderSettings_MonthDayTypeDayOfMonth = 415
    FrmEmailReminderSettings_MonthDayTypeDayOfWeek = 416
    FrmEmailReminderSettings_WeekOfTheMonthLast = 417
    FrmEmailReminderSettings_RepeatEndDateHeader = 418
    FrmEmailReminderSettings_RemarksHeader = 419
    FrmEmailReminderSettings_MsgBox_RecipientMissing = 420
    FrmEmailReminderSettings_MsgBox_NoWeekdaySelected = 421
    FrmEmailReminderSettings_MsgBox_EndDateBeforeDate = 422
End Enum
