' Keeps a process-wide log in two places: WriteSystemLog writes to the Windows Application event
' log under the source "WelleRex" and then to a user log file, while WriteLog writes to the file
' alone. File lines carry a round-trip timestamp, the text and the event id in parentheses. Before
' the first write to each new path, the file is deleted if it is over the size limit. Failures
' never reach callers.
Imports System.IO

Namespace WelleRex
Public Class LoggingHandling
    ''' <summary>
    ''' Once cleared, this instance makes no further event log attempts.
    ''' </summary>
    Private m_syslogRunning As Boolean = True
    Private m_userLogFilePath As String
    Private m_logfileSizeChecked As Boolean = False

    Public Sub New()
        m_syslogRunning = True
        m_userLogFilePath = ""
    End Sub

    Public Sub SetLogFilePath(logFilePathSet As String)
        m_userLogFilePath = logFilePathSet
        ' A new path gets its own size check on its next write.
        m_logfileSizeChecked = False
    End Sub

    Public Function GetLogFilePath() As String
        Return m_userLogFilePath
    End Function
    Public Sub WriteSystemLog(LogEntry As String, EventId As Integer)
        Try
            If m_syslogRunning Then
                If Not EventLog.SourceExists("WelleRex") Then
                    EventLog.CreateEventSource("WelleRex", "Application")
                End If
                EventLog.WriteEntry("WelleRex", LogEntry, EventLogEntryType.Information, EventId)
            End If
        Catch ex As Exception
            WriteLog("DRARODORGlobals.WriteSystemLog, Fehler beim System log schreiben: " & ex.Message, 40)
            ' A failed source lookup, creation or write turns off the event log for every later
            ' call, while file logging carries on.
            m_syslogRunning = False
        End Try

        Try
            If (Not String.IsNullOrWhiteSpace(m_userLogFilePath)) Then
                If m_logfileSizeChecked = False Then CeckLogFileSize()
                File.AppendAllText(m_userLogFilePath, Now.ToString("o") & " " & LogEntry & "(" & EventId.ToString & ")" & vbCrLf)
            End If
        Catch ex As Exception
            WriteLog("DRARODORGlobals.WriteSystemLog, Fehler beim System log schreiben: " & ex.Message, 41)
        End Try
    End Sub

    Public Sub WriteLog(LogEntry As String, EventId As Integer)
        Try
            If (Not String.IsNullOrWhiteSpace(m_userLogFilePath)) Then
                If m_logfileSizeChecked = False Then CeckLogFileSize()
                File.AppendAllText(m_userLogFilePath, Now.ToString("o") & " " & LogEntry & "(" & EventId.ToString & ")" & vbCrLf)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CeckLogFileSize()
        Try
            If String.IsNullOrWhiteSpace(m_userLogFilePath) = False Then
                If File.Exists(m_userLogFilePath) Then
                    Dim myFile As New System.IO.FileInfo(m_userLogFilePath)
                    ' A 2,500,000-byte file is deleted and AppendAllText creates it again; a file
                    ' of exactly 2,000,000 bytes is kept.
                    If myFile.Length > 2000000 Then File.Delete(m_userLogFilePath)
                End If
                m_logfileSizeChecked = True
            End If
        Catch ex As Exception
            ' The flag is set before WriteLog is called, because WriteLog would otherwise call
            ' this method again and recurse on each failure.
            m_logfileSizeChecked = True
            WriteLog("DRARODORGlobals.CeckLogFileSize, Fehler bei Konrolle der log Datei: " & ex.Message, 42)
        End Try
    End Sub

End Class
End Namespace
