' Pairs a resource identifier with its default-language text; the constructor and SetResource
' always assign both together, and the read-only properties expose them.
Namespace WelleRex
Public Class COADefaultLanguageResource
    Private _ResourceId As String
    Private _DefaultLanguageString As String
    Sub New(ByVal RsId As String, LanguageString As String)
        _ResourceId = RsId
        _DefaultLanguageString = LanguageString
    End Sub
    ''' <summary>
    ''' Overwrites both values in place, so one instance can be reused for another resource.
    ''' </summary>
    Public Sub SetResource(ByVal RsId As String, LanguageString As String)
        _ResourceId = RsId
        _DefaultLanguageString = LanguageString
    End Sub
    Public ReadOnly Property ResourceId() As String
        Get
            Return _ResourceId
        End Get
    End Property
    Public ReadOnly Property DefaultLanguageString() As String
        Get
            Return _DefaultLanguageString
        End Get
    End Property

End Class
End Namespace
