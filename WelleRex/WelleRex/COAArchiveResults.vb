' Collects archive results for several emails and copies the one whose ID matches an email's
' archive ID onto that email's archiving data. Callers add results with AddArchiveResult, then
' call SetResultValuesToEmailData once for each COAEmailDataForArchiving. The flag properties are
' set by callers, and UseUserTaskOfFirstEmail decides whether the user task is copied as well.
Namespace WelleRex
Public Class COAArchiveResults

    Private m_breakAll As Boolean
    Public Property BreakAll() As Boolean
        Get
            Return m_breakAll
        End Get
        Set(ByVal value As Boolean)
            m_breakAll = value
        End Set
    End Property

    Private m_useDataOfFirstEmail As Boolean
    Public Property UseDataOfFirstEmail() As Boolean
        Get
            Return m_useDataOfFirstEmail
        End Get
        Set(ByVal value As Boolean)
            m_useDataOfFirstEmail = value
        End Set
    End Property

    Private m_useUserTaskOfFirstEmail As Boolean
    Public Property UseUserTaskOfFirstEmail() As Boolean
        Get
            Return m_useUserTaskOfFirstEmail
        End Get
        Set(ByVal value As Boolean)
            m_useUserTaskOfFirstEmail = value
        End Set
    End Property

    ''' <summary>
    ''' Results are kept in the order they were added, and duplicate EmailIds are allowed. Only the
    ''' first match is ever used.
    ''' </summary>
    Private m_mailArchiveResults As List(Of COAArchiveResult)

    ''' <summary>
    ''' A new instance has all flags false and an empty list, so SetResultValuesToEmailData leaves
    ''' the email data unchanged until results are added.
    ''' </summary>
    Public Sub New()
        m_breakAll = False
        m_useDataOfFirstEmail = False
        m_useUserTaskOfFirstEmail = False
        m_mailArchiveResults = New List(Of COAArchiveResult)
    End Sub

    Public Sub AddArchiveResult(ByVal ar As COAArchiveResult)
        m_mailArchiveResults.Add(ar)
    End Sub

    Public Sub SetResultValuesToEmailData(ByRef edfa As COAEmailDataForArchiving)
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAArchiveResults.SetResultValuesToEmailData Start", 506)
        For Each ar As COAArchiveResult In m_mailArchiveResults
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog(String.Format("COAArchiveResults.SetResultValuesToEmailData ID Result: {0} ID: Data: {1}", ar.EmailId, edfa.EmailIdArchive), 506)
            ' The IDs are compared ignoring case, so "AB12" matches "ab12".
            If ar.EmailId.Equals(edfa.EmailIdArchive, StringComparison.InvariantCultureIgnoreCase) Then
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAArchiveResults.SetResultValuesToEmailData ID Result: Daten gefunden", 506)
                edfa.ArchiveResult = ar.ArchiveResult
                edfa.OrderNoRep = ar.OrderNoRep
                edfa.OrderOfferType = ar.OrderOfferType
                edfa.OrderSerialNo = ar.OrderSerialNo
                edfa.OrderYear = ar.OrderYear
                edfa.CustomerCode = ar.CustomerCode
                edfa.CustomerName = ar.CustomerName
                edfa.SupplierSerialNo = ar.SupplierSerialNo
                edfa.SupplierName = ar.SupplierName
                edfa.CusSupType = ar.CusSupType
                edfa.CreateUserTask = ar.CreateUserTask
                ' UserTask is copied only when the flag is set and this email is the first one.
                ' Otherwise edfa keeps its own UserTask, while every other field above is
                ' overwritten.
                If m_useUserTaskOfFirstEmail And edfa.IsFirstEmail Then
                    edfa.UserTask = ar.UserTask
                End If
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAArchiveResults.SetResultValuesToEmailData ID Result: Ergebnisse gesetzt", 506)
                ' Returns after the first match, so later results with the same ID are ignored. If
                ' nothing matches, edfa is left untouched.
                Return
            End If
        Next
    End Sub


End Class
End Namespace
