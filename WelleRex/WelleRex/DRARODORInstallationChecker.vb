' Checks that the helper programs exist, then has the messenger write a result file and loads its
' flags, paths, user, edition and globals into the shared DrarodorApp settings. CheckInstallation
' first resets those values, so any early exit leaves them at the defaults. CheckCallTools decides
' whether CheckDRARODOR runs at all. CheckDRARODOR deletes any old result file, starts the
' messenger, polls for the new file, deserializes it through CheckInstallationResult and deletes
' it again. Errors inside CheckDRARODOR are logged and not rethrown.
Namespace WelleRex
''' <summary>
''' Asks the helper program for the installation status and copies the answer into DrarodorApp.
''' </summary>
Public Class DRARODORInstallationChecker
    Public Sub CheckInstallation()
        DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckInstallation: start", 20300)

        ' These resets run before any check, so missing tools, a missing temp folder or an
        ' unreadable result all end with features off and edition Unknown. LanguageId is not reset
        ' here, so it keeps its previous value in those cases.
        DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.AddInAllowed = False
        DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.InstallationComplete = False
        DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.InquiryAllowed = False
        DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.NewsletterAllowed = False
        DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.ArchiveAllowed = False
        DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.DrarodorServerPath = ""
        DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.UserId = ""
        DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.UserName = ""
        DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.Edition = DRARODORVersionEdition.Unknown
        DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.ActiveGlobals = New List(Of Integer)

        'DRARODORMessenger vorhanden ?
        If CheckCallTools() Then

            'DRARODOR vorhanden ?
            CheckDRARODOR()
            ' Set whenever both helper programs exist, even if the result file was never read,
            ' because CheckDRARODOR catches every error itself.
            DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.LastCheckDate = Now.Date

        End If

        DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckInstallation: End", 20309)

    End Sub
    ''' <summary>
    ''' True only if both helper programs exist in DrarodorLocalPath; the second is checked only when
    ''' the first is found.
    ''' </summary>
    Private Function CheckCallTools() As Boolean

        ' Starts False, so a missing first or second program returns False.
        Dim ToolsAvailable As Boolean = False
        Dim ToolFile As String

        DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckCallTools: start", 20310)
        '***** Prüfen, ob die Programme noch vorhanden sind
        ToolFile = DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.DrarodorLocalPath & "\DRARODORMessageVonEmail.exe"

        If My.Computer.FileSystem.FileExists(ToolFile) Then
            DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog(String.Format("DRARODORInstallationChecker.CheckCallTools: {0} vorhanden", ToolFile), 20311)
            '***** Prüfen, ob die Programme noch vorhanden sind
            ToolFile = DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.DrarodorLocalPath & "\DRARODORAnfrageEmail.exe"

            If My.Computer.FileSystem.FileExists(ToolFile) Then
                DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog(String.Format("DRARODORInstallationChecker.CheckCallTools: {0} vorhanden", ToolFile), 20312)
                ToolsAvailable = True
            End If

        End If

        DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckCallTools: start", 20319)

        Return ToolsAvailable

    End Function
    ''' <summary>
    ''' Runs the messenger and reads its answer. If DRARODORLocalTempPath does not exist, nothing
    ''' happens and the reset defaults remain.
    ''' </summary>
    Private Sub CheckDRARODOR()
        Dim ResultFile As String
        Dim i As Long
        Dim xmlSerializer As Xml.Serialization.XmlSerializer
        Dim myFileStream As IO.FileStream = Nothing
        Dim CheckCDHEResults As CheckInstallationResult
        Dim EditionInt As Integer

        Try
            DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckDRARODOR: start", 20320)
            'DRARODOR vorhanden ?
            ResultFile = DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.DRARODORLocalTempPath & "\DRARODOROutlookPlugInDRARODORCheck.xml"
            DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog(String.Format("DRARODORInstallationChecker.CheckDRARODOR: Rückgabedatei: {0}", ResultFile), 20321)
            If IO.Directory.Exists(DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.DRARODORLocalTempPath) Then
                'Ergebnisdatei löschen, wenn noch vorhanden
                If IO.File.Exists(ResultFile) Then
                    ' The old file is removed first, so the polling below cannot pick up an answer
                    ' left over from an earlier run.
                    IO.File.Delete(ResultFile)
                End If

                DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckDRARODOR: Vor StartDRARODORMessenger", 20322)
                'DRARODORMessenger starten, um den DRARODOR-Status zu ermitteln
                DRARODORGlobalsHelper.DRARODORGlob.StartDRARODORMessenger("/checkDRARODORInstallation", String.Format("/outlook_layout /result_file_path:""{0}""", ResultFile), True, False)
                DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckDRARODOR: Nach StartDRARODORMessenger", 20323)

                i = 0
                ' Polls at most 50 times with a 50 ms sleep each, so it gives up after about 2.5
                ' seconds plus logging time. Each miss writes a log line.
                While Not IO.File.Exists(ResultFile) And i < 50
                    i += 1
                    DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog(String.Format("DRARODORInstallationChecker.CheckDRARODOR: Rückgabedatei: {0} existiert nicht", ResultFile), 20324)
                    Threading.Thread.Sleep(50)
                End While

                ' If the file never appeared, nothing is read and the defaults from
                ' CheckInstallation stay in place.
                If IO.File.Exists(ResultFile) Then
                    DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog(String.Format("DRARODORInstallationChecker.CheckDRARODOR: Rückgabedatei: {0} existiert", ResultFile), 20325)
                    i = 0
                    ' Up to 10 read attempts. A failed open or parse is caught below and the loop
                    ' tries again at once, with no pause between attempts.
                    While i < 10
                        i += 1
                        Try
                            DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckDRARODOR: Vor Deserialize", 20326)
                            ' The file's root element is CheckDrarodorResults, not the class name,
                            ' so the root must be given here.
                            xmlSerializer = New Xml.Serialization.XmlSerializer(GetType(CheckInstallationResult), New Xml.Serialization.XmlRootAttribute("CheckDrarodorResults"))
                            myFileStream = New IO.FileStream(ResultFile, IO.FileMode.Open)
                            CheckCDHEResults = CType(xmlSerializer.Deserialize(myFileStream), CheckInstallationResult)
                            myFileStream.Close()
                            DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckDRARODOR: Nach Deserialize", 20327)

                            If CheckCDHEResults IsNot Nothing Then
                                ' Setting i to 20 makes the i < 10 condition fail after this pass,
                                ' ending the retries. If Deserialize returns Nothing, i is
                                ' unchanged and the loop tries again.
                                i = 20
                                DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckDRARODOR: Deserialize OK", 20330)

                                ' Each flag is the result of a string comparison. Only exactly "1"
                                ' gives True, while "true", " 1" or a missing element (Nothing)
                                ' give False.
                                DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.InstallationComplete = CheckCDHEResults.InstallationComplete = "1"
                                DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.AddInAllowed = CheckCDHEResults.AddInAllowed = "1"
                                DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.InquiryAllowed = CheckCDHEResults.InquiryAllowed = "1"
                                DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.NewsletterAllowed = CheckCDHEResults.NewsletterAllowed = "1"
                                DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.ArchiveAllowed = CheckCDHEResults.ArchiveAllowed = "1"
                                ' These strings are copied as read. A missing element leaves them
                                ' Nothing rather than empty.
                                DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.DrarodorServerPath = CheckCDHEResults.ServerPath
                                DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.UserId = CheckCDHEResults.DrarodorUserId
                                DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.UserName = CheckCDHEResults.DrarodorUserName
                                DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.LanguageId = CheckCDHEResults.LanguageId
                                ' The number is cast straight to DRARODORVersionEdition, for
                                ' example "2" becomes enum value 2. Text that does not parse
                                ' leaves Edition at Unknown.
                                If Integer.TryParse(CheckCDHEResults.DrarodorEdition, EditionInt) Then
                                    DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.Edition = CType(EditionInt, DRARODORVersionEdition)
                                End If
                                ' A fresh list replaces the earlier one, and EditionInt is reused
                                ' as the parse target. For example, entries "3", "x", "7" give [3,
                                ' 7].
                                DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.ActiveGlobals = New List(Of Integer)
                                If CheckCDHEResults.ActiveGlobals IsNot Nothing Then
                                    For Each DRARODORGlobal As String In CheckCDHEResults.ActiveGlobals
                                        If Integer.TryParse(DRARODORGlobal, EditionInt) Then
                                            DRARODORGlobalsHelper.DRARODORGlob.DrarodorApp.ActiveGlobals.Add(EditionInt)
                                        End If
                                    Next
                                End If
                            End If
                        Catch ex As Exception
                            ' The stream is closed here so the open handle does not block the next
                            ' attempt or the delete that follows.
                            If myFileStream IsNot Nothing Then
                                myFileStream.Close()
                            End If
                            Dim innerEx As Exception = ex
                            ' Logs the message of the exception and then of each nested inner
                            ' exception, from outer to inner.
                            While innerEx IsNot Nothing
                                DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckDRARODOR, Fehler: " & innerEx.Message, 20331)
                                innerEx = innerEx.InnerException
                            End While
                        End Try

                    End While

                End If

                'Ergebnisdatei löschen
                If IO.File.Exists(ResultFile) Then
                    ' The file is removed whether or not reading succeeded, so no result is left
                    ' for the next check.
                    IO.File.Delete(ResultFile)
                End If

            End If

        Catch ex As Exception
            ' Catches failures outside the retry loop, such as the deletes or starting the
            ' messenger. Values already copied before the failure stay set.
            Dim innerEx As Exception = ex
            While innerEx IsNot Nothing
                DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckDRARODOR, Fehler: " & innerEx.Message, 20328)
                innerEx = innerEx.InnerException
            End While
        End Try

        DRARODORGlobalsHelper.DRARODORGlob.WriteSystemLog("DRARODORInstallationChecker.CheckDRARODOR: Ende", 20329)

    End Sub

End Class

End Namespace
