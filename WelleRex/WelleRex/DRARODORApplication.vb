' Holds instance-level application state: local and server paths, permission flags, user and
' language data, the edition, and a list of active global numbers. The constructor puts every
' field into a known state with empty strings, False flags, an Unknown edition and an empty list,
' so readers see no Nothing unless a setter assigns it. CheckGlobalActive answers membership
' queries against that list.
Namespace WelleRex
''' <summary>
''' class to store instance depndent variables for DRARODOR Application
''' from server which are not stored in any repository
''' </summary>
Public Class DRARODORApplication
    ''' <summary>
    ''' Bare file names with no folder part; callers have to combine them with a directory.
    ''' </summary>
    Public Const ConstSettingsFileNameEmailAddrOwn As String = "DRARODORArchiv_EmailAddrOwn.ini"
    Public Const ConstSettingsFileNameEmailAddrNoAutoDetect As String = "DRARODORArchiv_EmailAddrNoAutoDetect.ini"

    Private _DrarodorLocalPath As String
    Private _DRARODORLocalDataPath As String
    Private _DRARODORLocalTempPath As String
    Private _DRARODORLocalResourcePath As String
    Private _DrarodorServerPath As String

    ''' <summary>
    ''' All permission flags start False, so each feature stays off until a caller sets it.
    ''' </summary>
    Private _InstallationComplete As Boolean
    Private _AddInAllowed As Boolean
    Private _InquiryAllowed As Boolean
    Private _NewsletterAllowed As Boolean
    Private _ArchiveAllowed As Boolean


    Private _LanguageId As String
    Private _LastCheckDate As Date
    Private _UserId As String
    Private _UserName As String
    ''' <summary>
    ''' Starts as DRARODORVersionEdition.Unknown until a caller assigns the real edition.
    ''' </summary>
    Private _Edition As DRARODORVersionEdition
    ''' <summary>
    ''' The getter hands out the live list, so a caller that adds or removes numbers changes what
    ''' CheckGlobalActive reports; the setter replaces the list object itself.
    ''' </summary>
    Private _ActiveGlobals As List(Of Integer)

    Public Property DrarodorLocalPath() As String
        Get
            Return _DrarodorLocalPath
        End Get
        Set(ByVal Value As String)
            _DrarodorLocalPath = Value
        End Set
    End Property

    Public Property DRARODORLocalDataPath() As String
        Get
            Return _DRARODORLocalDataPath
        End Get
        Set(ByVal Value As String)
            _DRARODORLocalDataPath = Value
        End Set
    End Property

    Public Property DRARODORLocalTempPath() As String
        Get
            Return _DRARODORLocalTempPath
        End Get
        Set(ByVal Value As String)
            _DRARODORLocalTempPath = Value
        End Set
    End Property

    Public Property DRARODORLocalResourcePath() As String
        Get
            Return _DRARODORLocalResourcePath
        End Get
        Set(ByVal Value As String)
            _DRARODORLocalResourcePath = Value
        End Set
    End Property

    Public Property DrarodorServerPath() As String
        Get
            Return _DrarodorServerPath
        End Get
        Set(ByVal Value As String)
            _DrarodorServerPath = Value
        End Set
    End Property

    Public Property InstallationComplete() As Boolean
        Get
            Return _InstallationComplete
        End Get
        Set(ByVal Value As Boolean)
            _InstallationComplete = Value
        End Set
    End Property

    Public Property AddInAllowed() As Boolean
        Get
            Return _AddInAllowed
        End Get
        Set(ByVal Value As Boolean)
            _AddInAllowed = Value
        End Set
    End Property


    Public Property InquiryAllowed() As Boolean
        Get
            Return _InquiryAllowed
        End Get
        Set(ByVal Value As Boolean)
            _InquiryAllowed = Value
        End Set
    End Property

    Public Property NewsletterAllowed() As Boolean
        Get
            Return _NewsletterAllowed
        End Get
        Set(ByVal Value As Boolean)
            _NewsletterAllowed = Value
        End Set
    End Property

    Public Property ArchiveAllowed() As Boolean
        Get
            Return _ArchiveAllowed
        End Get
        Set(ByVal Value As Boolean)
            _ArchiveAllowed = Value
        End Set
    End Property

    Public Property LanguageId() As String
        Get
            Return _LanguageId
        End Get
        Set(ByVal Value As String)
            _LanguageId = Value
        End Set
    End Property

    Public Property LastCheckDate() As Date
        Get
            Return _LastCheckDate
        End Get
        Set(ByVal Value As Date)
            _LastCheckDate = Value
        End Set
    End Property

    Public Property UserId() As String
        Get
            Return _UserId
        End Get
        Set(ByVal Value As String)
            _UserId = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal Value As String)
            _UserName = Value
        End Set
    End Property

    Public Property Edition() As DRARODORVersionEdition
        Get
            Return _Edition
        End Get
        Set(ByVal value As DRARODORVersionEdition)
            _Edition = value
        End Set
    End Property

    Public Property ActiveGlobals() As List(Of Integer)
        Get
            Return _ActiveGlobals
        End Get
        Set(ByVal value As List(Of Integer))
            _ActiveGlobals = value
        End Set
    End Property

    Public Sub New()
        _DrarodorLocalPath = ""
        _DRARODORLocalDataPath = ""
        _DRARODORLocalTempPath = ""
        _DRARODORLocalResourcePath = ""
        _DrarodorServerPath = ""
        _InstallationComplete = False
        _AddInAllowed = False
        _InquiryAllowed = False
        _NewsletterAllowed = False
        _ArchiveAllowed = False

        _LanguageId = ""
        ' A fixed past date instead of an empty value, so a recent check date compares as later.
        _LastCheckDate = DateSerial(1990, 1, 1)
        _UserId = ""
        _UserName = ""
        _Edition = DRARODORVersionEdition.Unknown
        ' Starts empty, so CheckGlobalActive returns False for every number until the list is
        ' filled or replaced.
        _ActiveGlobals = New List(Of Integer)
    End Sub

    ''' <summary>
    ''' Narrows globalNo with CInt, so a value outside the Integer range throws OverflowException.
    ''' The result is a Boolean boxed as Object, True when the number is in the list. If the list
    ''' was set to Nothing, the Contains call throws NullReferenceException.
    ''' </summary>
    Public Function CheckGlobalActive(ByVal globalNo As Long) As Object
        Return _ActiveGlobals.Contains(CInt(globalNo))
    End Function

End Class
End Namespace
