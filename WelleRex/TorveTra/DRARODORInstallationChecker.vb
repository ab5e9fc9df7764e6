' Decides whether the add-in may run and which features are enabled. It asks an external messenger
' process and parses the text file that process leaves in LocalTempPath. CheckInstallation first
' resets every flag and the server path. It then calls CheckDRARODOR only if both helper
' executables exist under LocalPath. LanguageId keeps the caller's value unless the file supplies
' one.
Namespace TorveTra
Public Class DRARODORInstallationChecker

    Public Sub CheckInstallation(ByRef InstallationComplete As Boolean, ByRef AddInAllowed As Boolean, ByRef InquiryAllowed As Boolean, ByRef NewsletterAllowed As Boolean, ByRef ArchiveAllowed As Boolean, ByRef LanguageId As String, ByRef DrarodorServerPath As String, ByVal LayoutParameter As String)
        AddInAllowed = False
        InstallationComplete = False
        InquiryAllowed = False
        NewsletterAllowed = False
        ArchiveAllowed = False
        DrarodorServerPath = ""
        If CheckCallTools() Then
            Call CheckDRARODOR(InstallationComplete, AddInAllowed, InquiryAllowed, NewsletterAllowed, ArchiveAllowed, LanguageId, DrarodorServerPath, LayoutParameter)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when both DRARODORMessageVonEmail.exe and DRARODORAnfrageEmail.exe exist
    ''' in LocalPath; the second is checked only after the first is found.
    ''' </summary>
    Private Function CheckCallTools() As Boolean
        Dim ResultValue As Boolean = False

        Dim path As String = DRARODORGlobalsHelper.DRARODOR.LocalPath & "\DRARODORMessageVonEmail.exe"

        If My.Computer.FileSystem.FileExists(path) Then
            path = DRARODORGlobalsHelper.DRARODOR.LocalPath & "\DRARODORAnfrageEmail.exe"
            If My.Computer.FileSystem.FileExists(path) Then
                ResultValue = True
            End If
        End If

        Return ResultValue
    End Function


    Private Sub CheckDRARODOR(ByRef InstallationComplete As Boolean, ByRef AddInAllowed As Boolean, ByRef InquiryAllowed As Boolean, ByRef NewsletterAllowed As Boolean, ByRef ArchiveAllowed As Boolean, ByRef LanguageId As String, ByRef DrarodorServerPath As String, ByVal LayoutParameter As String)

        ' Each failing statement is skipped and errors are not passed to the caller, so an
        ' unreadable or partial file leaves the flags as far as they were set.
        On Error Resume Next

        Dim ReturnFile As String = DRARODORGlobalsHelper.DRARODOR.LocalTempPath & "\DRARODOROutlookPlugInDRARODORCheck.txt"

        If System.IO.Directory.Exists(DRARODORGlobalsHelper.DRARODOR.LocalTempPath) Then

            ' A file left from an earlier run is removed so that only the messenger's fresh answer
            ' is parsed.
            If System.IO.File.Exists(ReturnFile) Then
                System.IO.File.Delete(ReturnFile)
            End If


            ' The file is checked right after this call returns, so only what the messenger has
            ' written by then is parsed.
            Call DRARODORGlobalsHelper.DRARODOR.StartDRARODORMessenger("/checkDRARODORInstallation", LayoutParameter, True)

            If System.IO.File.Exists(ReturnFile) Then

                Dim ReadString As String = System.IO.File.ReadAllText(ReturnFile)

                If Len(ReadString) > 0 Then


                    ' Keys are matched as case-insensitive substrings anywhere in the file, and
                    ' each feature flag below also requires InstallationComplete.
                    If InStr(ReadString, "DRARODORInst = 1", CompareMethod.Text) > 0 Then
                        InstallationComplete = True
                    End If

                    If InstallationComplete And InStr(ReadString, "AddIn = 1", CompareMethod.Text) > 0 Then
                        AddInAllowed = True
                    End If

                    If InstallationComplete And InStr(ReadString, "Inquiry = 1", CompareMethod.Text) > 0 Then
                        InquiryAllowed = True
                    End If

                    If InstallationComplete And InStr(ReadString, "Newsletter = 1", CompareMethod.Text) > 0 Then
                        NewsletterAllowed = True
                    End If

                    If InstallationComplete And InStr(ReadString, "Archive = 1", CompareMethod.Text) > 0 Then
                        ArchiveAllowed = True
                    End If


                    If InStr(ReadString, "Language = ") > 0 Then
                        ' Takes everything after the key to the end of the file, trims spaces and
                        ' keeps the first two characters. For example, "Language = DE" followed by
                        ' a line break and more lines gives "DE". Fewer than two characters leave
                        ' LanguageId unchanged.
                        Dim tempLanguageId As String = Trim(Mid(ReadString, InStr(ReadString, "Language = ") + Len("Language = ")))
                        If Len(tempLanguageId) >= 2 Then
                            LanguageId = Left(tempLanguageId, 2)
                        End If

                    End If

                    If InStr(ReadString, "ServerPath = ") > 0 Then
                        ' Starts at the key, cuts at the first CRLF, then keeps the trimmed text
                        ' after the first "=". So "ServerPath = D:\Data" yields "D:\Data", and an
                        ' "=" inside the path itself is kept.
                        Dim tempDrarodorServerPath As String = Mid(ReadString, InStr(ReadString, "ServerPath = "))


                        If InStr(tempDrarodorServerPath, vbCrLf) > 0 Then
                            tempDrarodorServerPath = Trim(Left(tempDrarodorServerPath, InStr(tempDrarodorServerPath, vbCrLf) - 1))
                        End If

                        tempDrarodorServerPath = Trim(Mid(tempDrarodorServerPath, InStr(tempDrarodorServerPath, "=") + 1))

                        ' The path is taken only if that directory exists; otherwise
                        ' DrarodorServerPath stays empty, as CheckInstallation set it.
                        If (My.Computer.FileSystem.DirectoryExists(tempDrarodorServerPath)) Then
                            DrarodorServerPath = tempDrarodorServerPath
                        End If
                    End If

                End If
            End If

            ' The answer file is deleted after parsing so that a later check cannot read it again.
            If System.IO.File.Exists(ReturnFile) Then
                System.IO.File.Delete(ReturnFile)
            End If

        End If

    End Sub
End Class
End Namespace
