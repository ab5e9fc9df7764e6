Namespace WelleRex
''' <summary>
''' Connection settings for the project board. All strings start empty and the user list starts as
''' Nothing.
''' </summary>
Public Class ProjectManagementSettings

#Region "Properties"

    ''' <summary>
    ''' Nothing in this class ties the flag to the other settings, so it can be True while the Url
    ''' or credentials are still empty.
    ''' </summary>
    Public Property ProjectManagamentAvailable() As Boolean
        Get
            Return _ProjectManagamentAvailable
        End Get
        Set(value As Boolean)
            _ProjectManagamentAvailable = value
        End Set
    End Property

    ''' <summary>
    ''' The Url is stored exactly as given, with no format check or trailing-slash handling.
    ''' </summary>
    Public Property ProjectManagamentUrl() As String
        Get
            Return _ProjectManagamentUrl
        End Get
        Set(value As String)
            _ProjectManagamentUrl = value
        End Set
    End Property

    Public Property ProjectManagamentUser() As String
        Get
            Return _ProjectManagamentUser
        End Get
        Set(value As String)
            _ProjectManagamentUser = value
        End Set
    End Property

    ''' <summary>
    ''' Every string setter accepts Nothing, so the empty-string defaults from the constructor only
    ''' hold until a caller assigns Nothing.
    ''' </summary>
    Public Property ProjectManagamentPassword() As String
        Get
            Return _ProjectManagamentPassword
        End Get
        Set(value As String)
            _ProjectManagamentPassword = value
        End Set
    End Property

    Public Property ProjectManagamentUserCode() As String
        Get
            Return _ProjectManagamentUserCode
        End Get
        Set(value As String)
            _ProjectManagamentUserCode = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as Nothing, and its Users list may also be Nothing, so both need checking before use.
    ''' </summary>
    Public Property PmDrarodorUsers() As ProjectManagementDrarodorUsers
        Get
            Return _PmDrarodorUsers
        End Get
        Set(value As ProjectManagementDrarodorUsers)
            ' Assignment keeps a reference to the object that is passed in, so later changes made
            ' through another reference to it show up here.
            _PmDrarodorUsers = value
        End Set
    End Property

#End Region

#Region "Members"
    Private _ProjectManagamentAvailable As Boolean
    Private _ProjectManagamentUrl As String
    Private _ProjectManagamentUser As String
    Private _ProjectManagamentPassword As String
    Private _ProjectManagamentUserCode As String
    Private _PmDrarodorUsers As ProjectManagementDrarodorUsers
#End Region

#Region "Constructors"
    ''' <summary>
    ''' The constructor assigns through the properties, which have no side effects, so the result is
    ''' the same as setting the fields directly.
    ''' </summary>
    Public Sub New()
        ProjectManagamentAvailable = False
        ProjectManagamentUrl = ""
        ProjectManagamentUser = ""
        ProjectManagamentPassword = ""
        ProjectManagamentUserCode = ""
        ' Nothing is also the field's default, so this line only makes the starting state
        ' explicit.
        PmDrarodorUsers = Nothing
    End Sub
#End Region

End Class
End Namespace
