''' <summary>
''' Holds the stored state of one reminder in the shape XmlSerializer reads and writes: addresses,
''' attached file data, first, next and done reminder dates, repeat settings, and creation and
''' update times. The enum and both timestamps are serialized through the companions
''' ReminderTypeInt, DateCreatedStr and ReminderDateStr, and a date string that fails TryParse
''' leaves the default Date.MinValue. LastDoneReminderDate returns the latest ReminderDate in
''' DoneReminderDates, or Date.MinValue when that list is empty or Nothing. Both filled constructors
''' set NextReminderDate equal to FirstReminderDate, start an empty done list and give created and
''' updated the same Date.Now. The second constructor forces type Reminder and takes repeat
''' settings.
''' </summary>
Public Class EmailReminderSettings

#Region "Properties"

    Private m_reminderType As VelteRix.EmailReminderType = EmailReminderType.Reminder
    <System.Xml.Serialization.XmlIgnore()> Public Property ReminderType() As VelteRix.EmailReminderType
        Get
            Return Me.m_reminderType
        End Get
        Set(ByVal value As VelteRix.EmailReminderType)
            Me.m_reminderType = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("ReminderType")> Public Property ReminderTypeInt() As Integer
        Get
            Return Me.m_reminderType
        End Get
        Set(ByVal value As Integer)
            Me.m_reminderType = DirectCast(value, VelteRix.EmailReminderType)
        End Set
    End Property

    Private m_senderEmailAddress As String
    <System.Xml.Serialization.XmlElement("SenderAddress")> Public Property SenderEmailAddress() As String
        Get
            Return Me.m_senderEmailAddress
        End Get
        Set(ByVal Value As String)
            Me.m_senderEmailAddress = Value
        End Set
    End Property

    Private m_recipientEmailAddress As String
    <System.Xml.Serialization.XmlElement("RecipientAddress")> Public Property RecipientEmailAddress() As String
        Get
            Return Me.m_recipientEmailAddress
        End Get
        Set(ByVal Value As String)
            Me.m_recipientEmailAddress = Value
        End Set
    End Property

    Private m_filePathEmailMsg As String
    <System.Xml.Serialization.XmlElement("EmailFilePath")> Public Property FilePathEmailMsg() As String
        Get
            Return Me.m_filePathEmailMsg
        End Get
        Set(ByVal Value As String)
            Me.m_filePathEmailMsg = Value
        End Set
    End Property
    Private m_directoryName As String
    <System.Xml.Serialization.XmlElement("DirectoryName")> Public Property DirectoryName() As String
        Get
            Return Me.m_directoryName
        End Get
        Set(ByVal Value As String)
            Me.m_directoryName = Value
        End Set
    End Property

    Private m_mainFileData As EmailReminderFileData
    <System.Xml.Serialization.XmlElement("MainFileData")> Public Property MainFileData() As EmailReminderFileData
        Get
            Return Me.m_mainFileData
        End Get
        Set(ByVal value As EmailReminderFileData)
            Me.m_mainFileData = value
        End Set
    End Property

    Private m_additionalFiles As List(Of EmailReminderFileData) = New List(Of EmailReminderFileData)
    <System.Xml.Serialization.XmlArray("AdditionalFiles")> _
    <System.Xml.Serialization.XmlArrayItem("AdditionalFileData")> _
    Public Property AdditionalFiles() As List(Of EmailReminderFileData)
        Get
            Return Me.m_additionalFiles
        End Get
        Set(ByVal value As List(Of EmailReminderFileData))
            Me.m_additionalFiles = value
        End Set
    End Property

    Private m_emailSubject As String
    <System.Xml.Serialization.XmlElement("EmailSubject")> Public Property EmailSubject() As String
        Get
            Return Me.m_emailSubject
        End Get
        Set(ByVal Value As String)
            Me.m_emailSubject = Value
        End Set
    End Property

    Private m_firstReminderDate As EmailReminderDate
    <System.Xml.Serialization.XmlElement("FirstReminderDate")> Public Property FirstReminderDate() As EmailReminderDate
        Get
            Return Me.m_firstReminderDate
        End Get
        Set(ByVal value As EmailReminderDate)
            Me.m_firstReminderDate = value
        End Set
    End Property

    Private m_nextReminderDate As EmailReminderDate
    <System.Xml.Serialization.XmlElement("NextReminderDate")> Public Property NextReminderDate() As EmailReminderDate
        Get
            Return Me.m_nextReminderDate
        End Get
        Set(ByVal value As EmailReminderDate)
            Me.m_nextReminderDate = value
        End Set
    End Property

    Private m_doneReminderDates As List(Of EmailReminderDate) = New List(Of EmailReminderDate)
    <System.Xml.Serialization.XmlArray("DoneReminderDates")> _
    <System.Xml.Serialization.XmlArrayItem("DoneReminderDate")> _
    Public Property DoneReminderDates() As List(Of EmailReminderDate)
        Get
            Return Me.m_doneReminderDates
        End Get
        Set(ByVal value As List(Of EmailReminderDate))
            Me.m_doneReminderDates = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore> Public ReadOnly Property LastDoneReminderDate() As Date
        Get
            Dim doneDate As Date = Date.MinValue
            If Me.m_doneReminderDates IsNot Nothing AndAlso Me.m_doneReminderDates.Count > 0 Then
                For Each itemDate As EmailReminderDate In Me.m_doneReminderDates
                    If itemDate.ReminderDate > doneDate Then doneDate = itemDate.ReminderDate
                Next
            End If
            Return doneDate
        End Get
    End Property

    Private m_reminderRepeatSettings As EmailReminderRepeatSettings
    <System.Xml.Serialization.XmlElement("ReminderRepeatSettings")> Public Property ReminderRepeatSettings() As EmailReminderRepeatSettings
        Get
            Return Me.m_reminderRepeatSettings
        End Get
        Set(ByVal Value As EmailReminderRepeatSettings)
            Me.m_reminderRepeatSettings = Value
        End Set
    End Property

    Private m_remarks As String
    <System.Xml.Serialization.XmlElement("Remarks")> Public Property Remarks() As String
        Get
            Return Me.m_remarks
        End Get
        Set(ByVal Value As String)
            Me.m_remarks = Value
        End Set
    End Property

    Private m_dateCreated As Date = Date.MinValue
    <System.Xml.Serialization.XmlIgnore> Public Property DateCreated() As Date
        Get
            Return Me.m_dateCreated
        End Get
        Set(ByVal Value As Date)
            Me.m_dateCreated = Value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("DateCreated")> _
    Public Property DateCreatedStr() As String
        Get
            Return Me.m_dateCreated.ToString
        End Get
        Set(ByVal Value As String)
            Dim reminderDate As Date
            If Date.TryParse(Value, reminderDate) Then
                Me.m_dateCreated = reminderDate
            End If
        End Set
    End Property

    Private m_dateUpdated As Date = Date.MinValue
    <System.Xml.Serialization.XmlIgnore> Public Property DateUpdated() As Date
        Get
            Return Me.m_dateUpdated
        End Get
        Set(ByVal Value As Date)
            Me.m_dateUpdated = Value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("DateUpdated")> Public Property ReminderDateStr() As String
        Get
            Return Me.m_dateUpdated.ToString
        End Get
        Set(ByVal Value As String)
            Dim reminderDate As Date
            If Date.TryParse(Value, reminderDate) Then
                Me.m_dateUpdated = reminderDate
            End If
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal reminderTypeSet As EmailReminderType, ByVal senderEmailAddressSet As String, ByVal recipientEmailAddressSet As String, ByVal firstReminderDateSet As Date, ByVal remarksSet As String)
        Me.m_reminderType = reminderTypeSet
        Me.m_senderEmailAddress = senderEmailAddressSet
        Me.m_recipientEmailAddress = recipientEmailAddressSet
        Me.m_firstReminderDate = New EmailReminderDate(firstReminderDateSet)
        Me.m_nextReminderDate = New EmailReminderDate(firstReminderDateSet)
        Me.m_doneReminderDates = New List(Of EmailReminderDate)
        Me.m_reminderRepeatSettings = Nothing
        Me.m_remarks = remarksSet
        Me.m_dateCreated = Date.Now
        Me.m_dateUpdated = Me.m_dateCreated
    End Sub

    Public Sub New(ByVal senderEmailAddressSet As String, ByVal recipientEmailAddressSet As String, ByVal firstReminderDateSet As Date, _
                   ByVal reminderRepeatSettingsSet As EmailReminderRepeatSettings, ByVal remarksSet As String)
        Me.m_reminderType = EmailReminderType.Reminder
        Me.m_senderEmailAddress = senderEmailAddressSet
        Me.m_recipientEmailAddress = recipientEmailAddressSet
        Me.m_firstReminderDate = New EmailReminderDate(firstReminderDateSet)
        Me.m_nextReminderDate = New EmailReminderDate(firstReminderDateSet)
        Me.m_doneReminderDates = New List(Of EmailReminderDate)
        Me.m_reminderRepeatSettings = reminderRepeatSettingsSet
        Me.m_remarks = remarksSet
        Me.m_dateCreated = Date.Now
        Me.m_dateUpdated = Me.m_dateCreated
    End Sub

#End Region

End Class
