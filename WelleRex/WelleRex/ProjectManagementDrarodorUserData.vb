' Holds one user record exchanged as XML, with each text property mapped to a lower-case element
' such as user_code or usr_tel. The bitmap is marked XmlIgnore, so it never travels in the XML and
' has to be assigned separately. The constructor starts every string as "", so elements absent
' from the XML leave the field empty rather than Nothing.
Imports System.Drawing
Imports System.Xml.Serialization

Namespace WelleRex
Public Class ProjectManagementDrarodorUserData

#Region "Properties"

    <XmlElement("user_code")>
    Public Property UserCode() As String
        Get
            Return m_userCode
        End Get
        Set(ByVal Value As String)
            m_userCode = Value
        End Set
    End Property

    <XmlElement("user_name")>
    Public Property UserName() As String
        Get
            Return m_userName
        End Get
        Set(ByVal Value As String)
            m_userName = Value
        End Set
    End Property

    <XmlElement("email")>
    Public Property Email() As String
        Get
            Return m_email
        End Get
        Set(ByVal Value As String)
            m_email = Value
        End Set
    End Property

    <XmlElement("usr_name")>
    Public Property UsrName() As String
        Get
            Return m_usrName
        End Get
        Set(ByVal Value As String)
            m_usrName = Value
        End Set
    End Property

    <XmlElement("usr_tel")>
    Public Property UsrTel() As String
        Get
            Return m_usrTel
        End Get
        Set(ByVal Value As String)
            m_usrTel = Value
        End Set
    End Property

    ''' <summary>
    ''' Left out of XML serialization, so a deserialized instance always has Nothing here.
    ''' </summary>
    <XmlIgnore()>
    Public Property UserImage() As Bitmap
        Get
            Return m_userImage
        End Get
        Set(ByVal Value As Bitmap)
            m_userImage = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
        m_userCode = ""
        m_userName = ""
        m_email = ""
        m_usrName = ""
        m_usrTel = ""
        m_userImage = Nothing
    End Sub

#End Region

#Region "Members"
    Private m_userCode As String
    Private m_userName As String
    Private m_email As String
    Private m_usrName As String
    Private m_usrTel As String
    Private m_userImage As Bitmap
#End Region

#Region "Methods"

    ''' <summary>
    ''' Joins code and name with ", ". For example, code "U7" and name "Name" give "U7, Name", and a
    ''' new instance gives ", ".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}, {1}", Me.m_userCode, Me.m_userName)
    End Function

#End Region

End Class
End Namespace
