' Pairs one reminder's settings with a file path, sender initials and a color id. The constructor
' supplies every value, and only the path cannot be changed afterwards.
Imports DRARODOR.UI.Globals
Imports DRARODOR.UI.WindowsFormsElements
Imports DRARODOR.UI.DevEx.WindowsFormsElements

Public Class EmailReminder

#Region "Properties"

    ''' <summary>
    ''' Only the constructor sets this, because FilePath has no setter.
    ''' </summary>
    Private m_filePath As String
    Public ReadOnly Property FilePath() As String
        Get
            Return Me.m_filePath
        End Get
    End Property

    Private m_settings As EmailReminderSettings
    Public Property Settings() As EmailReminderSettings
        Get
            Return Me.m_settings
        End Get
        Set(ByVal Value As EmailReminderSettings)
            Me.m_settings = Value
        End Set
    End Property

    Private m_senderInitials As String
    Public Property SenderInitials() As String
        Get
            Return Me.m_senderInitials
        End Get
        Set(ByVal Value As String)
            Me.m_senderInitials = Value
        End Set
    End Property

    Private m_colorId As Integer
    Public Property ColorId() As Integer
        Get
            Return Me.m_colorId
        End Get
        Set(ByVal Value As Integer)
            Me.m_colorId = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Stores each argument as given, without validation. settingsSet is kept as a reference, so
    ''' later changes to that object show through Settings.
    ''' </summary>
    Public Sub New(ByVal filePathSet As String, ByVal settingsSet As EmailReminderSettings, ByVal senderInitialsSet As String, ByVal colorIdSet As Integer)
        Me.m_filePath = filePathSet
        Me.m_settings = settingsSet
        Me.m_senderInitials = senderInitialsSet
        Me.m_colorId = colorIdSet
    End Sub

#End Region

End Class
