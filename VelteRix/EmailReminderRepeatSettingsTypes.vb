Imports System.Xml.Serialization

''' <summary>
''' Tägliche Wiederholung: alle RepeatDays Tage oder an jedem Werktag.
''' </summary>
Public Class EmailReminderRepeatSettingsDaily

    Private m_dayType As EmailReminderRepeatDayType = EmailReminderRepeatDayType.AllNDays
    <XmlIgnore()> Public Property DayType() As EmailReminderRepeatDayType
        Get
            Return Me.m_dayType
        End Get
        Set(ByVal value As EmailReminderRepeatDayType)
            Me.m_dayType = value
        End Set
    End Property
    <XmlElement("DayType")> Public Property DayTypeInt() As Integer
        Get
            Return Me.m_dayType
        End Get
        Set(ByVal value As Integer)
            Me.m_dayType = DirectCast(value, EmailReminderRepeatDayType)
        End Set
    End Property

    <XmlElement("RepeatDays")> Public Property RepeatDays() As Integer = 1

    Public Sub New()
    End Sub

    Public Sub New(ByVal dayTypeSet As EmailReminderRepeatDayType, ByVal repeatDaysSet As Integer)
        Me.m_dayType = dayTypeSet
        Me.RepeatDays = repeatDaysSet
    End Sub

End Class

''' <summary>
''' Wöchentliche Wiederholung alle RepeatWeeks Wochen an den Tagen, deren Wert 1 ist.
''' </summary>
Public Class EmailReminderRepeatSettingsWeekly

    <XmlElement("RepeatWeeks")> Public Property RepeatWeeks() As Integer = 1
    <XmlElement("Monday")> Public Property Monday() As Integer = 0
    <XmlElement("Tuesday")> Public Property Tuesday() As Integer = 0
    <XmlElement("Wednesday")> Public Property Wednesday() As Integer = 0
    <XmlElement("Thursday")> Public Property Thursday() As Integer = 0
    <XmlElement("Friday")> Public Property Friday() As Integer = 0
    <XmlElement("Saturday")> Public Property Saturday() As Integer = 0
    <XmlElement("Sunday")> Public Property Sunday() As Integer = 0

    Public Sub New()
    End Sub

End Class

''' <summary>
''' Der Tag im Monat, gemeinsam für die monatliche und die jährliche Wiederholung: der Tag
''' DayOfTheMonth oder der WeekOfTheMonth-te (5 = letzte) Wochentag DayOfTheWeek (1 = Montag … 7 = Sonntag).
''' </summary>
Public MustInherit Class EmailReminderRepeatSettingsMonthDay

    Private m_repeatDayType As EmailReminderMonthDayType = EmailReminderMonthDayType.DayOfMonth
    <XmlIgnore()> Public Property RepeatDayType() As EmailReminderMonthDayType
        Get
            Return Me.m_repeatDayType
        End Get
        Set(ByVal value As EmailReminderMonthDayType)
            Me.m_repeatDayType = value
        End Set
    End Property
    <XmlElement("RepeatDayType")> Public Property RepeatDayTypeInt() As Integer
        Get
            Return Me.m_repeatDayType
        End Get
        Set(ByVal value As Integer)
            Me.m_repeatDayType = DirectCast(value, EmailReminderMonthDayType)
        End Set
    End Property

    <XmlElement("DayOfTheMonth")> Public Property DayOfTheMonth() As Integer = 1
    <XmlElement("WeekOfTheMonth")> Public Property WeekOfTheMonth() As Integer = 1
    <XmlElement("DayOfTheWeek")> Public Property DayOfTheWeek() As Integer = 1

End Class

''' <summary>
''' Monatliche Wiederholung alle RepeatMonths Monate am Tag der Basisklasse.
''' </summary>
Public Class EmailReminderRepeatSettingsMonthly
    Inherits EmailReminderRepeatSettingsMonthDay

    <XmlElement("RepeatMonths")> Public Property RepeatMonths() As Integer = 1

    Public Sub New()
    End Sub

End Class

''' <summary>
''' Jährliche Wiederholung alle RepeatYears Jahre im Monat Month (1 = Januar), Tag wie bei der
''' monatlichen Wiederholung.
''' </summary>
Public Class EmailReminderRepeatSettingsYearly
    Inherits EmailReminderRepeatSettingsMonthDay

    <XmlElement("RepeatYears")> Public Property RepeatYears() As Integer = 1
    <XmlElement("Month")> Public Property Month() As Integer = 1

    Public Sub New()
    End Sub

End Class
