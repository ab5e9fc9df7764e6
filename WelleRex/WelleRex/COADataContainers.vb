' Holds the data for archiving one Outlook e-mail, together with a property holder for a user task
' and a text resource in six languages that can be written to and read from XML. An email record
' is built either around a live MailItem or around an Outlook entry id. ReadDataFromMailItem then
' fills the body, sender, recipients, subject, sent time, folder name and the non-embedded
' attachments, opening and closing the item by id when no MailItem was given. Callers later set
' the archive paths, the result and the order, customer and supplier data on the same object.
Namespace WelleRex
Public Class COAEmailDataForArchiving
    '################################################################
    Private m_mailItem As Microsoft.Office.Interop.Outlook.MailItem = Nothing
    ''' <summary>
    ''' Entry id of the mail in the Outlook store. Only the id-based constructor sets it, so it is
    ''' empty otherwise. When m_mailItem is Nothing, the Application overload of
    ''' ReadDataFromMailItem uses this id to fetch the item.
    ''' </summary>
    Private m_emailIdOutlook As String = ""
    Private m_emailIdArchive As String = ""
    ''' <summary>
    ''' This field and m_autoArchive are fixed by the constructors and exposed read-only. No method
    ''' of this class reads them.
    ''' </summary>
    Private m_isFirstEmail As Boolean = False
    Private m_autoArchive As Long = 0
    '#########################
    ' Und gefüllt aus mailItem
    Private m_emailBody As String = ""
    ''' <summary>
    ''' Starts as the constructor argument and is replaced from the mail only when
    ''' ReadDataFromMailItem runs with SetSender True.
    ''' </summary>
    Private m_sender As COAMailAddressData = Nothing
    ''' <summary>
    ''' Has no initializer, so Recipients returns Nothing until a read gets past the recipient step.
    ''' </summary>
    Private m_recipients As List(Of COAMailAddressData)
    Private m_subject As String = ""
    ''' <summary>
    ''' Starts as the time the object was created. A read overwrites it with the sent time, or with
    ''' the time of reading when the sent time is out of range.
    ''' </summary>
    Private m_mailDateTime As DateTime = DateTime.Now
    ''' <summary>
    ''' Holds only attachments that IsEmbedded rejects and that read successfully. The list is
    ''' created once and reused, which is why each read clears it first.
    ''' </summary>
    Private m_attachments As List(Of COAEmailAttachmentDataForArchiving) = New List(Of COAEmailAttachmentDataForArchiving)
    ''' <summary>
    ''' Total size of all attachments, embedded ones included, capped at Integer.MaxValue.
    ''' </summary>
    Private m_attachmentSize As Long = 0
    ''' <summary>
    ''' Stays empty unless a read runs with SetFolderName True and the active explorer's folder can
    ''' be read.
    ''' </summary>
    Private m_folderName As String = ""
    '###################################################
    Private m_filePathMsg As String = ""
    ''' <summary>
    ''' These path fields and m_archiveResult are never set inside this class. Callers store them
    ''' through the writable properties below.
    ''' </summary>
    Private m_filePathHtml As String = ""
    Private m_pathHtmlAdditionalData As String = ""
    Private m_filePathBody As String = ""
    Private m_filePathMsgLessAtt As String = ""
    Private m_filePathHtmlLessAtt As String = ""
    Private m_pathHtmlAdditionalDataLessAtt As String = ""
    Private m_archiveResult As Long = 0
    '#####################################
    ' Daten zu Kunde / Angebot / Lieferant
    Private m_orderNoRep As String = ""
    ''' <summary>
    ''' The order, customer and supplier fields are likewise filled only by callers. Until then the
    ''' numbers stay 0 and the strings stay empty.
    ''' </summary>
    Private m_orderOfferType As String = ""
    Private m_orderSerialNo As Long = 0
    Private m_orderYear As Long = 0
    Private m_customerCode As Long = 0
    Private m_customerName As String = ""
    Private m_supplierSerialNo As Long = 0
    Private m_supplierName As String = ""
    Private m_cusSupType As String = ""
    '##########################
    ' Usertask für das Angebot
    Private m_createUserTask As Boolean = False
    ''' <summary>
    ''' Each record owns its own COAUserTask from the start, so UserTask is Nothing only if a caller
    ''' assigns Nothing.
    ''' </summary>
    Private m_userTask As COAUserTask = New COAUserTask
    '#########################################################################################################################
    Public ReadOnly Property MailItem As Microsoft.Office.Interop.Outlook.MailItem
        Get
            ' Nothing for records built with the id-based constructor. In that case reading opens
            ' a temporary item and never stores it here.
            Return m_mailItem
        End Get
    End Property
    '####################################################################################################################
    Public ReadOnly Property EmailIdOutlook As String
        Get
            ' Empty for records built around a MailItem.
            Return m_emailIdOutlook
        End Get
    End Property
    '###############################################################################################################
    Public ReadOnly Property IsFirstEmail As Boolean
        Get
            Return m_isFirstEmail
        End Get
    End Property
    '############################################################################################################
    Public ReadOnly Property AutoArchive As Long
        Get
            Return m_autoArchive
        End Get
    End Property
    '??????????????????????????????????????????????????????????????????????????????????????????????????????????
    ' Properties für die Datenbank!!!!
    '################################################################################################################################
    Public ReadOnly Property EmailIdArchive As String
        Get
            ' Fixed at construction; no method of this class changes it.
            Return m_emailIdArchive
        End Get
    End Property
    '#####################################################################################################################
    Public ReadOnly Property EmailBody As String
        Get
            Return m_emailBody
        End Get
    End Property
    '##################################################################################################################
    Public ReadOnly Property Sender As COAMailAddressData
        Get
            ' Either the constructor value or, after a read with SetSender True, the address taken
            ' from the mail.
            Return m_sender
        End Get
    End Property
    '#####################################################################################################################
    Public ReadOnly Property Recipients As List(Of COAMailAddressData)
        Get
            ' Returns the internal list itself, so callers can change its contents. It is Nothing
            ' before the first successful read.
            Return m_recipients
        End Get
    End Property
    '####################################################################################################################
    Public ReadOnly Property Subject As String
        Get
            Return m_subject
        End Get
    End Property
    '###########################################################################################################
    Public ReadOnly Property MailDateTime As DateTime
        Get
            Return m_mailDateTime
        End Get
    End Property
    '##############################################################################################################################
    Public ReadOnly Property Attachments As List(Of COAEmailAttachmentDataForArchiving)
        Get
            ' Returns the internal list itself. Changes made by callers are visible here, and the
            ' next read clears them.
            Return m_attachments
        End Get
    End Property
    '##########################################################################################################################
    Public ReadOnly Property AttachmentSize As Long
        Get
            Return m_attachmentSize
        End Get
    End Property
    '###########################################################################################################################
    Public ReadOnly Property FolderName As String
        Get
            Return m_folderName
        End Get
    End Property
    '#################################################################################################################
    Public Property FilePathMsg As String
        Get
            Return m_filePathMsg
        End Get
        Set(value As String)
            m_filePathMsg = value
        End Set
    End Property
    ''' <summary>
    ''' Original Mail im Format .htm, expl. für Dateiname: x.htm
    ''' </summary>
    Public Property FilePathHtml As String
        Get
            Return m_filePathHtml
        End Get
        Set(value As String)
            m_filePathHtml = value
        End Set
    End Property
    ''' <summary>
    ''' Orig. Mail im Format .htm, expl. für Dateiname: x_files
    ''' </summary>
    Public Property PathHtmlAdditionalData As String
        Get
            Return m_pathHtmlAdditionalData
        End Get
        Set(value As String)
            m_pathHtmlAdditionalData = value
        End Set
    End Property
    '###########################################################################################################################
    Public Property FilePathBody As String
        Get
            Return m_filePathBody
        End Get
        Set(value As String)
            m_filePathBody = value
        End Set
    End Property
    '#####################################################################################################################
    Public Property FilePathMsgLessAtt As String
        Get
            Return m_filePathMsgLessAtt
        End Get
        Set(value As String)
            m_filePathMsgLessAtt = value
        End Set
    End Property
    '#############################################################################################################
    Public Property FilePathHtmlLessAtt As String
        Get
            Return m_filePathHtmlLessAtt
        End Get
        Set(value As String)
            m_filePathHtmlLessAtt = value
        End Set
    End Property
    '###################################################################################################################
    Public Property PathHtmlAdditionalDataLessAtt As String
        Get
            Return m_pathHtmlAdditionalDataLessAtt
        End Get
        Set(value As String)
            m_pathHtmlAdditionalDataLessAtt = value
        End Set
    End Property
    '############################################################################################################################
    Public Property ArchiveResult As Long
        Get
            Return m_archiveResult
        End Get
        Set(value As Long)
            m_archiveResult = value
        End Set
    End Property
    '################################################
    Public Property OrderNoRep As String
        Get
            Return m_orderNoRep
        End Get
        Set(value As String)
            m_orderNoRep = value
        End Set
    End Property
    '################################################
    Public Property OrderOfferType As String
        Get
            Return m_orderOfferType
        End Get
        Set(value As String)
            m_orderOfferType = value
        End Set
    End Property
    '################################################
    Public Property OrderSerialNo As Long
        Get
            Return m_orderSerialNo
        End Get
        Set(value As Long)
            m_orderSerialNo = value
        End Set
    End Property
    '################################################
    Public Property OrderYear As Long
        Get
            Return m_orderYear
        End Get
        Set(value As Long)
            m_orderYear = value
        End Set
    End Property
    '################################################
    Public Property CustomerCode As Long
        Get
            Return m_customerCode
        End Get
        Set(value As Long)
            m_customerCode = value
        End Set
    End Property
    '################################################
    Public Property CustomerName As String
        Get
            Return m_customerName
        End Get
        Set(value As String)
            m_customerName = value
        End Set
    End Property
    '################################################
    Public Property SupplierSerialNo As Long
        Get
            Return m_supplierSerialNo
        End Get
        Set(value As Long)
            m_supplierSerialNo = value
        End Set
    End Property
    '################################################
    Public Property SupplierName As String
        Get
            Return m_supplierName
        End Get
        Set(value As String)
            m_supplierName = value
        End Set
    End Property
    '################################################
    Public Property CusSupType As String
        Get
            Return m_cusSupType
        End Get
        Set(value As String)
            m_cusSupType = value
        End Set
    End Property
    '################################################
    Public Property CreateUserTask As Boolean
        Get
            Return m_createUserTask
        End Get
        Set(value As Boolean)
            m_createUserTask = value
        End Set
    End Property
    '################################################
    Public Property UserTask As COAUserTask
        Get
            ' Assigning a new task replaces the whole object, and the default task created with
            ' the record is no longer reachable through it.
            Return m_userTask
        End Get
        Set(value As COAUserTask)
            m_userTask = value
        End Set
    End Property
    '#########################################################################################################################
    Public Sub New(ByVal MailItemSet As Microsoft.Office.Interop.Outlook.MailItem,
                   ByVal EmailIdArchiveSet As String,
                   ByVal Sender As COAMailAddressData,
                   ByVal IsFirstEmailSet As Boolean,
                   ByVal AutoArchiveSet As Long)
        '###############################################
        MyBase.New()
        '##################################################
        Me.m_mailItem = MailItemSet
        ' Only the MailItem is kept and m_emailIdOutlook stays empty, so later reads use this item
        ' directly.
        Me.m_isFirstEmail = IsFirstEmailSet
        Me.m_autoArchive = AutoArchiveSet
        '###################################
        Me.m_emailIdArchive = EmailIdArchiveSet
        Me.m_sender = Sender
        '########################

    End Sub
    '######################################################################################################################
    Public Sub New(ByVal EmailIdOutlookSet As String,
                   ByVal EmailIdArchiveSet As String,
                   ByVal Sender As COAMailAddressData,
                   ByVal IsFirstEmailSet As Boolean,
                   ByVal AutoArchiveSet As Long)
        '###############################################
        MyBase.New()
        '##################################################
        Me.m_emailIdOutlook = EmailIdOutlookSet
        ' No MailItem is kept, so a later read needs an Outlook Application to resolve this id.
        Me.m_isFirstEmail = IsFirstEmailSet
        Me.m_autoArchive = AutoArchiveSet
        '###################################
        Me.m_emailIdArchive = EmailIdArchiveSet
        Me.m_sender = Sender
        '########################
    End Sub
    '#########################################################################################################################
    Public Function ReadDataFromMailItem(ByVal OutlApp As Microsoft.Office.Interop.Outlook.Application,
                                         ByVal SetFolderName As Boolean,
                                         ByVal SetSender As Boolean) As Boolean
        '###############################################
        Dim aRetVal As Boolean = False
        ' Chooses between the stored MailItem and a temporary one looked up by entry id through
        ' the MAPI namespace. Either way, the MailItem overload does the actual reading.
        Dim aMailItem As Microsoft.Office.Interop.Outlook.MailItem
        '############################################################
        If Me.m_mailItem Is Nothing Then
            '#################################
            aMailItem = CType(OutlApp.GetNamespace("MAPI").GetItemFromID(Me.m_emailIdOutlook), Microsoft.Office.Interop.Outlook.MailItem)
            '##########################################################################################################################
            aRetVal = Me.ReadDataFromMailItem(aMailItem, SetFolderName, SetSender)
            '################################################
            aMailItem.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
            ' The temporary item is closed with its changes discarded and its COM reference
            ' released, so this method neither keeps it open nor modifies it.
            If Runtime.InteropServices.Marshal.IsComObject(aMailItem) Then Runtime.InteropServices.Marshal.ReleaseComObject(aMailItem)
            aMailItem = Nothing
        Else
            '##############################################################
            aRetVal = Me.ReadDataFromMailItem(Me.m_mailItem, SetFolderName, SetSender)
        End If
        Return aRetVal
    End Function
    '#########################################################################################################################
    Public Function ReadDataFromMailItem(ByVal mi As Microsoft.Office.Interop.Outlook.MailItem,
                                         ByVal SetFolderName As Boolean,
                                         ByVal SetSender As Boolean) As Boolean
        '###############################################
        Dim aRetVal As Boolean = False
        Dim aRecipientCount As Long
        ' A new address helper is created for each read, and sender and recipient extraction is
        ' left to it.
        Dim aAddressHelper As COAEmailAddressHelper = New COAEmailAddressHelper
        '############################################################
        Try
            DRARODORGlob.WriteLog("COAEmailDataForArchiving.ReadDataFromMailItem Start", 50100)
            If mi Is Nothing Then
                Return aRetVal
            End If
            '##################
            Me.m_emailBody = mi.Body
            If SetSender Then
                Me.m_sender = aAddressHelper.GetSenderAddress(mi)
            End If
            ' The helper's list replaces the recipients wholesale, so repeated reads do not pile
            ' up entries, unlike attachments.
            Me.m_recipients = aAddressHelper.GetRecipientAddresses(mi, aRecipientCount)
            Me.m_subject = mi.Subject
            Me.m_mailDateTime = mi.SentOn
            '##########################################
            If Me.m_mailDateTime < DateSerial(1990, 1, 1) Or Me.m_mailDateTime > DateAdd(DateInterval.Year, 1, Now) Then
                Me.m_mailDateTime = Now
            End If
            ' m_attachments is cleared first, so reading the same item a second time does not
            ' append every attachment again.
            Me.m_attachments.Clear()
            ' Appends the qualifying attachments to the freshly cleared list and sets
            ' m_attachmentSize.
            Me.GetAttachmentsAndSize(mi)
            If SetFolderName Then
                ' A failure here is logged with all its inner exceptions and then swallowed. The
                ' method still returns True, and the folder name keeps whatever value it had
                ' before.
                Try
                    ' The name comes from the folder shown in the active explorer, not from the
                    ' folder that contains mi. It therefore reflects what the user is viewing when
                    ' the read happens.
                    Me.m_folderName = mi.Application.ActiveExplorer.CurrentFolder.Name
                Catch ex As Exception
                    Dim aException As Exception = ex
                    Do Until aException Is Nothing
                        DRARODORGlob.WriteLog(String.Format("COAEmailDataForArchiving.ReadDataFromMailItem Fehler: {0}", aException.Message), 50111)
                        aException = aException.InnerException
                    Loop
                End Try
            End If
            aRetVal = True
            DRARODORGlob.WriteLog("COAEmailDataForArchiving.ReadDataFromMailItem Daten gelesen", 50102)
        Catch ex As Exception
            Dim aException As Exception = ex
            ' Logs the message of the exception, then the message of each inner exception in turn,
            ' from outermost to innermost.
            Do Until aException Is Nothing
                DRARODORGlob.WriteLog(String.Format("COAEmailDataForArchiving.ReadDataFromMailItem Fehler: {0}", aException.Message), 50112)
                aException = aException.InnerException
            Loop
        End Try
        DRARODORGlob.WriteLog("COAEmailDataForArchiving.ReadDataFromMailItem Ende", 50103)
        Return aRetVal
    End Function
    '###########################################################################################################################
    Private Sub GetAttachmentsAndSize(ByVal mi As Microsoft.Office.Interop.Outlook.MailItem)
        '###############################################################
        Dim aSize As Long = 0
        Dim aAttachment As Microsoft.Office.Interop.Outlook.Attachment
        Dim aAttachmentArchive As COAEmailAttachmentDataForArchiving
        '###################################################################
        For Each aAttachment In mi.Attachments
            aSize += aAttachment.Size
            If Not COAEmailDataForArchiving.IsEmbedded(aAttachment) Then
                aAttachmentArchive = New COAEmailAttachmentDataForArchiving
                ' An attachment whose ReadFromOutlookAttachment returns False is skipped without
                ' logging, but its size stays in the total.
                If aAttachmentArchive.ReadFromOutlookAttachment(aAttachment) Then
                    Me.m_attachments.Add(aAttachmentArchive)
                End If
            End If
        Next
        ' Caps the sum at Integer.MaxValue, 2147483647. For example, attachments totalling
        ' 3,000,000,000 bytes are stored as 2147483647.
        Me.m_attachmentSize = Math.Min(aSize, 2147483647L)
    End Sub
    '###################################################################################################################
    Public Shared Function IsEmbedded(ea As Microsoft.Office.Interop.Outlook.Attachment) As Boolean
        ' Any attachment whose type is not olByValue counts as embedded. A by-value attachment is
        ' tested against four MAPI properties read by proptag. It counts as embedded if either
        ' string property is non-blank, else if the first integer property equals 6, else if the
        ' second equals 4. Each later property is read only while the earlier tests fail.
        Dim aRetVal As Boolean
        Dim sID, sName As String
        '################################################
        If ea.Type <> Microsoft.Office.Interop.Outlook.OlAttachmentType.olByValue Then Return True
        '##########################################
        sID = Convert.ToString(GetAttachmentProperty(ea, "http://schemas.microsoft.com/mapi/proptag/0x3712001E"))
        sName = Convert.ToString(GetAttachmentProperty(ea, "http://schemas.microsoft.com/mapi/proptag/0x3713001E"))
        aRetVal = Not String.IsNullOrWhiteSpace(sID) Or Not String.IsNullOrWhiteSpace(sName)
        If Not aRetVal Then aRetVal = CInt(GetAttachmentProperty(ea, "http://schemas.microsoft.com/mapi/proptag/0x37050003")) = 6
        If Not aRetVal Then aRetVal = CInt(GetAttachmentProperty(ea, "http://schemas.microsoft.com/mapi/proptag/0x37140003")) = 4
        Return aRetVal
    End Function
    '###################################################################################################################
    Private Shared Function GetAttachmentProperty(ea As Microsoft.Office.Interop.Outlook.Attachment, SchemaName As String) As Object
        ' A COMException from the PropertyAccessor yields Nothing instead of propagating.
        ' Exceptions of other types still propagate to the caller.
        Try
            Return ea.PropertyAccessor.GetProperty(SchemaName)
        Catch ex As Runtime.InteropServices.COMException
            Return Nothing
        End Try
    End Function
    '######################################################################################################################
End Class
'###################################################################################################################################
'###################################################################################################################################
Public Class COAUserTask
    ''' <summary>
    ''' Plain holder of user-task values with no logic of its own. The fields have no initializers,
    ''' so strings start as Nothing, dates as DateTime.MinValue and numbers as 0.
    ''' </summary>
    Private m_userCode As String
    Private m_jobName As String
    Private m_category As String
    Private m_status As String
    Private m_priority As String
    Private m_startDate As DateTime
    Private m_dueDate As DateTime
    Private m_percentDone As Double
    Private m_finished As Long
    Private m_orderNoRep As String
    Private m_orderId As Long
    Private m_color1 As Long
    Private m_color2 As Long
    Private m_flag1 As Long
    Private m_flag2 As Long
    Private m_flag3 As Long
    Private m_flag4 As Long
    Private m_flag5 As String
    Private m_flag6 As String
    Private m_flag7 As String
    Private m_flag8 As String
    '####################################################################
    Public Property UserCode As String
        Get
            Return m_userCode
        End Get
        Set(value As String)
            m_userCode = value
        End Set
    End Property
    Public Property JobName As String
        Get
            Return m_jobName
        End Get
        Set(value As String)
            m_jobName = value
        End Set
    End Property
    Public Property Category As String
        Get
            Return m_category
        End Get
        Set(value As String)
            m_category = value
        End Set
    End Property
    Public Property Status As String
        Get
            Return m_status
        End Get
        Set(value As String)
            m_status = value
        End Set
    End Property
    Public Property Priority As String
        Get
            Return m_priority
        End Get
        Set(value As String)
            m_priority = value
        End Set
    End Property
    Public Property StartDate As DateTime
        Get
            Return m_startDate
        End Get
        Set(value As DateTime)
            m_startDate = value
        End Set
    End Property
    Public Property DueDate As DateTime
        Get
            Return m_dueDate
        End Get
        Set(value As DateTime)
            m_dueDate = value
        End Set
    End Property

    Public Property PercentDone As Double
        Get
            Return m_percentDone
        End Get
        Set(value As Double)
            m_percentDone = value
        End Set
    End Property
    Public Property Finished As Long
        Get
            Return m_finished
        End Get
        Set(value As Long)
            m_finished = value
        End Set
    End Property
    Public Property OrderNoRep As String
        Get
            Return m_orderNoRep
        End Get
        Set(value As String)
            m_orderNoRep = value
        End Set
    End Property
    Public Property OrderId As Long
        Get
            Return m_orderId
        End Get
        Set(value As Long)
            m_orderId = value
        End Set
    End Property
    Public Property Color1 As Long
        Get
            Return m_color1
        End Get
        Set(value As Long)
            m_color1 = value
        End Set
    End Property
    Public Property Color2 As Long
        Get
            Return m_color2
        End Get
        Set(value As Long)
            m_color2 = value
        End Set
    End Property
    Public Property Flag1 As Long
        Get
            Return m_flag1
        End Get
        Set(value As Long)
            m_flag1 = value
        End Set
    End Property
    Public Property Flag2 As Long
        Get
            Return m_flag2
        End Get
        Set(value As Long)
            m_flag2 = value
        End Set
    End Property
    Public Property Flag3 As Long
        Get
            Return m_flag3
        End Get
        Set(value As Long)
            m_flag3 = value
        End Set
    End Property
    Public Property Flag4 As Long
        Get
            Return m_flag4
        End Get
        Set(value As Long)
            m_flag4 = value
        End Set
    End Property
    Public Property Flag5 As String
        Get
            Return m_flag5
        End Get
        Set(value As String)
            m_flag5 = value
        End Set
    End Property
    Public Property Flag6 As String
        Get
            Return m_flag6
        End Get
        Set(value As String)
            m_flag6 = value
        End Set
    End Property
    Public Property Flag7 As String
        Get
            Return m_flag7
        End Get
        Set(value As String)
            m_flag7 = value
        End Set
    End Property
    Public Property Flag8 As String
        Get
            Return m_flag8
        End Get
        Set(value As String)
            m_flag8 = value
        End Set
    End Property
End Class
'###################################################################################################################################
'###################################################################################################################################
Public Class COALanguageResource
    ''' <summary>
    ''' Keeps one text per language for a single resource id. Every method matches the six codes de,
    ''' en, es, fr, it and nl case-insensitively.
    ''' </summary>
    Private _ResourceId As String
    ''' <summary>
    ''' German acts as the fallback: unknown ids read the German text, and ReadLanguageStrings
    ''' copies German into the other languages that are still empty.
    ''' </summary>
    Private _LanguageStringDe As String = ""
    Private _LanguageStringEn As String = ""
    Private _LanguageStringEs As String = ""
    Private _LanguageStringFr As String = ""
    Private _LanguageStringIt As String = ""
    Private _LanguageStringNl As String = ""

    ''' <summary>
    ''' Delegates with an empty default, so all six texts start empty.
    ''' </summary>
    Public Sub New(ByVal RsId As String)
        Me.New(RsId, "")
    End Sub
    Public Sub New(ByVal RsId As String, ByVal DefaultLanguageString As String)
        '###############################################
        MyBase.New()
        '###########
        Me._ResourceId = RsId
        ' Every language starts with the same default text, so the resource gives a usable value
        ' in any language before specific texts are set.
        Me._LanguageStringDe = DefaultLanguageString
        Me._LanguageStringEn = DefaultLanguageString
        Me._LanguageStringEs = DefaultLanguageString
        Me._LanguageStringFr = DefaultLanguageString
        Me._LanguageStringIt = DefaultLanguageString
        Me._LanguageStringNl = DefaultLanguageString
    End Sub
    ''' <summary>
    ''' Language ids other than the six codes match no Case, so the call changes nothing and raises
    ''' no error.
    ''' </summary>
    Public Sub SetLanguageString(ByVal LanguageId As String, ByVal LanguageString As String)
        '###############################################################
        Select Case LCase(LanguageId)
            Case "de"
                Me._LanguageStringDe = LanguageString
            Case "en"
                Me._LanguageStringEn = LanguageString
            Case "es"
                Me._LanguageStringEs = LanguageString
            Case "fr"
                Me._LanguageStringFr = LanguageString
            Case "it"
                Me._LanguageStringIt = LanguageString
            Case "nl"
                Me._LanguageStringNl = LanguageString
        End Select
    End Sub
    ''' <summary>
    ''' An id that matches none of the six codes leaves the German text as the result. For example,
    ''' "EN" returns English and "pt" returns German.
    ''' </summary>
    Public Function GetLanguageString(ByVal LanguageId As String) As String
        '####################################################
        Dim aRetVal As String = Me._LanguageStringDe
        '############################################
        Select Case LCase(LanguageId)
            Case "de"
                aRetVal = Me._LanguageStringDe
            Case "en"
                aRetVal = Me._LanguageStringEn
            Case "es"
                aRetVal = Me._LanguageStringEs
            Case "fr"
                aRetVal = Me._LanguageStringFr
            Case "it"
                aRetVal = Me._LanguageStringIt
            Case "nl"
                aRetVal = Me._LanguageStringNl
        End Select
        Return aRetVal
    End Function
    '######################################################################################################################
    Public Sub AddToXml(ByRef DomDoc As Xml.XmlDocument, ByRef DomRoot As Xml.XmlElement, ByVal Deepth As Long)
        '###################################################################################################
        Dim aBaseEle As Xml.XmlElement, aLangEle As Xml.XmlElement
        '###################################################################################################
        DomRoot.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth)))
        aBaseEle = DomDoc.CreateElement("language_resource")
        aBaseEle.SetAttribute("id", Me._ResourceId)
        aBaseEle.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        aLangEle = DomDoc.CreateElement("de")
        ' CreateTextNode keeps the string as character data, so markup characters in a text are
        ' escaped when the document is saved rather than parsed.
        aLangEle.AppendChild(DomDoc.CreateTextNode(Me._LanguageStringDe))
        aBaseEle.AppendChild(aLangEle)
        aBaseEle.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        aLangEle = DomDoc.CreateElement("en")
        aLangEle.AppendChild(DomDoc.CreateTextNode(Me._LanguageStringEn))
        aBaseEle.AppendChild(aLangEle)
        aBaseEle.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        aLangEle = DomDoc.CreateElement("es")
        aLangEle.AppendChild(DomDoc.CreateTextNode(Me._LanguageStringEs))
        aBaseEle.AppendChild(aLangEle)
        aBaseEle.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        aLangEle = DomDoc.CreateElement("fr")
        aLangEle.AppendChild(DomDoc.CreateTextNode(Me._LanguageStringFr))
        aBaseEle.AppendChild(aLangEle)
        aBaseEle.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        aLangEle = DomDoc.CreateElement("it")
        aLangEle.AppendChild(DomDoc.CreateTextNode(Me._LanguageStringIt))
        aBaseEle.AppendChild(aLangEle)
        aBaseEle.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        aLangEle = DomDoc.CreateElement("nl")
        aLangEle.AppendChild(DomDoc.CreateTextNode(Me._LanguageStringNl))
        aBaseEle.AppendChild(aLangEle)
        ' This last whitespace node puts the closing tag on its own line at the element's own
        ' indent.
        aBaseEle.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth)))
        ' The element is attached to DomRoot only after all its children are in place.
        DomRoot.AppendChild(aBaseEle)
    End Sub
    '###################################################################################################################
    Private Function GetWideSpaces(ByVal NumberOfWideSpaces As Long) As String
        '############################################################
        Dim aRetVal As String = ""
        ' Builds a string of NumberOfWideSpaces ordinary spaces by repeated concatenation. A count
        ' of zero or less gives an empty string, because the loop body does not run.
        Dim aLoop As Long
        '########################################################
        For aLoop = 1 To NumberOfWideSpaces
            aRetVal &= " "
        Next
        Return aRetVal
    End Function
    '###############################################################################################################################
    Public Function ReadLanguageStrings(ByVal DomElement As Xml.XmlElement) As Long
        '#################################################################
        Dim aRetVal As Long = 0
        Dim aNode As Xml.XmlNode
        '############################################################################################
        aNode = DomElement.FirstChild
        Do While Not aNode Is Nothing
            If aNode.NodeType = Xml.XmlNodeType.Element Then
                With CType(aNode, Xml.XmlElement)
                    Select Case LCase(.Name)
                        Case "de"
                            Me._LanguageStringDe = Trim(.InnerText)
                        Case "en"
                            Me._LanguageStringEn = Trim(.InnerText)
                        Case "es"
                            Me._LanguageStringEs = Trim(.InnerText)
                        Case "fr"
                            Me._LanguageStringFr = Trim(.InnerText)
                        Case "it"
                            Me._LanguageStringIt = Trim(.InnerText)
                        Case "nl"
                            Me._LanguageStringNl = Trim(.InnerText)
                    End Select
                End With
            End If
            aNode = aNode.NextSibling
        Loop
        ' Returns how many of the six texts are still empty after the scan, from 0 to 6. German is
        ' counted but not filled. Each other empty language is counted and then given the German
        ' text. For example, only <de>Hallo</de> and <en>Hi</en> returns 4, with es, fr, it and nl
        ' set to Hallo.
        If Len(Me._LanguageStringDe) = 0 Then
            aRetVal += 1
        End If
        If Len(Me._LanguageStringEn) = 0 Then
            aRetVal += 1
            ' If German is empty too, an empty string is copied, so the missing languages stay
            ' empty as well.
            Me._LanguageStringEn = Me._LanguageStringDe
        End If
        If Len(Me._LanguageStringEs) = 0 Then
            aRetVal += 1
            Me._LanguageStringEs = Me._LanguageStringDe
        End If
        If Len(Me._LanguageStringFr) = 0 Then
            aRetVal += 1
            Me._LanguageStringFr = Me._LanguageStringDe
        End If
        If Len(Me._LanguageStringIt) = 0 Then
            aRetVal += 1
            Me._LanguageStringIt = Me._LanguageStringDe
        End If
        If Len(Me._LanguageStringNl) = 0 Then
            aRetVal += 1
            Me._LanguageStringNl = Me._LanguageStringDe
        End If
        Return aRetVal
    End Function
    '###################################################################################################################################
End Class
End Namespace
