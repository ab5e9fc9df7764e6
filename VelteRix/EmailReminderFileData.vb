''' <summary>
''' Describes one file attached to a reminder: a file type and, for the Email type, an
''' EmailReminderFileDataEmail holding its details. XmlSerializer skips the enum property and writes
''' the type as the integer element FileType through FileTypeInt, which casts the number back on
''' read. ToString returns the email subject only when the type is Email and email data is present,
''' and otherwise an empty string. The parameterless constructor serves deserialization and leaves
''' the type Email and the email data Nothing.
''' </summary>
Public Class EmailReminderFileData

#Region "Properties"

    Private m_fileType As EmailReminderFileType = EmailReminderFileType.Email
    <System.Xml.Serialization.XmlIgnore()> Public Property FileType() As EmailReminderFileType
        Get
            Return Me.m_fileType
        End Get
        Set(ByVal value As EmailReminderFileType)
            Me.m_fileType = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("FileType")> Public Property FileTypeInt() As Integer
        Get
            Return Me.m_fileType
        End Get
        Set(ByVal value As Integer)
            Me.m_fileType = DirectCast(value, EmailReminderFileType)
        End Set
    End Property

    Private m_fileDataEmail As EmailReminderFileDataEmail = Nothing
    <System.Xml.Serialization.XmlElement("FileDataEmail")> _
    Public Property FileDataEmail() As EmailReminderFileDataEmail
        Get
            Return Me.m_fileDataEmail
        End Get
        Set(ByVal Value As EmailReminderFileDataEmail)
            Me.m_fileDataEmail = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        If Me.m_fileType = EmailReminderFileType.Email AndAlso Me.m_fileDataEmail IsNot Nothing Then
            Return Me.m_fileDataEmail.Subject
        End If
        Return ""
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal fileTypeSet As EmailReminderFileType, ByVal fileDataEmailSet As EmailReminderFileDataEmail)
        Me.m_fileType = fileTypeSet
        Me.m_fileDataEmail = fileDataEmailSet
    End Sub

#End Region

End Class
