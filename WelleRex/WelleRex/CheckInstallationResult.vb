Namespace WelleRex
''' <summary>
''' Result file read by DRARODORInstallationChecker. Flags arrive as text and only the exact value
''' "1" counts as true; edition and ActiveGlobals entries must parse as integers or are ignored.
''' </summary>
Public Class CheckInstallationResult
    <Xml.Serialization.XmlElement("InstallationComplete")>
    Public Property InstallationComplete() As String

    <Xml.Serialization.XmlElement("AddInAllowed")>
    Public Property AddInAllowed() As String

    <Xml.Serialization.XmlElement("InquiryAllowed")>
    Public Property InquiryAllowed() As String

    <Xml.Serialization.XmlElement("NewsletterAllowed")>
    Public Property NewsletterAllowed() As String

    <Xml.Serialization.XmlElement("ArchiveAllowed")>
    Public Property ArchiveAllowed() As String

    <Xml.Serialization.XmlElement("LanguageId")>
    Public Property LanguageId() As String

    <Xml.Serialization.XmlElement("ServerPath")>
    Public Property ServerPath() As String

    <Xml.Serialization.XmlElement("DrarodorUserId")>
    Public Property DrarodorUserId() As String

    <Xml.Serialization.XmlElement("DrarodorUserName")>
    Public Property DrarodorUserName() As String

    <Xml.Serialization.XmlElement("DrarodorEdition")>
    Public Property DrarodorEdition() As String

    <Xml.Serialization.XmlArray("ActiveGlobals")>
    <Xml.Serialization.XmlArrayItem("ActiveGlobal")>
    Public Property ActiveGlobals() As List(Of String)

End Class
End Namespace
