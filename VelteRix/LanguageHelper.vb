''' <summary>
''' Looks up text for a language resource by passing its integer value to an injected function, or
''' returns the enum member's name when no function was supplied.
''' </summary>
Public Class LanguageHelper
  Private m_GetResource As Func(Of Integer, String)

  Sub New(GetResourceSet As Func(Of Integer, String))
    m_GetResource = GetResourceSet
  End Sub

  Function GetResource(lngResource As EmailReminderLanguageResource) As String
    If m_GetResource IsNot Nothing Then
      Return m_GetResource.Invoke(lngResource)
    Else
      Return lngResource.ToString
    End If
  End Function
End Class
