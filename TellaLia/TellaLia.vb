' Runs an external installation check and turns its XML result into permission flags, keeps one
' resource text per language, and reads address fields from customer or supplier XML files.
' CheckInstallation sets all five flags to False. Only when both call tools exist does it have
' DRARODORGlobalsHelper.DRARODOR.StartDRARODORMessenger write a result file into LocalTempPath,
' which is deserialized into CheckInstallationResult and then deleted. COALanguageResource holds
' six language strings that start out equal; they can be set one at a time, loaded from an XML
' element with the "de" text filling empty slots, and written back as an indented
' language_resource element. CWAAddressData fills its fields by streaming through an XML file and
' matching element names.
Imports System.Xml

#Region "CheckDRARODORInstallation"
''' <summary>
''' Holds the contents of the check result file as read by XmlSerializer. Every value stays a
''' string, and CheckDRARODOR turns only the five permission flags into booleans.
''' </summary>
Public Class CheckInstallationResult
    ''' <summary>
    ''' Each backing field keeps the raw element text; an element absent from the file leaves its
    ''' field Nothing.
    ''' </summary>
    Private _InstallationComplete As String
    Private _AddInAllowed As String
    Private _InquiryAllowed As String
    Private _NewsletterAllowed As String
    Private _ArchiveAllowed As String
    Private _LanguageId As String
    Private _ServerPath As String
    Private _DrarodorUserId As String
    Private _DrarodorUserName As String
    Private _DrarodorEdition As String
    ''' <summary>
    ''' Filled from ActiveGlobal child elements nested inside an ActiveGlobals wrapper element.
    ''' </summary>
    Private _ActiveGlobals As List(Of String)

    <System.Xml.Serialization.XmlElement("InstallationComplete")>
    Public Property InstallationComplete As String
        Get
            Return _InstallationComplete
        End Get
        Set(ByVal value As String)
            _InstallationComplete = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("AddInAllowed")>
    Public Property AddInAllowed As String
        Get
            Return _AddInAllowed
        End Get
        Set(ByVal value As String)
            _AddInAllowed = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("InquiryAllowed")>
    Public Property InquiryAllowed As String
        Get
            Return _InquiryAllowed
        End Get
        Set(ByVal value As String)
            _InquiryAllowed = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("NewsletterAllowed")>
    Public Property NewsletterAllowed As String
        Get
            Return _NewsletterAllowed
        End Get
        Set(ByVal value As String)
            _NewsletterAllowed = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("ArchiveAllowed")>
    Public Property ArchiveAllowed As String
        Get
            Return _ArchiveAllowed
        End Get
        Set(ByVal value As String)
            _ArchiveAllowed = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("LanguageId")>
    Public Property LanguageId As String
        Get
            Return _LanguageId
        End Get
        Set(ByVal value As String)
            _LanguageId = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("ServerPath")>
    Public Property ServerPath As String
        Get
            Return _ServerPath
        End Get
        Set(ByVal value As String)
            _ServerPath = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("DrarodorUserId")>
    Public Property DrarodorUserId As String
        Get
            Return _DrarodorUserId
        End Get
        Set(ByVal value As String)
            _DrarodorUserId = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("DrarodorUserName")>
    Public Property DrarodorUserName As String
        Get
            Return _DrarodorUserName
        End Get
        Set(ByVal value As String)
            _DrarodorUserName = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("DrarodorEdition")>
    Public Property DrarodorEdition As String
        Get
            Return _DrarodorEdition
        End Get
        Set(ByVal value As String)
            _DrarodorEdition = value
        End Set
    End Property
    <System.Xml.Serialization.XmlArray("ActiveGlobals")>
    <System.Xml.Serialization.XmlArrayItem("ActiveGlobal")>
    Public Property ActiveGlobals As List(Of String)
        Get
            Return _ActiveGlobals
        End Get
        Set(ByVal value As List(Of String))
            _ActiveGlobals = value
        End Set
    End Property
End Class

Public Class DRARODORInstallationChecker
    ''' <summary>
    ''' The outputs are ByRef, so the caller gets five flags plus LanguageId back. The flags are
    ''' cleared first, so any failed step leaves every permission False. LanguageId is not cleared
    ''' and keeps the caller's value unless a result file is actually read.
    ''' </summary>
    Public Sub CheckInstallation(ByRef InstallationComplete As Boolean, ByRef AddInAllowed As Boolean, ByRef InquiryAllowed As Boolean, ByRef NewsletterAllowed As Boolean, ByRef ArchiveAllowed As Boolean, ByRef LanguageId As String, ByVal LayoutParameter As String)
        AddInAllowed = False
        InstallationComplete = False
        InquiryAllowed = False
        NewsletterAllowed = False
        ArchiveAllowed = False
        ' Without both tools no external check runs, and the caller sees every flag False.
        If CheckCallTools() = True Then
            CheckDRARODOR(InstallationComplete, AddInAllowed, InquiryAllowed, NewsletterAllowed, ArchiveAllowed, LanguageId, LayoutParameter)
        End If
    End Sub
    ''' <summary>
    ''' True only when both DRARODORMessageVonEmail.exe and DRARODORAnfrageEmail.exe exist in
    ''' LocalPath. If either is absent, the check is never run.
    ''' </summary>
    Private Function CheckCallTools() As Boolean
        ' The second file is probed only after the first is found, so the result is True only when
        ' both probes succeed.
        Dim ReturnValue As Boolean = False
        Dim FilePath As String

        FilePath = DRARODORGlobalsHelper.DRARODOR.LocalPath & "\DRARODORMessageVonEmail.exe"
        If My.Computer.FileSystem.FileExists(FilePath) = True Then
            FilePath = DRARODORGlobalsHelper.DRARODOR.LocalPath & "\DRARODORAnfrageEmail.exe"
            If My.Computer.FileSystem.FileExists(FilePath) = True Then
                ReturnValue = True
            End If
        End If
        Return ReturnValue
    End Function
    Private Sub CheckDRARODOR(ByRef InstallationComplete As Boolean, ByRef AddInAllowed As Boolean, ByRef InquiryAllowed As Boolean, ByRef NewsletterAllowed As Boolean, ByRef ArchiveAllowed As Boolean, ByRef LanguageId As String, ByVal LayoutParameter As String)
        ' On Error Resume Next turns any failure into a jump to the next statement. If Deserialize
        ' throws, CheckResult stays Nothing, Close still runs and the flags stay False.
        On Error Resume Next
        Dim CheckResultFile As String = DRARODORGlobalsHelper.DRARODOR.LocalTempPath & "\DRARODOROutlookPlugInDRARODORCheck.xml"

        ' If the temp directory is missing, nothing runs and the flags stay False.
        If System.IO.Directory.Exists(DRARODORGlobalsHelper.DRARODOR.LocalTempPath) = True Then
            If System.IO.File.Exists(CheckResultFile) = True Then
                ' A stale result from an earlier run is removed first, so any file read below can
                ' only come from this call.
                System.IO.File.Delete(CheckResultFile)
            End If
            ' The file is looked for right after this call returns, so the result must be written
            ' by then; if it is absent, the flags stay False.
            DRARODORGlobalsHelper.DRARODOR.StartDRARODORMessenger("/checkDRARODORInstallation", LayoutParameter, True)
            If System.IO.File.Exists(CheckResultFile) = True Then
                ' The file's root element is named CheckDrarodorResults, not
                ' CheckInstallationResult, so the serializer is given that root name
                ' explicitly.
                Dim Serializer As New System.Xml.Serialization.XmlSerializer(GetType(CheckInstallationResult), New System.Xml.Serialization.XmlRootAttribute("CheckDrarodorResults"))
                ' FileMode.Open needs the file to exist; if it vanished after the Exists check,
                ' the error is skipped by Resume Next.
                Dim FileStream As New System.IO.FileStream(CheckResultFile, IO.FileMode.Open)
                Dim CheckResult As CheckInstallationResult = CType(Serializer.Deserialize(FileStream), CheckInstallationResult)

                ' The stream is closed before the file is deleted below, because a file still held
                ' open by this stream could not be deleted.
                FileStream.Close()
                If CheckResult IsNot Nothing Then
                    ' Only the exact string "1" counts as granted. For example,
                    ' <AddInAllowed>1</AddInAllowed> gives True, while "0", "true", " 1" or a
                    ' missing element all give False.
                    InstallationComplete = (CheckResult.InstallationComplete = "1")
                    AddInAllowed = (CheckResult.AddInAllowed = "1")
                    InquiryAllowed = (CheckResult.InquiryAllowed = "1")
                    NewsletterAllowed = (CheckResult.NewsletterAllowed = "1")
                    ArchiveAllowed = (CheckResult.ArchiveAllowed = "1")
                    ' The value is copied as it stands and becomes Nothing if the file has no
                    ' LanguageId element.
                    LanguageId = CheckResult.LanguageId
                End If
            End If
            ' The result file is removed after reading, so the next check again starts without
            ' one.
            If System.IO.File.Exists(CheckResultFile) = True Then
                System.IO.File.Delete(CheckResultFile)
            End If
        End If
    End Sub
End Class
#End Region

#Region "COALanguageResource"
''' <summary>
''' Pairs a resource id with a single string; SetResource overwrites both fields just as the
''' constructor sets them.
''' </summary>
Public Class COADefaultLanguageResource
    Private _ResourceId As String
    Private _DefaultLanguageString As String
    Public Sub New(ByVal RsId As String, ByVal LanguageString As String)
        _ResourceId = RsId
        _DefaultLanguageString = LanguageString
    End Sub
    Public Sub SetResource(ByVal RsId As String, ByVal LanguageString As String)
        _ResourceId = RsId
        _DefaultLanguageString = LanguageString
    End Sub
    Public ReadOnly Property ResourceId As String
        Get
            Return _ResourceId
        End Get
    End Property
    Public ReadOnly Property DefaultLanguageString As String
        Get
            Return _DefaultLanguageString
        End Get
    End Property
End Class
''' <summary>
''' Keeps one text for each of the language codes de, en, es, fr, it and nl under a single resource
''' id.
''' </summary>
Public Class COALanguageResource
    Private _ResourceId As String
    Private _LanguageStringDe As String
    Private _LanguageStringEn As String
    Private _LanguageStringEs As String
    Private _LanguageStringFr As String
    Private _LanguageStringIt As String
    Private _LanguageStringNl As String
    ''' <summary>
    ''' All six slots start as the same default, so GetLanguageString returns that default for any
    ''' language not set later.
    ''' </summary>
    Public Sub New(ByVal RsId As String, ByVal DefaultLanguageString As String)
        _ResourceId = RsId
        _LanguageStringDe = DefaultLanguageString
        _LanguageStringEn = DefaultLanguageString
        _LanguageStringEs = DefaultLanguageString
        _LanguageStringFr = DefaultLanguageString
        _LanguageStringIt = DefaultLanguageString
        _LanguageStringNl = DefaultLanguageString
    End Sub
    ''' <summary>
    ''' The code is matched case-insensitively through LCase, so "DE" and "de" hit the same slot; an
    ''' unknown code such as "pt" changes nothing.
    ''' </summary>
    Public Sub SetLanguageString(ByVal LanguageId As String, ByVal LanguageString As String)
        Select Case LCase(LanguageId)
            Case "de"
                _LanguageStringDe = LanguageString
            Case "en"
                _LanguageStringEn = LanguageString
            Case "es"
                _LanguageStringEs = LanguageString
            Case "fr"
                _LanguageStringFr = LanguageString
            Case "it"
                _LanguageStringIt = LanguageString
            Case "nl"
                _LanguageStringNl = LanguageString
        End Select
    End Sub
    Public Function GetLanguageString(ByVal LanguageId As String) As String
        ' Starting from the de text makes it the answer for any unmatched code, for example "pt"
        ' returns the de string.
        Dim ReturnValue As String = _LanguageStringDe

        Select Case LCase(LanguageId)
            Case "de"
                ReturnValue = _LanguageStringDe
            Case "en"
                ReturnValue = _LanguageStringEn
            Case "es"
                ReturnValue = _LanguageStringEs
            Case "fr"
                ReturnValue = _LanguageStringFr
            Case "it"
                ReturnValue = _LanguageStringIt
            Case "nl"
                ReturnValue = _LanguageStringNl
        End Select
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Appends a language_resource element whose children always come in the order de, en, es, fr,
    ''' it, nl. The indentation is written as whitespace text nodes: Deepth spaces before the
    ''' element and before its closing tag, and Deepth + 2 before each child. With Deepth 2, each
    ''' child line is indented by 4 spaces.
    ''' </summary>
    Public Sub AddToXml(ByRef DomDoc As XmlDocument, ByRef DomRoot As XmlElement, ByVal Deepth As Long)
        Dim DomResource As XmlElement
        Dim DomLanguage As XmlElement

        ' This newline and indent precede the new element inside DomRoot, so consecutive resources
        ' each start on their own line.
        DomRoot.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth)))
        DomResource = DomDoc.CreateElement("language_resource")
        DomResource.SetAttribute("id", _ResourceId)
        DomResource.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        DomLanguage = DomDoc.CreateElement("de")
        DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringDe))
        DomResource.AppendChild(DomLanguage)
        DomResource.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        DomLanguage = DomDoc.CreateElement("en")
        DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringEn))
        DomResource.AppendChild(DomLanguage)
        DomResource.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        DomLanguage = DomDoc.CreateElement("es")
        DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringEs))
        DomResource.AppendChild(DomLanguage)
        DomResource.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        DomLanguage = DomDoc.CreateElement("fr")
        DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringFr))
        DomResource.AppendChild(DomLanguage)
        DomResource.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        DomLanguage = DomDoc.CreateElement("it")
        DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringIt))
        DomResource.AppendChild(DomLanguage)
        DomResource.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth + 2)))
        DomLanguage = DomDoc.CreateElement("nl")
        DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringNl))
        DomResource.AppendChild(DomLanguage)
        ' Brings the closing tag back to the element's own indentation level.
        DomResource.AppendChild(DomDoc.CreateTextNode(vbNewLine & GetWideSpaces(Deepth)))
        DomRoot.AppendChild(DomResource)
    End Sub
    ''' <summary>
    ''' Builds a run of ordinary spaces one at a time; for zero or a negative count the loop does
    ''' not run and the result is empty.
    ''' </summary>
    Private Function GetWideSpaces(ByVal NumberOfWideSpaces As Long) As String
        Dim ReturnValue As String = ""

        For Ind As Long = 1 To NumberOfWideSpaces
            ReturnValue &= " "
        Next Ind
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Walks the direct children of DomElement and stores the trimmed text of each element named
    ''' de, en, es, fr, it or nl in any letter case. Other names and non-element nodes are ignored.
    ''' Slots with no matching child keep their earlier values. The return value is the number of
    ''' slots that were empty after reading.
    ''' </summary>
    Public Function ReadLanguageStrings(ByVal DomElement As XmlElement) As Long
        Dim DomELanguage As XmlNode
        Dim NumberOfFallBacks As Long = 0

        DomELanguage = DomElement.FirstChild
        Do While Not (DomELanguage Is Nothing)
            ' Text, whitespace and comment nodes between the language elements are passed over
            ' here.
            If DomELanguage.NodeType = XmlNodeType.Element Then
                With DirectCast(DomELanguage, XmlElement)
                    Select Case LCase(.Name)
                        Case "de"
                            _LanguageStringDe = Trim(.InnerText)
                        Case "en"
                            _LanguageStringEn = Trim(.InnerText)
                        Case "es"
                            _LanguageStringEs = Trim(.InnerText)
                        Case "fr"
                            _LanguageStringFr = Trim(.InnerText)
                        Case "it"
                            _LanguageStringIt = Trim(.InnerText)
                        Case "nl"
                            _LanguageStringNl = Trim(.InnerText)
                    End Select
                End With
            End If
            DomELanguage = DomELanguage.NextSibling
        Loop
        'Fallback!
        If Len(_LanguageStringDe) = 0 Then
            NumberOfFallBacks += 1
        End If
        If Len(_LanguageStringEn) = 0 Then
            NumberOfFallBacks += 1
            _LanguageStringEn = _LanguageStringDe
        End If
        If Len(_LanguageStringEs) = 0 Then
            NumberOfFallBacks += 1
            _LanguageStringEs = _LanguageStringDe
        End If
        If Len(_LanguageStringFr) = 0 Then
            NumberOfFallBacks += 1
            _LanguageStringFr = _LanguageStringDe
        End If
        If Len(_LanguageStringIt) = 0 Then
            NumberOfFallBacks += 1
            _LanguageStringIt = _LanguageStringDe
        End If
        If Len(_LanguageStringNl) = 0 Then
            NumberOfFallBacks += 1
            _LanguageStringNl = _LanguageStringDe
        End If
        Return NumberOfFallBacks
    End Function
End Class
#End Region

#Region "addressDataXMLData"
''' <summary>
''' Holds one party's address. Telephone, fax, email and web are filled by the readers but have no
''' public property in this class.
''' </summary>
Public Class CWAAddressData

    Private m_Name1 As String
    Private m_Name2 As String
    Private m_Postcode2 As String
    Private m_Street As String
    Private m_CityCode1 As String
    Private m_CityCode2 As String
    Private m_Telephone As String
    Private m_Fax As String
    Private m_Email As String
    Private m_Web As String

    Public ReadOnly Property Name1() As String
        Get
            Return Me.m_Name1
        End Get
    End Property
    Public ReadOnly Property Name2() As String
        Get
            Return Me.m_Name2
        End Get
    End Property
    Public ReadOnly Property PostCode2() As String
        Get
            Return Me.m_Postcode2
        End Get
    End Property
    Public ReadOnly Property Street() As String
        Get
            Return Me.m_Street
        End Get
    End Property
    Public ReadOnly Property CityCode1() As String
        Get
            Return Me.m_CityCode1
        End Get
    End Property
    Public ReadOnly Property CityCode2() As String
        Get
            Return Me.m_CityCode2
        End Get
    End Property

    ''' <summary>
    ''' Streams through the file and copies the text of each recognised element into its field; when
    ''' a name repeats, the last occurrence wins. Any exception, such as a missing file or malformed
    ''' XML, is caught and yields False, but fields filled before the error keep their values.
    ''' </summary>
    Public Function ReadFromCustomerAddressXml(ByVal XmlFilePath As String) As Boolean
        Dim ReturnValue As Boolean = False

        Try
            With New XmlTextReader(XmlFilePath)
                ' With no resolver, the reader does not fetch external resources such as a DTD
                ' referenced by the file.
                .XmlResolver = Nothing
                While .Read()
                    Select Case .NodeType
                        Case XmlNodeType.Element
                            ' The node is an element.
                            Select Case .Name
                                Case "customer_name1"
                                    ' ReadString takes the element's text content and moves the
                                    ' reader past it, so the loop continues after this element.
                                    Me.m_Name1 = .ReadString
                                Case "customer_name2"
                                    Me.m_Name2 = .ReadString
                                Case "post_code2"
                                    Me.m_Postcode2 = .ReadString
                                Case "street"
                                    Me.m_Street = .ReadString
                                Case "city_code1"
                                    Me.m_CityCode1 = .ReadString
                                Case "city_code2"
                                    Me.m_CityCode2 = .ReadString
                                Case "telephone"
                                    Me.m_Telephone = .ReadString
                                Case "fax"
                                    Me.m_Fax = .ReadString
                                Case "email"
                                    Me.m_Email = .ReadString
                                Case "web"
                                    Me.m_Web = .ReadString
                            End Select
                    End Select
                End While
                ' This is reached only after Read returns False at the end of the document, so
                ' True means the whole file was read.
                ReturnValue = True
                .Close()
            End With
        Catch ex As Exception
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Works like the customer reader except for the two name elements, supplier_name1 and
    ''' supplier_name2. Both readers write the same fields, so calling both on one object leaves the
    ''' later file's values in any fields both files contain.
    ''' </summary>
    Public Function ReadFromSupplierAddressXml(ByVal XmlFilePath As String) As Boolean
        Dim ReturnValue As Boolean = False

        Try
            With New XmlTextReader(XmlFilePath)
                .XmlResolver = Nothing
                While .Read()
                    Select Case .NodeType
                        Case XmlNodeType.Element
                            ' The node is an element.
                            Select Case .Name
                                Case "supplier_name1"
                                    Me.m_Name1 = .ReadString
                                Case "supplier_name2"
                                    Me.m_Name2 = .ReadString
                                Case "post_code2"
                                    Me.m_Postcode2 = .ReadString
                                Case "street"
                                    Me.m_Street = .ReadString
                                Case "city_code1"
                                    Me.m_CityCode1 = .ReadString
                                Case "city_code2"
                                    Me.m_CityCode2 = .ReadString
                                Case "telephone"
                                    Me.m_Telephone = .ReadString
                                Case "fax"
                                    Me.m_Fax = .ReadString
                                Case "email"
                                    Me.m_Email = .ReadString
                                Case "web"
                                    Me.m_Web = .ReadString
                            End Select
                    End Select
                End While
                ReturnValue = True
                .Close()
            End With
        Catch ex As Exception
        End Try
        Return ReturnValue
    End Function
End Class
#End Region
