''' <summary>
''' Passes info and error messages, each with an event id, to the two delegates given at
''' construction. Neither delegate is checked for Nothing, so each must be set before its method
''' runs.
''' </summary>
Public Class LoggingHelper
  Public Const EmailSettingHandlingBaseEventId = 55000


  Private m_logInfo As Action(Of String, Integer)

  Private m_logError As Action(Of String, Integer)

  'Maybe worth developing into own interface of drarodor.logging??
  Sub New(LogInfoSet As Action(Of String, Integer), LogErrorSet As Action(Of String, Integer))
    m_logInfo = LogInfoSet
    m_logError = LogErrorSet
  End Sub

  Sub LogInfo(logText As String, eventId As Integer)
    m_logInfo.Invoke(logText, eventId)
  End Sub

  Friend Sub LogError(logText As String, eventId As Integer)
    m_logError.Invoke(logText, eventId)
  End Sub
End Class
