' Data classes that XmlSerializer maps to and from XML, with the element names set by their
' attributes. LanguageAskData pairs a result file path with a list of integer resource ids.
' LanguageResultData holds a list of id/text pairs as LanguageResultResource items.
' LanguageResourceData holds a date, a language string and id/text pairs as LanguageResource
' items, and converts to and from Dictionary(Of Integer, String).
Namespace WelleRex

Public Class LanguageAskData

    ''' <summary>
    ''' XmlSerializer requires this parameterless constructor. It starts with an empty path and an
    ''' empty id list rather than Nothing.
    ''' </summary>
    Public Sub New()
        m_resultFilePath = ""
        m_resourceIds = New List(Of Integer)
    End Sub

    ''' <summary>
    ''' The constructor keeps the caller's list itself, not a copy, so later changes to that list
    ''' show up here.
    ''' </summary>
    Public Sub New(resultFilePathSet As String, resourceIdsSet As List(Of Integer))
        m_resultFilePath = resultFilePathSet
        m_resourceIds = resourceIdsSet
    End Sub

    Private m_resultFilePath As String
    Private m_resourceIds As List(Of Integer)

    <Xml.Serialization.XmlElement("ResultFilePath")>
    Public Property ResultFilePath As String
        Get
            Return m_resultFilePath
        End Get
        Set(value As String)
            m_resultFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Serialized as one ResourcesIds element wrapping one ResourcesId element per id.
    ''' </summary>
    <Xml.Serialization.XmlArray("ResourcesIds")>
    <Xml.Serialization.XmlArrayItem("ResourcesId")>
    Public Property ResourcesIds As List(Of Integer)
        Get
            Return m_resourceIds
        End Get
        Set(value As List(Of Integer))
            m_resourceIds = value
        End Set
    End Property

End Class

Public Class LanguageResultData

    Private m_resources As List(Of LanguageResultResource)

    <Xml.Serialization.XmlArray("Resources")>
    <Xml.Serialization.XmlArrayItem("Resource")>
    Public Property Resources As List(Of LanguageResultResource)
        Get
            Return m_resources
        End Get
        Set(value As List(Of LanguageResultResource))
            m_resources = value
        End Set
    End Property

    ''' <summary>
    ''' Creating the list here means every new instance, including one deserialized from XML that
    ''' has no Resources element, starts with an empty list instead of Nothing.
    ''' </summary>
    Public Sub New()
        m_resources = New List(Of LanguageResultResource)
    End Sub

End Class

''' <summary>
''' There is no constructor, so ResourceId starts at 0 and ResourceText at Nothing until they are
''' set.
''' </summary>
Public Class LanguageResultResource


    Private m_resourceId As Integer
    Private m_resourceText As String

    <Xml.Serialization.XmlElement("Id")>
    Public Property ResourceId As Integer
        Get
            Return m_resourceId
        End Get
        Set(value As Integer)
            m_resourceId = value
        End Set
    End Property

    <Xml.Serialization.XmlElement("Text")>
    Public Property ResourceText As String
        Get
            Return m_resourceText
        End Get
        Set(value As String)
            m_resourceText = value
        End Set
    End Property

End Class

Public Class LanguageResource

    ''' <summary>
    ''' Parameterless constructor needed by XmlSerializer.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(idSet As Integer, textSet As String)
        Id = idSet
        Text = textSet
    End Sub

    <Xml.Serialization.XmlElement("Id")>
    Public Property Id As Integer

    <Xml.Serialization.XmlElement("Text")>
    Public Property Text As String

End Class

Public Class LanguageResourceData

    <Xml.Serialization.XmlElement("AddInDate")>
    Public Property AddInDate As Date

    <Xml.Serialization.XmlElement("Language")>
    Public Property Language As String

    <Xml.Serialization.XmlArray("Resources")>
    <Xml.Serialization.XmlArrayItem("Resource")>
    Public Property Resources As List(Of LanguageResource)

    ''' <summary>
    ''' Leaves Resources as Nothing, and GetDictionary needs Resources to be set.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Adds one LanguageResource per dictionary entry, in the dictionary's enumeration order. A
    ''' Nothing dictionary gives an empty list. Dictionary keys are unique, so the list starts with
    ''' distinct ids.
    ''' </summary>
    Public Sub New(addInDateSet As Date, languageSet As String, resourcesSet As Dictionary(Of Integer, String))
        AddInDate = addInDateSet
        Language = languageSet
        Resources = New List(Of LanguageResource)
        If resourcesSet IsNot Nothing Then
            For Each key As Integer In resourcesSet.Keys
                Resources.Add(New LanguageResource(key, resourcesSet(key)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' This reverses the dictionary constructor: building from {1:"A", 2:"B"} and calling this
    ''' returns the same two pairs. Dictionary.Add throws ArgumentException if Resources holds the
    ''' same Id twice, for example after deserializing XML that repeats an Id.
    ''' </summary>
    Friend Function GetDictionary() As Dictionary(Of Integer, String)
        Dim res As New Dictionary(Of Integer, String)
        For Each resource As LanguageResource In Resources
            res.Add(resource.Id, resource.Text)
        Next
        Return res
    End Function

End Class

End Namespace
