''' <summary>
''' Baut die VelteRix-Helfer für die Tests; der Serverpfad ist ein eigener Temp-Ordner.
''' </summary>
Friend Module TestData

    Friend Function CreateHandling(serverPath As String) As EmailReminderSettingsHandling
        ' Both logging delegates do nothing, so the tests write no log.
        Dim logger As New LoggingHelper(Sub(text, id)
                                        End Sub, Sub(text, id)
                                                 End Sub)
        Return New EmailReminderSettingsHandling(New LanguageHelper(Nothing), logger, New PathesHelper With {.ServerPath = serverPath})
    End Function

    Friend Function NewServerPath() As String
        ' A new GUID folder per call keeps tests from seeing each other's reminders; nothing here
        ' deletes it.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "VelteRixTests_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(path)
        Return path
    End Function

End Module
