' Maps a JSON translation response for Newtonsoft.Json; with OptIn only the attributed properties
' bind: a translations array whose entries carry text and detected source language.
Imports Newtonsoft.Json

Namespace WelleRex
<JsonObject(MemberSerialization.OptIn)>
Public Class DeeplResult
    <JsonProperty("translations")>
    Public Property Translations As List(Of DeeplResultTranslation)

End Class

<JsonObject(MemberSerialization.OptIn)>
Public Class DeeplResultTranslation
    <JsonProperty("detected_source_language")>
    Public Property DetectedSourceLanguage As String

    <JsonProperty("text")>
    Public Property Text As String
End Class
End Namespace
