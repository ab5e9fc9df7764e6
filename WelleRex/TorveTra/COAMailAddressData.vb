' Holds one e-mail party's display name and address, filled from one of four Outlook objects, and
' writes the pair as XML child elements. Each Read method sets AddressSearchResult to a negative
' step marker before every Outlook call. It sets a positive value only once a non-blank address is
' found, so after a failure the number records how far the method got. COAMailArchiver writes the
' sender held here into its data file through WriteAsElementsToXmlWriter, and writes each
' recipient from its recipients collection the same way.
Namespace TorveTra
Public Class COAMailAddressData

    ''' <summary>
    ''' MAPI property schema name passed to PropertyAccessor.GetProperty in ReadFromAddressEntry and
    ''' ReadFromRecipient. TryCast turns a non-string result into Nothing, which the blank check
    ''' then treats as no address.
    ''' </summary>
    Private PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"

    Private m_Address As String = ""
    Private m_Name As String = ""
    ''' <summary>
    ''' Stays 0 as long as no Read method has run on this instance.
    ''' </summary>
    Private m_AddressSearchResult As Int64 = 0


#Region "Properties"


    Public Property Address() As String
        Get
            Return m_Address
        End Get
        Set(ByVal value As String)
            m_Address = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = Value
        End Set
    End Property

    Public Property AddressSearchResult() As Int64
        Get
            Return m_AddressSearchResult
        End Get
        Set(ByVal value As Int64)
            m_AddressSearchResult = Value
        End Set
    End Property

#End Region

#Region "Read Data"

    ''' <summary>
    ''' Tries the property-accessor address first and falls back to AddressEntry.Address when that
    ''' read throws or yields a blank address. Example: if GetProperty throws, the first Catch logs
    ''' it and bAddress stays False. The second block then ends with 21 for a non-blank ae.Address
    ''' or -29 for a blank one.
    ''' </summary>
    Public Sub ReadFromAddressEntry(ByVal ae As Microsoft.Office.Interop.Outlook.AddressEntry)
        Dim bAddress As Boolean = False

        DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromAddressEntry Start", 32101)
        m_AddressSearchResult = -20

        Try
            m_Address = TryCast(ae.PropertyAccessor.GetProperty(PR_SMTP_ADDRESS), String)
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromAddressEntry Adresse: " & m_Address, 32102)
            m_AddressSearchResult = -21
            m_Name = ae.Name
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromAddressEntry Name: " & m_Name, 32103)
            m_AddressSearchResult = -22
            If Not String.IsNullOrWhiteSpace(m_Address) Then
                bAddress = True
                m_AddressSearchResult = 20
                ' Exit Try jumps past End Try with bAddress True, so the fallback block below is
                ' skipped and the result stays 20.
                Exit Try
            Else
                m_AddressSearchResult = -23
            End If
        Catch ex As Exception
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromAddressEntry Fehler: " & ex.Message(), 1001)
        End Try

        ' Reached after an exception or a blank address. An exception after the address was
        ' already read, for example from ae.Name, also lands here, and the fallback then
        ' overwrites m_Address.
        If Not bAddress Then
            Try
                m_AddressSearchResult = -26
                m_Address = ae.Address
                DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromAddressEntry Adresse: " & m_Address, 32104)
                m_AddressSearchResult = -27
                m_Name = ae.Name
                DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromAddressEntry Name: " & m_Name, 32105)
                m_AddressSearchResult = -28
                If Not String.IsNullOrWhiteSpace(m_Address) Then
                    bAddress = True
                    m_AddressSearchResult = 21
                    Exit Try
                Else
                    m_AddressSearchResult = -29
                End If
            Catch ex As Exception
                DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromAddressEntry Fehler: " & ex.Message(), 1002)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Single-source read with no fallback. On an exception the field keeps the marker of the step
    ''' that failed, for example -12 when eu.Name throws after the address was read.
    ''' </summary>
    Public Sub ReadFromExchangeUser(ByVal eu As Microsoft.Office.Interop.Outlook.ExchangeUser)
        Try
            m_AddressSearchResult = -11
            m_Address = eu.PrimarySmtpAddress
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromExchangeUser Adresse: " & m_Address, 32202)
            m_AddressSearchResult = -12
            m_Name = eu.Name
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromExchangeUser Name: " & m_Name, 32203)
            m_AddressSearchResult = -13
            If Not String.IsNullOrWhiteSpace(m_Address) Then
                m_AddressSearchResult = 10
            Else
                m_AddressSearchResult = -10
            End If
        Catch ex As Exception
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromExchangeUser Fehler: " & ex.Message(), 32204)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the sender fields of the mail item; a blank SenderEmailAddress gives -30 while the
    ''' name is still stored.
    ''' </summary>
    Public Sub ReadFromMailItem(ByVal mi As Microsoft.Office.Interop.Outlook.MailItem)
        Try
            m_AddressSearchResult = -31
            m_Address = mi.SenderEmailAddress
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromMailItem Adresse: " & m_Address, 32302)
            m_AddressSearchResult = -32
            m_Name = mi.SenderName
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromMailItem Name: " & m_Name, 32303)
            m_AddressSearchResult = -33
            If Not String.IsNullOrWhiteSpace(m_Address) Then
                m_AddressSearchResult = 30
            Else
                m_AddressSearchResult = -30
            End If
        Catch ex As Exception
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromExchangeUser Fehler: " & ex.Message(), 32304)
        End Try
    End Sub

    ''' <summary>
    ''' Same property read as the first attempt in ReadFromAddressEntry, applied to a Recipient, but
    ''' with no fallback to another address source.
    ''' </summary>
    Public Sub ReadFromRecipient(ByVal er As Microsoft.Office.Interop.Outlook.Recipient)
        Try
            m_AddressSearchResult = -41
            m_Address = TryCast(er.PropertyAccessor.GetProperty(PR_SMTP_ADDRESS), String)
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromRecipient Adresse: " & m_Address, 32402)
            m_AddressSearchResult = -42
            m_Name = er.Name
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromRecipient Name: " & m_Name, 32403)
            m_AddressSearchResult = -43
            If Not String.IsNullOrWhiteSpace(m_Address) Then
                m_AddressSearchResult = 40
            Else
                m_AddressSearchResult = -40
            End If
        Catch ex As Exception
            DRARODORGlobalsHelper.DRARODOR.WriteLog("COAMailAddressData.ReadFromRecipient Fehler: " & ex.Message(), 1003)
        End Try

    End Sub

#End Region

#Region "Write Data"

    ''' <summary>
    ''' Writes name before address as sibling elements, so the caller must already have opened the
    ''' enclosing element and must close it afterwards. An instance never read writes both as empty
    ''' strings.
    ''' </summary>
    Public Sub WriteAsElementsToXmlWriter(ByRef Xtw As System.Xml.XmlTextWriter)
        Xtw.WriteElementString("name", m_Name)
        Xtw.WriteElementString("address", m_Address)
    End Sub

#End Region

End Class
End Namespace
