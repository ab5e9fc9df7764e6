' Describes how a reminder repeats: a repeat kind, an end date and one settings object per kind.
' Each typed constructor fills only the object matching the kind it sets. The kind and the end
' date are held as typed values for code, and as an integer and a string for XmlSerializer, which
' skips the typed properties. The unused settings objects stay Nothing, so readers must take the
' one that matches RepeatType.
Imports System.Xml.Serialization

Public Class EmailReminderRepeatSettings

#Region "Properties"

    Private m_repeatType As EmailReminderRepeatType = EmailReminderRepeatType.NoRepeat
    <XmlIgnore()> Public Property RepeatType() As EmailReminderRepeatType
        Get
            Return Me.m_repeatType
        End Get
        Set(ByVal value As EmailReminderRepeatType)
            Me.m_repeatType = value
        End Set
    End Property
    ''' <summary>
    ''' Serialized in place of RepeatType. The enum is written as its integer value and cast back on
    ''' read.
    ''' </summary>
    <XmlElement("RepeatType")> Public Property RepeatTypeInt() As Integer
        Get
            Return Me.m_repeatType
        End Get
        Set(ByVal value As Integer)
            Me.m_repeatType = DirectCast(value, EmailReminderRepeatType)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to one year after the day the object is created. This value remains when
    ''' deserialized XML has no RepeatEndDate element or one that does not parse.
    ''' </summary>
    Private m_repeatEndDate As Date = Date.Today.AddYears(1)
    <XmlIgnore()> Public Property RepeatEndDate() As Date
        Get
            Return Me.m_repeatEndDate
        End Get
        Set(ByVal value As Date)
            Me.m_repeatEndDate = value
        End Set
    End Property
    ''' <summary>
    ''' Uses Date.ToString and Date.TryParse, both under the current culture. When parsing fails,
    ''' the setter keeps the existing value, such as the one-year default.
    ''' </summary>
    <XmlElement("RepeatEndDate")> Public Property RepeatEndDateStr() As String
        Get
            Return Me.m_repeatEndDate.ToString
        End Get
        Set(ByVal value As String)
            Dim reminderDate As Date
            If Date.TryParse(value, reminderDate) Then
                Me.m_repeatEndDate = reminderDate
            End If
        End Set
    End Property

    Private m_repeatSettingsDaily As EmailReminderRepeatSettingsDaily = Nothing
    <XmlElement("RepeatSettingsDaily")> Public Property RepeatSettingsDaily() As EmailReminderRepeatSettingsDaily
        Get
            Return Me.m_repeatSettingsDaily
        End Get
        Set(ByVal value As EmailReminderRepeatSettingsDaily)
            Me.m_repeatSettingsDaily = value
        End Set
    End Property

    Private m_repeatSettingsWeekly As EmailReminderRepeatSettingsWeekly = Nothing
    <XmlElement("RepeatSettingsWeekly")> Public Property RepeatSettingsWeekly() As EmailReminderRepeatSettingsWeekly
        Get
            Return Me.m_repeatSettingsWeekly
        End Get
        Set(ByVal value As EmailReminderRepeatSettingsWeekly)
            Me.m_repeatSettingsWeekly = value
        End Set
    End Property

    Private m_repeatSettingsMonthly As EmailReminderRepeatSettingsMonthly = Nothing
    <XmlElement("RepeatSettingsMonthly")> Public Property RepeatSettingsMonthly() As EmailReminderRepeatSettingsMonthly
        Get
            Return Me.m_repeatSettingsMonthly
        End Get
        Set(ByVal value As EmailReminderRepeatSettingsMonthly)
            Me.m_repeatSettingsMonthly = value
        End Set
    End Property

    Private m_repeatSettingsYearly As EmailReminderRepeatSettingsYearly = Nothing
    <XmlElement("RepeatSettingsYearly")> Public Property RepeatSettingsYearly() As EmailReminderRepeatSettingsYearly
        Get
            Return Me.m_repeatSettingsYearly
        End Get
        Set(ByVal value As EmailReminderRepeatSettingsYearly)
            Me.m_repeatSettingsYearly = value
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Used by XmlSerializer and for reminders that do not repeat. All four settings objects stay
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        Me.m_repeatType = EmailReminderRepeatType.NoRepeat
    End Sub

    ''' <summary>
    ''' Each typed constructor takes RepeatType from the overload chosen. For example, passing a
    ''' daily settings object gives Daily, and the other three objects stay Nothing.
    ''' </summary>
    Public Sub New(ByVal repeatEndDateSet As Date, ByVal repeatSettingsDailySet As EmailReminderRepeatSettingsDaily)
        Me.m_repeatType = EmailReminderRepeatType.Daily
        Me.m_repeatEndDate = repeatEndDateSet
        Me.m_repeatSettingsDaily = repeatSettingsDailySet
    End Sub

    Public Sub New(ByVal repeatEndDateSet As Date, ByVal repeatSettingsWeeklySet As EmailReminderRepeatSettingsWeekly)
        Me.m_repeatType = EmailReminderRepeatType.Weekly
        Me.m_repeatEndDate = repeatEndDateSet
        Me.m_repeatSettingsWeekly = repeatSettingsWeeklySet
    End Sub

    Public Sub New(ByVal repeatEndDateSet As Date, ByVal repeatSettingsMonthlySet As EmailReminderRepeatSettingsMonthly)
        Me.m_repeatType = EmailReminderRepeatType.Monthly
        Me.m_repeatEndDate = repeatEndDateSet
        Me.m_repeatSettingsMonthly = repeatSettingsMonthlySet
    End Sub

    Public Sub New(ByVal repeatEndDateSet As Date, ByVal repeatSettingsYearlySet As EmailReminderRepeatSettingsYearly)
        Me.m_repeatType = EmailReminderRepeatType.Yearly
        Me.m_repeatEndDate = repeatEndDateSet
        Me.m_repeatSettingsYearly = repeatSettingsYearlySet
    End Sub

#End Region

End Class
