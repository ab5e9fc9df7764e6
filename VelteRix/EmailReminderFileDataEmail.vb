''' <summary>
''' Holds four strings for an email entry of a reminder: a subject, a message file name, an HTML
''' file name and the name of a directory of additional HTML files. XmlSerializer writes each one as
''' an element with the property's own name, and nothing here checks or derives a value.
''' EmailReminderFileData.ToString returns Subject for Email entries, so it is the text that object
''' reports. The parameterless constructor serves deserialization and leaves all four Nothing, while
''' the other constructor fills them in parameter order.
''' </summary>
Public Class EmailReminderFileDataEmail

#Region "Properties"

    Private m_subject As String
    <System.Xml.Serialization.XmlElement("Subject")> _
    Public Property Subject() As String
        Get
            Return Me.m_subject
        End Get
        Set(ByVal Value As String)
            Me.m_subject = Value
        End Set
    End Property

    Private m_fileNameMsg As String
    <System.Xml.Serialization.XmlElement("FileNameMsg")> _
    Public Property FileNameMsg() As String
        Get
            Return Me.m_fileNameMsg
        End Get
        Set(ByVal Value As String)
            Me.m_fileNameMsg = Value
        End Set
    End Property

    Private m_fileNameHtml As String
    <System.Xml.Serialization.XmlElement("FileNameHtml")> _
    Public Property FileNameHtml() As String
        Get
            Return Me.m_fileNameHtml
        End Get
        Set(ByVal Value As String)
            Me.m_fileNameHtml = Value
        End Set
    End Property

    Private m_directoryNameHtmlAdditionalFiles As String
    <System.Xml.Serialization.XmlElement("DirectoryNameHtmlAdditionalFiles")> _
    Public Property DirectoryNameHtmlAdditionalFiles() As String
        Get
            Return Me.m_directoryNameHtmlAdditionalFiles
        End Get
        Set(ByVal Value As String)
            Me.m_directoryNameHtmlAdditionalFiles = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal subjectSet As String, ByVal fileNameMsgSet As String, ByVal fileNameHtmlSet As String, ByVal directoryNameHtmlAdditionalFilesSet As String)
        Me.m_subject = subjectSet
        Me.m_fileNameMsg = fileNameMsgSet
        Me.m_fileNameHtml = fileNameHtmlSet
        Me.m_directoryNameHtmlAdditionalFiles = directoryNameHtmlAdditionalFilesSet
    End Sub

#End Region

End Class
