Namespace WelleRex
''' <summary>
''' Archiving outcome for one email. COAArchiveResults matches it to the email data by EmailId and
''' copies its values over.
''' </summary>
Public Class COAArchiveResult
    ''' <summary>
    ''' Each setter below stores its value unchecked, so assigning Nothing here replaces the "" that
    ''' New put in and brings back the null case those defaults avoid.
    ''' </summary>
    Private m_emailId As String
    Public Property EmailId() As String
        Get
            Return m_emailId
        End Get
        Set(ByVal value As String)
            m_emailId = value
        End Set
    End Property

    ''' <summary>
    ''' A 64-bit number whose range and meaning this class does not enforce; a freshly built result
    ''' holds 0 until a caller sets it.
    ''' </summary>
    Private m_archiveResult As Int64
    Public Property ArchiveResult() As Int64
        Get
            Return m_archiveResult
        End Get
        Set(ByVal value As Int64)
            m_archiveResult = value
        End Set
    End Property

    Private m_orderNoRep As String
    Public Property OrderNoRep() As String
        Get
            Return m_orderNoRep
        End Get
        Set(ByVal value As String)
            m_orderNoRep = value
        End Set
    End Property

    Private m_orderOfferType As String
    Public Property OrderOfferType() As String
        Get
            Return m_orderOfferType
        End Get
        Set(ByVal value As String)
            m_orderOfferType = value
        End Set
    End Property

    ''' <summary>
    ''' Serial number and year are kept as separate numbers beside the text fields OrderNoRep and
    ''' OrderOfferType, and nothing here keeps the four consistent with one another.
    ''' </summary>
    Private m_orderSerialNo As Int64
    Public Property OrderSerialNo() As Int64
        Get
            Return m_orderSerialNo
        End Get
        Set(ByVal value As Int64)
            m_orderSerialNo = value
        End Set
    End Property

    Private m_orderYear As Int64
    Public Property OrderYear() As Int64
        Get
            Return m_orderYear
        End Get
        Set(ByVal value As Int64)
            m_orderYear = value
        End Set
    End Property

    ''' <summary>
    ''' Customer and supplier each get a numeric key plus a name, and the two pairs are stored
    ''' independently, so either, both or neither may be filled or left at their 0 and "" defaults.
    ''' </summary>
    Private m_customerCode As Int64
    Public Property CustomerCode() As Int64
        Get
            Return m_customerCode
        End Get
        Set(ByVal value As Int64)
            m_customerCode = value
        End Set
    End Property

    Private m_customerName As String
    Public Property CustomerName() As String
        Get
            Return m_customerName
        End Get
        Set(ByVal value As String)
            m_customerName = value
        End Set
    End Property

    Private m_supplierSerialNo As Int64
    Public Property SupplierSerialNo() As Int64
        Get
            Return m_supplierSerialNo
        End Get
        Set(ByVal value As Int64)
            m_supplierSerialNo = value
        End Set
    End Property

    Private m_supplierName As String
    Public Property SupplierName() As String
        Get
            Return m_supplierName
        End Get
        Set(ByVal value As String)
            m_supplierName = value
        End Set
    End Property

    Private m_cusSupType As String
    Public Property CusSupType() As String
        Get
            Return m_cusSupType
        End Get
        Set(ByVal value As String)
            m_cusSupType = value
        End Set
    End Property

    ''' <summary>
    ''' This flag and the UserTask object are independent: the object exists whatever the flag
    ''' holds, so the presence of a task object says nothing and only this flag records the caller's
    ''' setting.
    ''' </summary>
    Private m_createUserTask As Boolean
    Public Property CreateUserTask() As Boolean
        Get
            Return m_createUserTask
        End Get
        Set(ByVal value As Boolean)
            m_createUserTask = value
        End Set
    End Property

    Private m_userTask As COAUserTask
    ''' <summary>
    ''' Read-only: the constructor always creates the instance, so callers change its contents and
    ''' cannot replace it.
    ''' </summary>
    Public ReadOnly Property UserTask() As COAUserTask
        Get
            ' Every call returns the same instance created in New, so changes made through one
            ' reference are seen by every other holder of this result.
            Return m_userTask
        End Get
    End Property

    ''' <summary>
    ''' Text fields start as "" rather than Nothing and numbers as 0, so a result that is only
    ''' partly filled can still be compared and copied.
    ''' </summary>
    Public Sub New()
        m_emailId = ""
        m_archiveResult = 0
        m_orderNoRep = ""
        m_orderOfferType = ""
        m_orderSerialNo = 0
        m_orderYear = 0
        m_customerCode = 0
        m_customerName = ""
        m_supplierSerialNo = 0
        m_supplierName = ""
        m_cusSupType = ""
        m_createUserTask = False
        ' Created here because there is no setter; without this line UserTask would return Nothing
        ' for the whole life of the object.
        m_userTask = New COAUserTask
    End Sub

End Class
End Namespace
