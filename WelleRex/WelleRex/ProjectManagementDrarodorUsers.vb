' Wraps a list of users, serialized as a users element that holds one user_data element per
' ProjectManagementDrarodorUserData.
Imports System.Drawing
Imports System.Xml.Serialization

Namespace WelleRex
Public Class ProjectManagementDrarodorUsers

#Region "Properties"

    <XmlArray("users")>
    <XmlArrayItem("user_data")>
    Public Property Users() As List(Of ProjectManagementDrarodorUserData)
        Get
            Return m_users
        End Get
        Set(ByVal Value As List(Of ProjectManagementDrarodorUserData))
            m_users = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The list starts as Nothing, so callers must create it before adding entries.
    ''' </summary>
    Public Sub New()
        m_users = Nothing
    End Sub

#End Region

#Region "Members"
    Private m_users As List(Of ProjectManagementDrarodorUserData)
#End Region

End Class
End Namespace
