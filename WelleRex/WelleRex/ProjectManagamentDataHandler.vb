' Connects to a project-management REST API and attaches Outlook e-mails to its rows. Each
' instance method first calls ApiLogin, which posts the stored credentials once and caches the
' returned bearer token in m_token. Later calls send that token in the Authorization header. The
' two read methods clear the token and retry once when the server answers 401. Every operation
' reports a tuple with a success flag and a localized error text instead of throwing, and it logs
' each message in an exception's inner chain. The shared helper works without the API: it saves a
' mail to a temporary .msg file, encodes it with a header dictionary and places the text on the
' clipboard.
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports DRARODOR.Utils
Imports DRARODOR.WebCommunication
Imports Microsoft.Office.Interop
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace WelleRex
Public Class ProjectManagamentDataHandler

    Private Const c_subUrlLogin As String = "api/token/authenticate"
    ''' <summary>
    ''' The {0} placeholder in these relative paths is filled with m_scopeId through String.Format,
    ''' and the upload path also takes the row id as {1}. The read-rows and create-row paths are
    ''' identical and differ only by GET versus POST.
    ''' </summary>
    Private Const c_subUrlReadRowGroups As String = "api/projectManagement/{0}/rowGroup"
    Private Const c_subUrlReadRows As String = "api/projectManagement/{0}/row"
    Private Const c_subUrlCreateRow As String = "api/projectManagement/{0}/row"
    Private Const c_subUrlUploadAttachment As String = "api/projectManagement/{0}/Attachment/{1}/Upload"

    Private ReadOnly m_baseUrl As String


    Private m_userName As String = ""
    Private m_password As String = ""
    Private ReadOnly m_logFilePath As String


    ''' <summary>
    ''' An empty string means not logged in. ApiLogin fills the field, and it is cleared on a 401 so
    ''' that the next ApiLogin call requests a fresh token.
    ''' </summary>
    Private m_token As String = ""
    ''' <summary>
    ''' It is initialized to 1 and never reassigned here, so every request targets scope 1, e.g.
    ''' "api/projectManagement/1/row".
    ''' </summary>
    Private m_scopeId As Integer = 1


    ''' <summary>
    ''' A single caller is created in the constructor and reused for every request, so all calls
    ''' share its base URL and log file path.
    ''' </summary>
    Private m_arc As Communicator.ApiRestCaller = Nothing

    ''' <summary>
    ''' Only stores settings and builds the REST caller. No network traffic happens until the first
    ''' operation triggers ApiLogin.
    ''' </summary>
    Sub New(baseUrlSet As String, userNameSet As String, passwordSet As String, logfilePathSet As String)
        m_baseUrl = baseUrlSet
        m_userName = userNameSet
        m_password = passwordSet
        m_logFilePath = logfilePathSet

        m_arc = New DRARODOR.WebCommunication.Communicator.ApiRestCaller(m_baseUrl, True)
        m_arc.LogFilePath = m_logFilePath
    End Sub

    ''' <summary>
    ''' Returns at once with success when a token is cached, without checking whether the server
    ''' still accepts it. Otherwise it validates the credentials locally, posts them, and stores the
    ''' "token" field of the response. A 400 answer or an exception produces an error text. Any
    ''' other failure status, or a success without a "token" field, returns (False, "").
    ''' </summary>
    Private Function ApiLogin() As (isSuccess As Boolean, errorMsg As String)
        If Not String.IsNullOrWhiteSpace(m_token) Then Return (True, "")

        Dim success As Boolean = False
        Dim errorMsg As String = ""

        ' The credentials are checked before any request, so missing values never reach the
        ' server.
        If String.IsNullOrEmpty(m_userName) Then Return (False, DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorClearUser"))
        ' A password shorter than six characters is rejected locally: "abc12" (5 characters) fails
        ' here, while "abc123" is sent.
        If String.IsNullOrEmpty(m_password) OrElse m_password.Length < 6 Then Return (False, DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorShortPassword"))

        Try
            Dim arCall = New DRARODOR.WebCommunication.Data.ApiRestCallData()
            arCall.RelativeAddress = c_subUrlLogin
            arCall.HttpMethod = DRARODOR.WebCommunication.Data.ApiRestCallHttpMethod.Post

            'Daten als JSON zusammenstellen
            Dim jsonData = JsonConvert.SerializeObject(New Dictionary(Of String, String) From {
                {"username", m_userName},
                {"password", m_password}
            })
            ' The body is a JSON object of the form {"username":"...","password":"..."} sent as
            ' UTF-8 application/json.
            arCall.HttpContent = New StringContent(jsonData, System.Text.Encoding.UTF8, "application/json")


            Dim arResult = m_arc.DoApiRestCall(arCall)

            If IsNothing(arResult) = False Then
                If arResult.IsSuccessStatusCode Then
                    If Not IsNothing(arResult.Content) Then
                        ' .Result blocks the calling thread until the body is read, so this method
                        ' runs synchronously.
                        Dim jsonResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(arResult.Content.ReadAsStringAsync().Result)
                        Dim token As Object
                        If jsonResponse.TryGetValue("token", token) Then
                            m_token = CStr(token)
                            success = True
                        End If
                    End If
                ElseIf arResult.StatusCode = HttpStatusCode.BadRequest Then
                    errorMsg = DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorLogin") & "."
                End If
            End If

        Catch ex As Exception
            ' Each message in the exception chain is appended in turn. With an outer message "A"
            ' and inner "B", the text becomes the prefix, ": ", then " A." and " B.".
            errorMsg = DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorLogin") & ": "
            Dim ime = ex
            Do Until ime Is Nothing
                DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ApiLogin, Fehler:" & ime.Message, 43)
                errorMsg = $"{errorMsg} {ime.Message}."
                ime = ime.InnerException
            Loop
        End Try

        Return (success, errorMsg)

    End Function

    ''' <summary>
    ''' Logs in, loads all row groups of the scope sorted by Index, and assigns each group a display
    ''' image. The mayRecall parameter limits the 401 retry to a single extra attempt, because the
    ''' recursive call passes False.
    ''' </summary>
    Friend Function ReadRowGroups(Optional mayRecall As Boolean = True) As (success As Boolean, errorMsg As String, rowGroups As IEnumerable(Of ProjectManagementRowGroupModel))

        Dim errorMsg As String = ""
        Dim success As Boolean = False
        Dim rowGroups As List(Of ProjectManagementRowGroupModel) = Nothing

        Dim loginRes = ApiLogin()
        If loginRes.isSuccess = False Then Return (loginRes.isSuccess, loginRes.errorMsg, Nothing)

        Try
            Dim arCall = New DRARODOR.WebCommunication.Data.ApiRestCallData()
            arCall.RelativeAddress = String.Format(c_subUrlReadRowGroups, m_scopeId)
            arCall.HttpMethod = DRARODOR.WebCommunication.Data.ApiRestCallHttpMethod.Get
            arCall.AddHeader("Authorization", "Bearer " & m_token)

            Dim arResult = m_arc.DoApiRestCall(arCall)

            If IsNothing(arResult) = False Then
                If arResult.IsSuccessStatusCode Then
                    If IsNothing(arResult.Content) = False Then
                        ' Json.NET materializes an IEnumerable target as a List, which is why the
                        ' result can be held in a List variable and sorted in place.
                        rowGroups = JsonConvert.DeserializeObject(Of IEnumerable(Of ProjectManagementRowGroupModel))(arResult.Content.ReadAsStringAsync().Result)
                        ' The sort is ascending: groups with Index 2, 0, 1 end up in the order 0,
                        ' 1, 2.
                        rowGroups.Sort(Function(x, y) x.Index.CompareTo(y.Index))
                        success = True
                    End If
                ElseIf arResult.IsSuccessStatusCode = False And arResult.StatusCode = HttpStatusCode.Unauthorized And mayRecall Then
                    m_token = ""
                    Return ReadRowGroups(False)
                End If
            End If

            ' This covers every path without an exception that did not parse a body: a null
            ' result, a non-401 failure status, or a second 401.
            If success = False Then errorMsg = DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorReadRowGroups") & "."

            ' When a group has users, the image comes from its user with the lowest LineNo and a
            ' border is shown. For users with LineNo 3 and 1, the user with LineNo 1 is chosen.
            If Not IsNothing(rowGroups) Then
                For Each rowGroup In rowGroups
                    If Not IsNothing(rowGroup.Users) AndAlso rowGroup.Users.Count > 0 Then
                        ' ToList makes a separate list, so the sort picks the first user without
                        ' reordering rowGroup.Users itself.
                        Dim usersList = rowGroup.Users.ToList()
                        usersList.Sort(Function(x, y) x.LineNo.CompareTo(y.LineNo)) ' Sortieren der ProjectManagementGroupUser nach LineNo
                        rowGroup.MainUserImage = DRARODORGlob.GetUserImage(usersList.First().User)
                        rowGroup.ShowImageBorder = True
                    End If
                    ' This fallback also applies when GetUserImage returned Nothing for the first
                    ' user. The colored star is then used without a border.
                    If rowGroup.MainUserImage Is Nothing Then
                        rowGroup.MainUserImage = GetRowGroupImageByColorId(rowGroup.ColorId)
                        rowGroup.ShowImageBorder = False
                    End If
                Next
            End If

        Catch ex As Exception
            errorMsg = DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorReadRowGroups") & ": "
            Dim ime = ex
            Do Until ime Is Nothing
                DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ReadRowGroups, Fehler:" & ime.Message, 43)
                errorMsg = $"{errorMsg} {ime.Message}."
                ime = ime.InnerException
            Loop
        End Try

        Return (success, errorMsg, rowGroups)

    End Function

    ''' <summary>
    ''' Maps a color id to a 16-pixel star resource, ignoring case through UCase: "c3" and "C3" give
    ''' the same image. Ids outside C1 through C14, such as "C0" or "C15", return Nothing.
    ''' </summary>
    Private Function GetRowGroupImageByColorId(colorId As String) As Bitmap
        Select Case UCase(colorId)
            Case "C1"
                Return My.Resources.star_solid_c1_16
            Case "C2"
                Return My.Resources.star_solid_c2_16
            Case "C3"
                Return My.Resources.star_solid_c3_16
            Case "C4"
                Return My.Resources.star_solid_c4_16
            Case "C5"
                Return My.Resources.star_solid_c5_16
            Case "C6"
                Return My.Resources.star_solid_c6_16
            Case "C7"
                Return My.Resources.star_solid_c7_16
            Case "C8"
                Return My.Resources.star_solid_c8_16
            Case "C9"
                Return My.Resources.star_solid_c9_16
            Case "C10"
                Return My.Resources.star_solid_c10_16
            Case "C11"
                Return My.Resources.star_solid_c11_16
            Case "C12"
                Return My.Resources.star_solid_c12_16
            Case "C13"
                Return My.Resources.star_solid_c13_16
            Case "C14"
                Return My.Resources.star_solid_c14_16
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Follows the same login, GET and single 401 retry pattern as ReadRowGroups, but keeps the
    ''' server order of the rows and only attaches a user image to each one.
    ''' </summary>
    Friend Function ReadRows(Optional mayRecall As Boolean = True) As (success As Boolean, errorMsg As String, rows As IEnumerable(Of ProjectManagementRow))

        Dim errorMsg As String = ""
        Dim success As Boolean = False
        Dim rows As IEnumerable(Of ProjectManagementRow) = Nothing

        Dim loginRes = ApiLogin()
        If loginRes.isSuccess = False Then Return (loginRes.isSuccess, loginRes.errorMsg, Nothing)

        Try
            Dim arCall = New DRARODOR.WebCommunication.Data.ApiRestCallData()
            arCall.RelativeAddress = String.Format(c_subUrlReadRows, m_scopeId)
            arCall.HttpMethod = DRARODOR.WebCommunication.Data.ApiRestCallHttpMethod.Get
            arCall.AddHeader("Authorization", "Bearer " & m_token)

            Dim arResult = m_arc.DoApiRestCall(arCall)

            If IsNothing(arResult) = False Then
                If arResult.IsSuccessStatusCode Then
                    If IsNothing(arResult.Content) = False Then
                        rows = JsonConvert.DeserializeObject(Of IEnumerable(Of ProjectManagementRow))(arResult.Content.ReadAsStringAsync().Result)
                        success = True
                    End If
                ElseIf arResult.IsSuccessStatusCode = False And arResult.StatusCode = HttpStatusCode.Unauthorized And mayRecall Then
                    m_token = ""
                    Return ReadRows(False)
                End If
            End If

            If success = False Then errorMsg = DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorReadRows") & "."


            ' The image is looked up per row from row.User. An empty list skips the loop, and a
            ' failed request leaves rows as Nothing.
            If IsNothing(rows) = False AndAlso rows.Count > 0 Then
                For Each row In rows
                    row.UserImage = DRARODORGlob.GetUserImage(row.User)
                Next

            End If

        Catch ex As Exception
            errorMsg = DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorReadRows") & ": "
            Dim ime = ex
            Do Until ime Is Nothing
                DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ReadRows, Fehler:" & ime.Message, 43)
                errorMsg = $"{errorMsg} {ime.Message}."
                ime = ime.InnerException
            Loop
        End Try

        Return (success, errorMsg, rows)

    End Function

    ''' <summary>
    ''' Posts the row's key/value pairs and returns the row the server created, read from the "data"
    ''' field of the response. Unlike the read methods, it does not retry on a 401, so an expired
    ''' token is reported as a failure.
    ''' </summary>
    Friend Function CreateNewRow(rowToCreate As ProjectManagementRow) As (success As Boolean, errorMsg As String, newRow As ProjectManagementRow)

        Dim errorMsg As String = ""
        Dim success As Boolean = False
        Dim newRow As ProjectManagementRow = Nothing

        ' A missing row is rejected before any login attempt, with the same missing-data text that
        ' ConnectEmailToRow uses.
        If rowToCreate Is Nothing Then Return (False, DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorMissingData"), Nothing)

        Dim loginRes = ApiLogin()
        If loginRes.isSuccess = False Then Return (loginRes.isSuccess, loginRes.errorMsg, Nothing)

        Try
            Dim arCall = New DRARODOR.WebCommunication.Data.ApiRestCallData()
            arCall.RelativeAddress = String.Format(c_subUrlCreateRow, m_scopeId)
            arCall.HttpMethod = DRARODOR.WebCommunication.Data.ApiRestCallHttpMethod.Post
            arCall.AddHeader("Authorization", "Bearer " & m_token)


            'Daten als JSON zusammenstellen
            Dim values As List(Of KeyValuePair(Of String, String)) = New List(Of KeyValuePair(Of String, String))
            ' Json.NET writes each KeyValuePair as an object, so values {"title":"X"} produce the
            ' body [{"Key":"title","Value":"X"}] instead of a plain JSON object.
            For Each key As String In rowToCreate.values.Keys
                values.Add(New KeyValuePair(Of String, String)(key, rowToCreate.values.Item(key)))
            Next
            Dim jsonData = JsonConvert.SerializeObject(values)

            'Daten dekorieren (message body)
            arCall.HttpContent = New StringContent(jsonData, System.Text.Encoding.UTF8, "application/json")

            'API Call ausführen
            Dim arResult = m_arc.DoApiRestCall(arCall)

            If IsNothing(arResult) = False Then
                If arResult.IsSuccessStatusCode Then
                    If IsNothing(arResult.Content) = False Then
                        ' When the target value type is Object, Json.NET leaves nested objects as
                        ' JObject, so the "data" entry can be taken as a JObject.
                        Dim jsonResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(arResult.Content.ReadAsStringAsync().Result)
                        Dim data As JObject
                        If jsonResponse.TryGetValue("data", data) Then
                            ' ToObject maps the returned "data" object onto a new
                            ' ProjectManagementRow, so newRow is a separate instance from
                            ' rowToCreate.
                            newRow = data.ToObject(Of ProjectManagementRow)()
                            success = True
                        End If
                    End If
                End If
            End If


            If success = False Then errorMsg = DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorCreateRow") & "."

        Catch ex As Exception
            errorMsg = DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorCreateRow") & ": "
            Dim ime = ex
            Do Until ime Is Nothing
                DRARODORGlob.WriteLog("ProjectManagamentDataHandler.CreateNewRow, Fehler:" & ime.Message, 43)
                errorMsg = $"{errorMsg} {ime.Message}."
                ime = ime.InnerException
            Loop
        End Try


        Return (success, errorMsg, newRow)

    End Function

    ''' <summary>
    ''' Uploads an existing .msg file as an attachment of the given row and deletes the local file
    ''' once its bytes are read. The numbered log calls mark each stage, so a log shows how far an
    ''' upload got.
    ''' </summary>
    Friend Function ConnectEmailToRow(rowId As Integer, emailFilePath As String, emailSubject As String) As (success As Boolean, errorMsg As String)

        Dim errorMsg As String = ""
        Dim success As Boolean = False

        DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow Start", 12000)

        ' The row id must be positive and the file must exist, so rowId 0 or a path to a missing
        ' file returns the missing-data error without logging in.
        If rowId <= 0 OrElse String.IsNullOrWhiteSpace(emailFilePath) OrElse Not IO.File.Exists(emailFilePath) Then
            DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow unvollständige Daten", 12001)
            Return (False, DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorMissingData"))
        End If

        DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow vollständige Daten", 12002)


        Dim loginRes = ApiLogin()
        DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow nach Login", 12003)
        If loginRes.isSuccess = False Then
            DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow nicht erfolgreich", 12004)
            Return (loginRes.isSuccess, loginRes.errorMsg)
        End If
        DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow erfolgreich", 12005)

        Try
            Dim arCall = New DRARODOR.WebCommunication.Data.ApiRestCallData()
            arCall.RelativeAddress = String.Format(c_subUrlUploadAttachment, m_scopeId, rowId)
            arCall.HttpMethod = DRARODOR.WebCommunication.Data.ApiRestCallHttpMethod.Post
            arCall.AddHeader("Authorization", "Bearer " & m_token)

            Dim multiContent As New MultipartFormDataContent()
            'Datei einfügen
            Dim fileStream As FileStream = File.OpenRead(emailFilePath)
            ' The whole file is loaded into memory, so the stream can be closed and the file
            ' deleted before the request is sent.
            Dim byteArrayContent As New ByteArrayContent(New StreamContent(fileStream).ReadAsByteArrayAsync().Result)
            fileStream.Close()
            ' Deletion happens before the upload, so the local file is gone even when the request
            ' later fails.
            System.IO.File.Delete(emailFilePath)

            ' The multipart field is named "file" and the file name is built from the subject,
            ' e.g. subject "Offer" becomes "Offer.msg".
            multiContent.Add(byteArrayContent, "file", emailSubject & ".msg")
            arCall.HttpContent = multiContent

            DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow Call erstellt", 12006)

            Dim arResult = m_arc.DoApiRestCall(arCall)

            DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow nach API Call", 12007)

            If IsNothing(arResult) = False Then
                DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow Daten vorhanden", 12008)
                If arResult.IsSuccessStatusCode Then
                    DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow erfolgreich", 12009)
                    ' Success requires both a success status and a non-null response body. The
                    ' body text is read, but its content is not checked.
                    If IsNothing(arResult.Content) = False Then
                        DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow Rückgabewerte vorhanden", 12010)
                        Dim content As String = arResult.Content.ReadAsStringAsync().Result
                        success = True
                    Else
                        DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow Fehler: keine Rückgabewerte", 12011)
                    End If
                Else
                    DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow Fehler: nicht erfolgreich", 12012)
                End If
            Else
                DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow Fehler: keine Daten", 12013)
            End If


            If success = False Then errorMsg = DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorConnectEmailToRow") & "."

        Catch ex As Exception
            errorMsg = DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorConnectEmailToRow") & ": "
            Dim ime = ex
            Do Until ime Is Nothing
                DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow, Fehler:" & ime.Message, 12014)
                errorMsg = $"{errorMsg} {ime.Message}."
                ime = ime.InnerException
            Loop
        End Try


        DRARODORGlob.WriteLog("ProjectManagamentDataHandler.ConnectEmailToRow Ende", 12015)

        Return (success, errorMsg)

    End Function

    ''' <summary>
    ''' Saves the mail to a uniquely named temporary .msg file, encodes it with a file-name and
    ''' content-type header, and copies the encoded text to the clipboard. It then closes and
    ''' deletes the file and confirms with a message box.
    ''' </summary>
    Public Shared Sub EMailToProjectManagementByClipboard(mi As Outlook.MailItem)

        DRARODORGlob.WriteLog("COAUserElements.EMailToProjectManagementByClipboard Start", 1120)
        Try
            ' This value is only a starting point. The loop below replaces it with the full path
            ' including the file name.
            Dim saveFilePath As String = IO.Path.Combine(DRARODORGlob.DrarodorApp.DRARODORLocalTempPath, "WelleRexEmails")

            Dim fileCnt As Long = 0
            Dim fileName As String
            ' The first attempt has no counter. If "EMail_<stamp>.msg" exists, later attempts
            ' append _1, _2 and so on. The timestamp is taken again on each pass, down to
            ' milliseconds.
            Do

                If fileCnt > 0 Then
                    fileName = $"EMail_{Now.ToString("yyyyMMdd_HHmmssfff")}_{fileCnt}.msg"
                Else
                    fileName = $"EMail_{Now.ToString("yyyyMMdd_HHmmssfff")}.msg"
                End If
                saveFilePath = IO.Path.Combine(DRARODORGlob.DrarodorApp.DRARODORLocalTempPath, "WelleRexEmails", fileName)
                fileCnt += 1
            Loop While IO.File.Exists(saveFilePath)
            DRARODORGlob.WriteLog($"COAUserElements.EMailToProjectManagementByClipboard Zieldatei: {saveFilePath}", 1121)

            ' SaveAs needs the target folder, so the WelleRexEmails folder is created on first
            ' use.
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(saveFilePath)) Then
                DRARODORGlob.WriteLog($"COAUserElements.EMailToProjectManagementByClipboard Zielverzeichnis existiert nicht.", 1122)
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(saveFilePath))
                DRARODORGlob.WriteLog($"COAUserElements.EMailToProjectManagementByClipboard Zielverzeichnis erstellt.", 1123)
            End If

            ' olMSG writes the mail in Outlook's .msg format, which matches the content type given
            ' to the encoder below.
            mi.SaveAs(saveFilePath, Outlook.OlSaveAsType.olMSG)
            DRARODORGlob.WriteLog("COAUserElements.EMailToProjectManagementByClipboard E-Mail gespeichert", 1124)


            Dim emailFileStream As FileStream = File.OpenRead(saveFilePath)
            DRARODORGlob.WriteLog("COAUserElements.EMailToProjectManagementByClipboard E-Mail file stream geöffnet", 1125)

            ' The variable is declared outside the inner Try so that the Finally block can dispose
            ' it even when the encoder's constructor or Encode throws.
            Dim textFile As DRARODOR.Utils.TextEncodedFile = Nothing
            Try
                Dim headerInfo As New Dictionary(Of String, String)
                ' The subject plus ".msg" becomes the file name carried in the encoded header.
                headerInfo.Add("fileName", mi.Subject & ".msg")
                headerInfo.Add("contentType", "application/vnd.ms-outlook")

                textFile = New DRARODOR.Utils.TextEncodedFile(emailFileStream, headerInfo)
                Dim textFileData As String = textFile.Encode()
                DRARODORGlob.WriteLog("COAUserElements.EMailToProjectManagementByClipboard E-Mail encoded", 1125)

                ' Windows Forms clipboard access needs an STA thread, so this sub has to run on
                ' such a thread.
                My.Computer.Clipboard.SetText(textFileData)
                DRARODORGlob.WriteLog("COAUserElements.EMailToProjectManagementByClipboard E-Mail in Zwischenablage", 1125)
            Finally
                ' Cleanup runs whether or not encoding succeeded. Any exception still reaches the
                ' outer Catch after the file has been deleted.
                If textFile IsNot Nothing Then textFile.Dispose()
                emailFileStream.Close()
                DRARODORGlob.WriteLog("COAUserElements.EMailToProjectManagementByClipboard E-Mail file stream geschlossen", 1125)
                IO.File.Delete(saveFilePath)
                DRARODORGlob.WriteLog("COAUserElements.EMailToProjectManagementByClipboard E-Mail E-Mail Datei gelöscht", 1125)
            End Try

            ' The confirmation appears only when the mail was saved, encoded and placed on the
            ' clipboard without an exception.
            MsgBox(DRARODORGlob.GetResourceString("ui.connectToProjectManagement.isInClipboard"), MsgBoxStyle.Information, "WelleRex")

        Catch ex As Exception
            Dim ime = ex
            Do Until ime Is Nothing
                DRARODORGlob.WriteLog("COAUserElements.EMailToProjectManagementByClipboard, Fehler: " & ime.Message, 1139)
                ime = ime.InnerException
            Loop
            ' Failures are logged and the error text is shown to the user. A saved .msg file may be
            ' left in the temp folder.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "WelleRex")
            Return
        End Try


    End Sub


End Class
End Namespace
