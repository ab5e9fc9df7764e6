' Defines the XML shape of a status-mail data file: one order record with header fields and a list
' of order positions, written and read by XmlSerializer under the root element MailJobOrderData.
' Each value lives in a typed private field. Numeric, boolean and date fields are hidden from the
' serializer and exposed instead through paired String properties that format on write and parse
' leniently on read, with both properties sharing one field. A parse failure never throws; the
' field takes the TryParse fallback instead of keeping its earlier value. Positions are
' MailJobStatusMailContentPosData objects, each written as a Position element inside Positions.
Imports System.Xml.Serialization

Namespace WelleRex
    ''' <summary>
    ''' Serializable covers formatter-based serialization, while XmlRoot makes the XML root element
    ''' MailJobOrderData rather than the class name.
    ''' </summary>
    <Serializable()>
    <XmlRoot("MailJobOrderData")>
    Public Class MailJobStatusMailContentData
        'Auftragsnummer
        Private m_orderNoRep As String = ""
        ''' <summary>
        ''' Auftragsnummer inkl. Positionsnummer (41051492-001)
        ''' </summary>
        <XmlElement("OrderNoRep")>
        Public Property OrderNoRep() As String
            Get
                Return m_orderNoRep
            End Get
            Set(value As String)
                m_orderNoRep = value
            End Set
        End Property

        ''' <summary>
        ''' Typed store for the year. XmlIgnore on OrderYear and XmlElement on OrderYearStr mean
        ''' only the string form appears in the XML, and both properties read and write this one
        ''' field.
        ''' </summary>
        Private m_orderYear As Int64 = 0
        ''' <summary>
        ''' Auftragsjahr
        ''' </summary>
        <XmlIgnore()>
        Public Property OrderYear() As Int64
            Get
                Return m_orderYear
            End Get
            Set(value As Int64)
                m_orderYear = value
            End Set
        End Property
        <XmlElement("OrderYear")>
        Public Property OrderYearStr() As String
            Get
                Return m_orderYear.ToString()
            End Get
            Set(value As String)
                ' TryParse writes straight into the field: "42" gives 42, while empty or
                ' non-numeric text such as "abc" sets it to 0 instead of keeping the earlier
                ' value.
                Int64.TryParse(value, m_orderYear)
            End Set
        End Property

        Private m_orderOfferType As String = ""
        <XmlElement("OrderOfferType")>
        Public Property OrderOfferType() As String
            Get
                Return m_orderOfferType
            End Get
            Set(value As String)
                m_orderOfferType = value
            End Set
        End Property

        Private m_orderSerialNo As Int64 = 0
        ''' <summary>
        ''' Auftragsserinnummer
        ''' </summary>
        <XmlIgnore()>
        Public Property OrderSerialNo() As Int64
            Get
                Return m_orderSerialNo
            End Get
            Set(value As Int64)
                m_orderSerialNo = value
            End Set
        End Property
        <XmlElement("OrderSerialNo")>
        Public Property OrderSerialNoStr() As String
            Get
                Return m_orderSerialNo.ToString()
            End Get
            Set(value As String)
                ' Same lenient parse as OrderYearStr: text that is not a whole number leaves the
                ' serial number at 0.
                Int64.TryParse(value, m_orderSerialNo)
            End Set
        End Property

        Private m_deleted As Boolean = False
        ''' <summary>
        ''' Auftragsdeleted
        ''' </summary>
        <XmlIgnore()>
        Public Property Deleted() As Boolean
            Get
                Return m_deleted
            End Get
            Set(value As Boolean)
                m_deleted = value
            End Set
        End Property
        <XmlElement("Deleted")>
        Public Property DeletedStr() As String
            Get
                ' IIf returns an Object holding the integer 1 or 0, which is converted to the
                ' string "1" or "0" for the Deleted element.
                Return IIf(m_deleted, 1, 0)
            End Get
            Set(value As String)
                ' Only the exact text "1" counts as deleted; "true", "0", " 1" or any other value
                ' set the flag to False.
                m_deleted = value.Equals("1")
            End Set
        End Property

        'Status-Nummer
        Private m_statusCode As String = ""
        <XmlElement("StatusCode")>
        Public Property StatusCode() As String
            Get
                Return m_statusCode
            End Get
            Set(value As String)
                m_statusCode = value
            End Set
        End Property
        'Status-Bezeichnung
        Private m_statusDescription As String = ""
        <XmlElement("StatusDescription")>
        Public Property StatusDescription() As String
            Get
                Return m_statusDescription
            End Get
            Set(value As String)
                m_statusDescription = value
            End Set
        End Property

        'Vorlage
        Private m_templateFile As String = ""
        ''' <summary>
        ''' Vorlagename
        ''' </summary>
        <XmlElement("TemplateFile")>
        Public Property TemplateFile() As String
            Get
                Return m_templateFile
            End Get
            Set(value As String)
                m_templateFile = value
            End Set
        End Property

        ''' <summary>
        ''' Initialised to the construction time, so an object read from XML without an EntryDate
        ''' element carries the moment it was created rather than an empty date.
        ''' </summary>
        Private m_entryDate As DateTime = Now
        ''' <summary>
        ''' Eingabedatum
        ''' </summary>
        <XmlIgnore()>
        Public Property EntryDate() As DateTime
            Get
                Return m_entryDate
            End Get
            Set(value As DateTime)
                m_entryDate = value
            End Set
        End Property
        <XmlElement("EntryDate")>
        Public Property EntryDateStr() As String
            Get
                ' Written day first with dots and a 24-hour clock, the form the de-DE parse in the
                ' setter reads back, so the value round-trips to the second.
                Return m_entryDate.ToString("dd.MM.yyyy HH:mm:ss")
            End Get
            Set(value As String)
                ' Read in the German form it is written in, day first with dots and a 24-hour
                ' clock, whatever the machine's culture. On failure the field becomes
                ' DateTime.MinValue, not the default Now.
                DateTime.TryParse(value, Globalization.CultureInfo.GetCultureInfo("de-DE"), Globalization.DateTimeStyles.None, m_entryDate)
            End Set
        End Property

        ''' <summary>
        ''' Typed store handled like OrderYear: only SubCompanyNoStr appears in the XML, and
        ''' non-numeric text read from it yields 0.
        ''' </summary>
        Private m_subCompanyNo As Int64 = 0
        ''' <summary>
        ''' SubCompanyNo
        ''' </summary>
        <XmlIgnore()>
        Public Property SubCompanyNo() As Int64
            Get
                Return m_subCompanyNo
            End Get
            Set(value As Int64)
                m_subCompanyNo = value
            End Set
        End Property
        <XmlElement("SubCompanyNo")>
        Public Property SubCompanyNoStr() As String
            Get
                Return m_subCompanyNo.ToString()
            End Get
            Set(value As String)
                Int64.TryParse(value, m_subCompanyNo)
            End Set
        End Property

        Private m_languageCode As String = ""
        ''' <summary>
        ''' Sprachcode
        ''' </summary>
        <XmlElement("LanguageCode")>
        Public Property LanguageCode() As String
            Get
                Return m_languageCode
            End Get
            Set(value As String)
                m_languageCode = value
            End Set
        End Property

        Private m_salutation As String = ""
        ''' <summary>
        ''' Anrede
        ''' </summary>
        <XmlElement("Salutation")>
        Public Property Salutation() As String
            Get
                Return m_salutation
            End Get
            Set(value As String)
                m_salutation = value
            End Set
        End Property

        'Auftragsbeschreibung
        Private m_jobDescription As String = ""
        <XmlElement("JobDescription")>
        Public Property JobDescription() As String
            Get
                Return m_jobDescription
            End Get
            Set(value As String)
                m_jobDescription = value
            End Set
        End Property

        Private m_customerOrderNo As String = ""
        ''' <summary>
        ''' Bestellnummer
        ''' </summary>
        <XmlElement("CustomerOrderNo")>
        Public Property CustomerOrderNo() As String
            Get
                Return m_customerOrderNo
            End Get
            Set(value As String)
                m_customerOrderNo = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to the construction time like EntryDate, so a missing CustomerOrderDate element
        ''' leaves the creation moment in place.
        ''' </summary>
        Private m_customerOrderDate As DateTime = Now
        ''' <summary>
        ''' Bestelldatum
        ''' </summary>
        <XmlIgnore()>
        Public Property CustomerOrderDate() As DateTime
            Get
                Return m_customerOrderDate
            End Get
            Set(value As DateTime)
                m_customerOrderDate = value
            End Set
        End Property
        <XmlElement("CustomerOrderDate")>
        Public Property CustomerOrderDateStr() As String
            Get
                ' Only the date part is written, so a value read back from XML has its time at
                ' midnight even if the in-memory value carried a time of day.
                Return m_customerOrderDate.ToString("dd.MM.yyyy")
            End Get
            Set(value As String)
                ' Parsed with de-DE rules like EntryDateStr, so a dotted day-first date is read
                ' correctly; text that cannot be parsed leaves DateTime.MinValue, not Now.
                DateTime.TryParse(value, Globalization.CultureInfo.GetCultureInfo("de-DE"), Globalization.DateTimeStyles.None, m_customerOrderDate)
            End Set
        End Property

        Private m_recipientEmail As String = ""
        ''' <summary>
        ''' Empfängermail (Das Feld wird nur übergeben wenn es dieses äüberschreibt, normal geht die Mail an die im Auftrag hinterlegte Mailadresse)
        ''' </summary>
        <XmlElement("RecipientEmail")>
        Public Property RecipientEmail() As String
            Get
                Return m_recipientEmail
            End Get
            Set(value As String)
                m_recipientEmail = value
            End Set
        End Property

        'Zuständiger MA
        Private m_userCode As String = ""
        <XmlElement("UserCode")>
        Public Property UserCode() As String
            Get
                Return m_userCode
            End Get
            Set(value As String)
                m_userCode = value
            End Set
        End Property
        Private m_userName As String = ""
        <XmlElement("UserName")>
        Public Property UserName() As String
            Get
                Return m_userName
            End Get
            Set(value As String)
                m_userName = value
            End Set
        End Property
        Private m_userEmail As String = ""
        <XmlElement("UserEmail")>
        Public Property UserEmail() As String
            Get
                Return m_userEmail
            End Get
            Set(value As String)
                m_userEmail = value
            End Set
        End Property
        Private m_userPhone As String = ""
        <XmlElement("UserPhone")>
        Public Property UserPhone() As String
            Get
                Return m_userPhone
            End Get
            Set(value As String)
                m_userPhone = value
            End Set
        End Property

        Private m_deliveryAddressFull As String = ""
        ''' <summary>
        ''' Lieferadresse
        ''' </summary>
        <XmlElement("DeliveryAddressFull")>
        Public Property DeliveryAddressFull() As String
            Get
                Return m_deliveryAddressFull
            End Get
            Set(value As String)
                m_deliveryAddressFull = value
            End Set
        End Property

        Private m_deadlineDescription As String = ""
        ''' <summary>
        ''' Terminbezeichnung (Status, Soll, Ist) oder Bezeichnung (Plan, Soll, Ist)
        ''' </summary>
        <XmlElement("DeadlineDescription")>
        Public Property DeadlineDescription() As String
            Get
                Return m_deadlineDescription
            End Get
            Set(value As String)
                m_deadlineDescription = value
            End Set
        End Property

        ''' <summary>
        ''' Typed store for the reminder step; as with the other Int64 fields, the XML carries it
        ''' through ReminderStepStr and unparsable text becomes 0.
        ''' </summary>
        Private m_reminderStep As Int64 = 0
        ''' <summary>
        ''' Stufe bei Mahnungen
        ''' </summary>
        <XmlIgnore()>
        Public Property ReminderStep() As Int64
            Get
                Return m_reminderStep
            End Get
            Set(value As Int64)
                m_reminderStep = value
            End Set
        End Property
        <XmlElement("ReminderStep")>
        Public Property ReminderStepStr() As String
            Get
                Return m_reminderStep.ToString()
            End Get
            Set(value As String)
                Int64.TryParse(value, m_reminderStep)
            End Set
        End Property

        'Ansprechpartner
        Private m_cpName1 As String = ""
        <XmlElement("ContactPersonName1")>
        Public Property CPName1() As String
            Get
                Return m_cpName1
            End Get
            Set(value As String)
                m_cpName1 = value
            End Set
        End Property
        Private m_cpName2 As String = ""
        <XmlElement("ContactPersonName2")>
        Public Property CPName2() As String
            Get
                Return m_cpName2
            End Get
            Set(value As String)
                m_cpName2 = value
            End Set
        End Property
        Private m_cpEmail As String = ""
        <XmlElement("ContactPersonEmail")>
        Public Property CPEmail() As String
            Get
                Return m_cpEmail
            End Get
            Set(value As String)
                m_cpEmail = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty list, so Positions is not Nothing unless a caller assigns Nothing.
        ''' The XmlArray attributes produce one Positions element wrapping a Position element per
        ''' entry.
        ''' </summary>
        Private m_positions As New List(Of MailJobStatusMailContentPosData)
        ''' <summary>
        ''' Liste mit den Auftragspositionen
        ''' </summary>
        <XmlArray("Positions"), XmlArrayItem(GetType(MailJobStatusMailContentPosData), ElementName:="Position")>
        Public Property Positions() As List(Of MailJobStatusMailContentPosData)
            Get
                Return m_positions
            End Get
            Set(value As List(Of MailJobStatusMailContentPosData))
                m_positions = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' One order line, serialized here as a Position item of the parent's Positions list, so it
    ''' needs no XmlRoot of its own.
    ''' </summary>
    Public Class MailJobStatusMailContentPosData
        Private m_articleCode As String = ""
        ''' <summary>
        ''' Artikel-Nr
        ''' </summary>
        <XmlElement("ArticleCode")>
        Public Property ArticleCode() As String
            Get
                Return m_articleCode
            End Get
            Set(value As String)
                m_articleCode = value
            End Set
        End Property

        Private m_articleName As String = ""
        ''' <summary>
        ''' Artikel-Name
        ''' </summary>
        <XmlElement("ArticleName")>
        Public Property ArticleName() As String
            Get
                Return m_articleName
            End Get
            Set(value As String)
                m_articleName = value
            End Set
        End Property

        Private m_quantity As Double = 0.0
        ''' <summary>
        ''' Bestellmenge (ev. auch mit Mengeneinheit??)
        ''' </summary>
        <XmlIgnore()>
        Public Property Quantity() As Double
            Get
                Return m_quantity
            End Get
            Set(value As Double)
                m_quantity = value
            End Set
        End Property
        <XmlElement("Quantity")>
        Public Property QuantityStr() As String
            Get
                ' ToString uses the current thread culture, so the decimal separator written
                ' depends on the machine that writes the file.
                Return m_quantity.ToString()
            End Get
            Set(value As String)
                ' Double.TryParse also follows the current culture and accepts group separators.
                ' Text "2,5" is read as 2.5 under a comma-decimal culture but as 25 under one
                ' where the comma groups thousands; unparsable text gives 0.
                Double.TryParse(value, m_quantity)
            End Set
        End Property

        Private m_deliveryNoteQuantity As Double = 0.0
        ''' <summary>
        ''' Liefermenge (ev. auch mit Mengeneinheit??)
        ''' </summary>
        <XmlIgnore()>
        Public Property DeliveryNoteQuantity() As Double
            Get
                Return m_deliveryNoteQuantity
            End Get
            Set(value As Double)
                m_deliveryNoteQuantity = value
            End Set
        End Property
        <XmlElement("LSQuantity")>
        Public Property DeliveryNoteQuantityStr() As Double
            Get
                Return m_deliveryNoteQuantity.ToString()
            End Get
            Set(value As Double)
                Double.TryParse(value, m_deliveryNoteQuantity)
            End Set
        End Property
    End Class
End Namespace
