Namespace WelleRex
''' <summary>
''' Places one user on a line of a named group within a scope. Id and LineNo stay 0 until set.
''' </summary>
Public Class ProjectManagementGroupUser

#Region "Constructors / Destructors"
    ''' <summary>
    ''' Date.Now is read twice, so ChangeDate and CreationDate can differ by a few ticks.
    ''' </summary>
    Public Sub New()
        ' Assigning 0 matches the Integer default, so a new instance reports scope 0 until a
        ' caller sets one.
        ScopeId = 0
        ' Both timestamps use local time from Date.Now, and no setter in this class updates
        ' ChangeDate later, so callers must set it themselves when they edit a record.
        ChangeDate = Date.Now
        CreationDate = Date.Now
    End Sub
#End Region

#Region "Public Properties"
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    Private _Id As Integer
    Public Property ScopeId() As Integer
        Get
            Return _ScopeId
        End Get
        Set(value As Integer)
            _ScopeId = value
        End Set
    End Property

    Private _ScopeId As Integer
    ''' <summary>
    ''' GroupName starts as Nothing because the constructor never assigns it, so callers comparing
    ''' group names must allow for Nothing.
    ''' </summary>
    Public Property GroupName() As String
        Get
            Return _GroupName
        End Get
        Set(value As String)
            _GroupName = value
        End Set
    End Property

    Private _GroupName As String
    ''' <summary>
    ''' Any integer is accepted, and nothing here checks that a line number is unique within its
    ''' group.
    ''' </summary>
    Public Property LineNo() As Integer
        Get
            Return _LineNo
        End Get
        Set(value As Integer)
            _LineNo = value
        End Set
    End Property

    Private _LineNo As Integer
    Public Property User() As String
        Get
            Return _User
        End Get
        Set(value As String)
            _User = value
        End Set
    End Property

    Private _User As String
    ''' <summary>
    ''' ChangedBy starts as Nothing, unlike the two dates, which are filled on construction.
    ''' </summary>
    Public Property ChangedBy() As String
        Get
            Return _ChangedBy
        End Get
        Set(value As String)
            _ChangedBy = value
        End Set
    End Property

    Private _ChangedBy As String
    ''' <summary>
    ''' Setting ChangeDate leaves CreationDate untouched, and nothing checks that the change comes
    ''' after the creation.
    ''' </summary>
    Public Property ChangeDate() As Date
        Get
            Return _ChangeDate
        End Get
        Set(value As Date)
            _ChangeDate = value
        End Set
    End Property

    Private _ChangeDate As Date
    ''' <summary>
    ''' CreationDate is writable, so a caller loading a stored record can replace the constructor's
    ''' timestamp with the real one.
    ''' </summary>
    Public Property CreationDate() As Date
        Get
            Return _CreationDate
        End Get
        Set(value As Date)
            _CreationDate = value
        End Set
    End Property

    Private _CreationDate As Date

#End Region
End Class
End Namespace
