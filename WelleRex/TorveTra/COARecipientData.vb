' Holds Sup and Cp contact fields for one recipient, plus a subject and a collection of customer
' data, and derives salutation and address strings from them. CheckAndSetData must run after the
' settable fields are filled, because Email, EmailShow and Salutation are read-only and only that
' method writes them.
Namespace TorveTra
Public Class COARecipientData

    Private _SupName As String = ""
    Private _SupSalutation As String = ""
    Private _SupEmail As String = ""
    Private _CpDescription As String = ""
    Private _CpName As String = ""
    Private _CpSalutation As String = ""
    Private _CpEmail As String = ""
    Private _Email As String = ""
    Private _EmailShow As String = ""
    Private _Salutation As String = ""
    ''' <summary>
    ''' Starts as an empty Collection, so CustomerData is not Nothing unless a caller assigns it.
    ''' </summary>
    Private m_CustomerData As New Collection
    Private m_Subject As String = ""

#Region "Properties"
    Public Property SupName() As String
        Get
            Return Me._SupName
        End Get
        Set(ByVal Value As String)
            Me._SupName = Value
        End Set
    End Property

    Public Property SupSalutation() As String
        Get
            Return Me._SupSalutation
        End Get
        Set(ByVal Value As String)
            Me._SupSalutation = Value
        End Set
    End Property

    Public Property SupEmail() As String
        Get
            Return Me._SupEmail
        End Get
        Set(ByVal Value As String)
            Me._SupEmail = Value
        End Set
    End Property

    Public Property CpDescription() As String
        Get
            Return Me._CpDescription
        End Get
        Set(ByVal Value As String)
            Me._CpDescription = Value
        End Set
    End Property

    Public Property CpName() As String
        Get
            Return Me._CpName
        End Get
        Set(ByVal Value As String)
            Me._CpName = Value
        End Set
    End Property

    Public Property CpSalutation() As String
        Get
            Return Me._CpSalutation
        End Get
        Set(ByVal Value As String)
            Me._CpSalutation = Value
        End Set
    End Property

    Public Property CpEmail() As String
        Get
            Return Me._CpEmail
        End Get
        Set(ByVal Value As String)
            Me._CpEmail = Value
        End Set
    End Property

    Public ReadOnly Property Email() As String
        Get
            Return Me._Email
        End Get
    End Property

    Public ReadOnly Property EmailShow() As String
        Get
            Return Me._EmailShow
        End Get
    End Property

    Public ReadOnly Property Salutation() As String
        Get
            Return Me._Salutation
        End Get
    End Property

    Public Property CustomerData() As Collection
        Get
            Return m_CustomerData
        End Get
        Set(ByVal Value As Collection)
            m_CustomerData = Value
        End Set
    End Property

    Public Property Subject() As String
        Get
            Return m_Subject
        End Get
        Set(ByVal Value As String)
            m_Subject = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns True only when a Cp or Sup e-mail address is present, and Cp values always win over
    ''' Sup values. Example: CpName empty, SupName "Shop" and CpEmail "x@y" give Email "Shop
    ''' &lt;x@y&gt;" and EmailShow "x@y". With no address the result is False, Email holds just the
    ''' name, and EmailShow keeps its previous value.
    ''' </summary>
    Public Function CheckAndSetData() As Boolean
        Dim bSucess As Boolean = False

        If Len(Me._CpSalutation) > 0 Then
            Me._Salutation = Me._CpSalutation
        Else
            Me._Salutation = Me._SupSalutation
        End If
        ' A trailing comma is added and a doubled one collapsed, so "Hello " and "Hello," both
        ' become "Hello,". With both salutations empty the result is ",".
        Me._Salutation = Trim(Me._Salutation) & ","
        Me._Salutation = Replace(Me._Salutation, ",,", ",")

        If Len(Me._CpName) > 0 Then
            Me._Email = Me._CpName
        ElseIf Len(Me._SupName) > 0 Then
            Me._Email = Me._SupName
        Else
            ' When neither name is set, the display name falls back to the resource text
            ' ui.email.recipient.
            Me._Email = CStr(DRARODORGlobalsHelper.DRARODOR.GetResourceString("ui.email.recipient"))
        End If
        If Len(Me._CpEmail) > 0 Then
            Me._Email = Me._Email & " <" & Me._CpEmail & ">"
            Me._EmailShow = Me._CpEmail
            bSucess = True
        ElseIf Len(Me._SupEmail) > 0 Then
            Me._Email = Me._Email & " <" & Me._SupEmail & ">"
            Me._EmailShow = Me._SupEmail
            bSucess = True
        End If

        Return bSucess
    End Function

End Class
End Namespace
