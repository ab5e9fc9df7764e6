Imports DRARODOR.WebCommunication.Communicator
Imports DRARODOR.WebCommunication.Data
Imports Newtonsoft.Json

Namespace WelleRex
''' <summary>
''' Keeps two separate text stores. m_languageResourceData is keyed by integer id and read by
''' Resource_Description. _LanguageResources is keyed by string id and read by GetResourceStringOld.
''' Neither method falls back to the other store.
''' </summary>
Public Class LanguageResourceHandling
    ''' <summary>
    ''' Stays Nothing until LoadResourceStrings has loaded texts, either from the cache file or from
    ''' the result file.
    ''' </summary>
    Private m_languageResourceData As Dictionary(Of Integer, String)

    ''' <summary>
    ''' Maps a trimmed string id to its COALanguageResource. It is replaced by each call to
    ''' LoadLanguageStringsOld.
    ''' </summary>
    Private _LanguageResources As Hashtable
    ''' <summary>
    ''' The German default for each id. Any id listed here but missing from the file gets added with
    ''' translations by CheckIfAllLanguageResources.
    ''' </summary>
    Private _DefaultLanguageResources As List(Of COADefaultLanguageResource)
    ''' <summary>
    ''' Created on the first translation and reused for all later ones made by this instance.
    ''' </summary>
    Private m_arcDeepl As ApiRestCaller = Nothing
    ''' <summary>
    ''' Base address of the translation service, read from WelleRex.xml by ConfigurationHandling.
    ''' </summary>
    Public Property TranslationBaseUrl As String = "https://api.deepl.com/"

    ''' <summary>
    ''' An exception while filling the defaults is logged with code 44 and not rethrown. The
    ''' instance is still usable, with whatever defaults were added before the failure.
    ''' </summary>
    Public Sub New()
        ' Both containers are created before the defaults are filled. Even when
        ' FillDefaultlanguageResources throws, _LanguageResources is then an empty table, so
        ' GetResourceStringOld can be called without meeting Nothing and returns every key
        ' unchanged.
        Try
            ' Until LoadLanguageStringsOld replaces it, this empty table makes each
            ' GetResourceStringOld call fall through to returning the id it was given.
            Me._LanguageResources = New Hashtable
            Me._DefaultLanguageResources = New List(Of COADefaultLanguageResource)
            ' The defaults must be filled before LoadLanguageStringsOld runs, because
            ' CheckIfAllLanguageResources walks this list to decide which ids are missing from the
            ' file and need translations.
            Me.FillDefaultlanguageResources()
        Catch ex As Exception
            ' Only the outer exception's message goes to the system log here. The loaders further
            ' down walk the whole InnerException chain instead and write to the normal log.
            DRARODORGlob.WriteSystemLog("DRARODORGlobals.New, Fehler beim Handling der Sprachtags: " & ex.Message, 44)
        End Try
    End Sub

#Region "New language resource handling"
    ''' <summary>
    ''' Fills the integer-keyed store used by Resource_Description, and it must run before that
    ''' method is called. LoadResourceStringsFromFile catches its own errors and reports them as
    ''' False. Exceptions from the request or from writing the cache are not caught here, so they
    ''' reach the caller of this method.
    ''' </summary>
    Public Sub LoadResourceStrings()
        ' Only a cache miss or a failed cache read leads to the request and the rewrite of the
        ' cache. A valid cache file means no request is made.
        If Not Me.LoadResourceStringsFromFile() Then
            ' At this point the cache was missing, stale or unreadable. The request replaces
            ' m_languageResourceData only when it delivers a Resources list, so after a failed
            ' request the dictionary keeps what it held before.
            Me.LoadResourceStringsFromLngMdb()
            ' Whatever m_languageResourceData holds after the request is written, stamped with the
            ' current language and AddInDate. The next start can then take it from the file.
            Me.SaveResourceStrings()
        End If

    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns Object holding True or False. True means
    ''' m_languageResourceData was filled from a cache that matches the current language and
    ''' AddInDate.
    ''' </summary>
    Private Function LoadResourceStringsFromFile()
        ' This path must match the one in SaveResourceStrings, or the cache that is written is
        ' never read.
        Dim _FilePath As String = IO.Path.Combine(DRARODORGlob.AddInData.AppDataPath, "WelleRexLanguageResources.xml")

        ' A missing cache is the normal first-start case. It returns at once and writes no log
        ' line, while read errors further down are logged.
        If Not IO.File.Exists(_FilePath) Then
            Return False
        End If

        ' Opening, deserialising and comparing all happen inside this Try. A locked, truncated or
        ' malformed cache file therefore never throws out of this method; it becomes a False
        ' result, and LoadResourceStrings falls back to the request.
        Try
            ' The root name given here must match the one SaveResourceStrings passes to its
            ' serializer. If the two differ, every cached file fails to deserialise, and the texts
            ' are fetched again on each start.
            Dim _Serializer As New System.Xml.Serialization.XmlSerializer(GetType(LanguageResourceData), New System.Xml.Serialization.XmlRootAttribute("LanguageResourceData"))
            ' This FileStream constructor opens the file for reading and writing. If the cache
            ' cannot be opened that way, the exception is logged below and the call counts as a
            ' cache miss.
            Dim _FileStream As New System.IO.FileStream(_FilePath, IO.FileMode.Open)
            Dim _LanguageResourceData As LanguageResourceData
            ' The inner Try/Finally closes the stream whether Deserialize succeeds or throws. An
            ' exception then continues to the outer Catch, where it is logged.
            Try
                ' The serializer was created for LanguageResourceData, so the object it returns
                ' can be cast directly. A file whose content does not fit that type throws inside
                ' Deserialize and never reaches the cast.
                _LanguageResourceData = DirectCast(_Serializer.Deserialize(_FileStream), LanguageResourceData)
            Finally
                _FileStream.Close()
            End Try

            ' A Nothing result is handled like a mismatch: nothing is assigned, and the method
            ' falls through to Return False.
            If Not _LanguageResourceData Is Nothing Then
                ' The cache counts only when both the stored language and the stored AddInDate
                ' equal the current ones. A change of the user's language or a new AddInDate makes
                ' this return False, and LoadResourceStrings then fetches the texts again and
                ' overwrites the file. Both values are stamped by SaveResourceStrings, so the two
                ' methods must keep stamping and comparing the same fields.
                If _LanguageResourceData.Language = DRARODORGlob.DrarodorApp.LanguageId And _LanguageResourceData.AddInDate = DRARODORGlob.AddInData.AddInDate Then
                    ' The dictionary returned by GetDictionary replaces the field as a whole, so
                    ' texts from an earlier load are not merged with the cached ones.
                    Me.m_languageResourceData = _LanguageResourceData.GetDictionary()

                    ' Returning True makes LoadResourceStrings skip both the request and the
                    ' rewrite, so the cache file on disk is left exactly as it was read.
                    Return True
                End If
            End If

        Catch ex As Exception
            ' Each pass logs one message and steps to InnerException, and the loop ends when that
            ' is Nothing. A parse error wrapped once gives two log lines: the outer message first,
            ' then the parser's message.
            Dim _exception As Exception = ex
            ' The whole chain of inner exceptions is logged. XmlSerializer wraps the actual parse
            ' error in an InvalidOperationException, so the outer message alone would not show the
            ' cause.
            While Not _exception Is Nothing
                DRARODORGlob.WriteLog("DRARODORGlobals.LoadResourceStringsFromFile, Fehler: " & _exception.Message, 43)
                _exception = _exception.InnerException
            End While
        End Try

        ' Reached for a Nothing result, a language or AddInDate mismatch, or any caught exception.
        ' After a mismatch the stale file stays on disk until SaveResourceStrings deletes and
        ' rewrites it.
        Return False
    End Function

    ''' <summary>
    ''' Gets the texts by starting the messenger with a request for all resource strings and a path
    ''' for its result file, then reading that file back. The file name is built from the current
    ''' time, so a result file left by an earlier call is not read here; only the file named for
    ''' this request is.
    ''' </summary>
    Private Sub LoadResourceStringsFromLngMdb()
        ' The name includes milliseconds (fff), so two requests made within the same second still
        ' get different result files.
        Dim _FileName As String = String.Format("DRARODOROtlookAddInAskLngRes_result_{0:yyyyMMdd_HHmmss_fff}.xml", DateTime.Now)
        ' The result file lives under DRARODORLocalDataPath, apart from the cache in AppDataPath.
        Dim _CheckFilePath As String = IO.Path.Combine(DRARODORGlob.DrarodorApp.DRARODORLocalDataPath, _FileName)
        ' _CheckFilePath and _FilePath hold the same path, and every later step uses _FilePath.
        Dim _FilePath As String = _CheckFilePath

        If IO.File.Exists(_FilePath) Then IO.File.Exists(_FilePath)

        ' The directory is created before the path is passed on, so the folder for the result file
        ' exists.
        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(_FilePath)) Then
            ' CreateDirectory also creates any missing parent folders, so the whole folder chain
            ' down to DRARODORLocalDataPath exists afterwards.
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_FilePath))
        End If

        ' The path is put in double quotes so that a path containing spaces stays a single
        ' argument.
        Dim _arg As String = String.Format("/get_all_resource_strings /result_file_path:""{0}""", _FilePath)

        ' Everything below treats the result file as complete once this call returns. Only the
        ' file's existence is tested, so a file that exists but cannot be parsed makes Deserialize
        ' throw out of this method.
        DRARODORGlob.StartDRARODORMessenger(_arg, "", True, False)

        ' The result file is read only after StartDRARODORMessenger has returned. If the file is
        ' not there by then, nothing is read and m_languageResourceData keeps whatever it held
        ' before, which is Nothing on a first load.
        If IO.File.Exists(_FilePath) Then
            ' The root element of the result file must be named LanguageAskResults, otherwise
            ' Deserialize throws. This name differs from the root of the cache file.
            Dim _Serializer As New System.Xml.Serialization.XmlSerializer(GetType(LanguageResultData), New System.Xml.Serialization.XmlRootAttribute("LanguageAskResults"))
            ' As with the cache read, this constructor opens the result file for reading and
            ' writing.
            Dim _FileStream As New System.IO.FileStream(_FilePath, IO.FileMode.Open)
            Dim _LanguageResultData As LanguageResultData
            ' The Finally releases the file handle even when Deserialize throws, so this process
            ' does not leave the result file locked.
            Try
                _LanguageResultData = DirectCast(_Serializer.Deserialize(_FileStream), LanguageResultData)
            Finally
                _FileStream.Close()
            End Try

            ' A Nothing result, like a missing Resources list, leaves m_languageResourceData
            ' untouched.
            If Not _LanguageResultData Is Nothing Then
                If Not _LanguageResultData.Resources Is Nothing Then
                    ' The dictionary is replaced only when the result carries a Resources list. If
                    ' Resources is missing, the previous contents stay in place and are what
                    ' SaveResourceStrings writes next.
                    Me.m_languageResourceData = New Dictionary(Of Integer, String)

                    ' For example, resources (5, "A"), (0, "B"), (5, "C") and (7, "D") give a
                    ' dictionary that maps 5 to "A" and 7 to "D". The id 0 and the second 5 are
                    ' dropped.
                    For Each _resource As LanguageResultResource In _LanguageResultData.Resources
                        ' Ids of zero or below are dropped. For an id that appears more than once,
                        ' the first text is kept and later ones are ignored, so Add never meets a
                        ' duplicate key.
                        If _resource.ResourceId > 0 AndAlso Not Me.m_languageResourceData.ContainsKey(_resource.ResourceId) Then
                            ' ResourceText is stored as delivered. An empty text is kept under its
                            ' id, and Resource_Description then returns that empty text rather
                            ' than the id number.
                            Me.m_languageResourceData.Add(_resource.ResourceId, _resource.ResourceText)
                        End If
                    Next
                End If
            End If

        End If

        ' The result file is removed after reading so that the timestamped files do not pile up in
        ' DRARODORLocalDataPath. An exception while deserialising is not caught in this method; it
        ' skips this delete and propagates to the caller of LoadResourceStrings.
        If IO.File.Exists(_FilePath) Then
            ' The existence check skips the delete, without error, when the messenger wrote no
            ' file. The delete also runs when the file parsed to Nothing or had no Resources list.
            IO.File.Delete(_FilePath)
        End If

    End Sub

    ''' <summary>
    ''' Writes the cache that LoadResourceStringsFromFile reads on the next start. It runs after
    ''' every request made by LoadResourceStrings, whether or not the request replaced the
    ''' dictionary. The stamp therefore reflects the language and AddInDate at the time of saving,
    ''' not the moment the texts in the dictionary were fetched.
    ''' </summary>
    Private Sub SaveResourceStrings()
        ' Same folder and file name as in LoadResourceStringsFromFile. If either side changes, the
        ' cache is written to one place and looked for in another.
        Dim _FilePath As String = IO.Path.Combine(DRARODORGlob.AddInData.AppDataPath, "WelleRexLanguageResources.xml")

        If IO.File.Exists(_FilePath) Then
            ' The cache is deleted before it is written. If serialising throws afterwards, no
            ' cache file remains, and the next start fetches the texts again.
            IO.File.Delete(_FilePath)
        End If

        ' No folder is created here, so AppDataPath must already exist. Otherwise this constructor
        ' throws, and the exception reaches the caller of LoadResourceStrings.
        Dim _FileStream As New System.IO.FileStream(_FilePath, IO.FileMode.Create, IO.FileAccess.Write)
        ' Encoding.UTF8 writes a byte order mark in front of the XML.
        Dim _XmlWriter As New System.Xml.XmlTextWriter(_FileStream, System.Text.Encoding.UTF8)

        ' Indented formatting only changes the whitespace between elements; the serializer reads
        ' the file back the same way.
        _XmlWriter.Formatting = Xml.Formatting.Indented

        Dim _Serializer As New System.Xml.Serialization.XmlSerializer(GetType(LanguageResourceData), New System.Xml.Serialization.XmlRootAttribute("LanguageResourceData"))
        ' The AddInDate and LanguageId stored here are exactly the two values
        ' LoadResourceStringsFromFile compares before using the file.
        _Serializer.Serialize(_XmlWriter, New LanguageResourceData(DRARODORGlob.AddInData.AddInDate, DRARODORGlob.DrarodorApp.LanguageId, Me.m_languageResourceData))

        ' Closing the writer also closes _FileStream and flushes it. Before this point the file
        ' may be incomplete on disk.
        _XmlWriter.Close()
    End Sub

    ''' <summary>
    ''' No language is chosen here; the text comes back exactly as it was stored by the loaders.
    ''' ContainsKey and Item make two lookups for an id that is found.
    ''' </summary>
    Public Function Resource_Description(ResourceId As Integer) As String
        ' m_languageResourceData must be filled by LoadResourceStrings before this is called;
        ' while it is Nothing, ContainsKey throws.
        If Me.m_languageResourceData.ContainsKey(ResourceId) Then
            ' A found id returns its stored text even when that text is empty. Only an id missing
            ' from the dictionary falls back to its number.
            Return Me.m_languageResourceData.Item(ResourceId)
        Else
            ' An unknown id comes back as its number in text, for example 1234 gives "1234". A
            ' missing text then shows up in the UI rather than raising an error.
            Return ResourceId.ToString()
        End If
    End Function

#End Region

    ''' <summary>
    ''' Looks up the table built by LoadLanguageStringsOld and extended by
    ''' CheckIfAllLanguageResources, then asks the found entry for the text of the current
    ''' LanguageId. Before any load, the table from the constructor is empty and every id comes back
    ''' as given.
    ''' </summary>
    Public Function GetResourceStringOld(ResourceId As String) As String
        ' Assigning to the function name sets the return value up front, so a successful lookup
        ' below is the only path that changes it.
        GetResourceStringOld = ResourceId

        ' An unknown id is returned unchanged, so a missing entry shows its key, for example
        ' "ui.ribbon.info". Hashtable string keys are compared case-sensitively, so the case of
        ' the key must match the file exactly.
        If _LanguageResources.Contains(ResourceId) Then
            ' The language is read on every call, so a later change of LanguageId takes effect
            ' without reloading the table.
            GetResourceStringOld = CType(_LanguageResources(ResourceId), COALanguageResource).GetLanguageString(DRARODORGlob.DrarodorApp.LanguageId)
        End If

    End Function

    ''' <summary>
    ''' Reads the string-keyed texts from LanguageFilePath, adds any missing defaults with machine
    ''' translations, and rewrites the file when something was added or ReadLanguageStrings reported
    ''' a positive count.
    ''' </summary>
    Public Sub LoadLanguageStringsOld(LanguageFilePath As String)
        Dim _doc As Xml.XmlDocument
        Dim _node As Xml.XmlNode
        Dim _subNode As Xml.XmlNode
        ' _childNode is typed XmlElement because HasAttribute and GetAttribute exist only on
        ' elements. It is assigned only after the NodeType test has confirmed an element.
        Dim _childNode As Xml.XmlElement
        ' _ResCounter starts at 0 and stays 0 when the file is missing, so in that case only the
        ' defaults check decides whether the file is written.
        Dim _ResCounter As Long = 0

        ' A fresh document on each call, together with the new table below, means nothing read
        ' from an earlier file survives a reload.
        _doc = New Xml.XmlDocument
        ' The table is replaced before the file is checked. A missing file therefore leaves it
        ' empty, and CheckIfAllLanguageResources then fills it from the defaults and writes a new
        ' file.
        Me._LanguageResources = New Hashtable


        ' File.Exists also returns False for an empty or malformed path, so such a path takes the
        ' same route as a missing file.
        If System.IO.File.Exists(LanguageFilePath) Then
            ' A file that is not well-formed XML makes Load throw. Nothing in this method catches
            ' that, so the table stays empty and the exception reaches the caller.
            _doc.Load(LanguageFilePath)

            ' Only top-level nodes are scanned. The name and NodeType checks skip the XML
            ' declaration, comments and whitespace. A language_resources element nested deeper is
            ' not found.
            _node = _doc.FirstChild

            ' Each top-level node is visited once, starting at the document's first child and
            ' moving by NextSibling until it is Nothing.
            While Not _node Is Nothing

                ' The name comparison is case-sensitive, so an element named Language_Resources is
                ' passed over and its entries are not read. And evaluates both tests, which here
                ' only costs a second property read.
                If _node.Name = "language_resources" And _node.NodeType = Xml.XmlNodeType.Element Then
                    ' Only the direct children of the root are visited. Text, whitespace and
                    ' comment nodes among them fail the test below and are stepped over.
                    _subNode = _node.FirstChild

                    While Not _subNode Is Nothing
                        ' The same exact, case-sensitive rule holds for each entry: only elements
                        ' named language_resource are read.
                        If _subNode.Name = "language_resource" And _subNode.NodeType = Xml.XmlNodeType.Element Then
                            _childNode = _subNode

                            ' A language_resource element without an id attribute is skipped.
                            If _childNode.HasAttribute("id") Then
                                Dim _ResId As String

                                ' The id is trimmed, so " ui.action.ok " and "ui.action.ok" count
                                ' as the same key. An id that is empty after trimming is skipped.
                                _ResId = Trim(_childNode.GetAttribute("id"))

                                If Len(_ResId) > 0 Then
                                    ' For an id that appears twice in the file, only the first
                                    ' element is read; later ones are ignored and vanish from the
                                    ' file when it is rewritten.
                                    If Not _LanguageResources.Contains(_ResId) Then
                                        ' The new entry is built before its texts are read and is
                                        ' added to the table only after ReadLanguageStrings
                                        ' returns. An exception there leaves the id out of the
                                        ' table and ends the whole load.
                                        Dim _LanguageResource As COALanguageResource = New COALanguageResource(_ResId, "")
                                        ' The return values of ReadLanguageStrings are summed. Any
                                        ' positive total forces the file to be rewritten at the
                                        ' end of this method.
                                        _ResCounter += _LanguageResource.ReadLanguageStrings(_childNode)

                                        ' The key is the trimmed id. Callers of
                                        ' GetResourceStringOld must pass the id without
                                        ' surrounding spaces to find this entry.
                                        _LanguageResources.Add(_ResId, _LanguageResource)
                                    End If
                                End If
                            End If
                        End If
                        ' NextSibling is taken for every child, handled or skipped, so the walk
                        ' always moves forward and ends after the root's last child.
                        _subNode = _subNode.NextSibling
                    End While
                End If
                ' Top-level nodes after the root, such as trailing comments, are also visited, but
                ' only a language_resources element is searched.
                _node = _node.NextSibling
            End While
        End If

        ' CheckIfAllLanguageResources must run on every call, because it also adds every missing
        ' default, with its translations, to _LanguageResources. The plain Or evaluates both
        ' sides, so the check runs even when _ResCounter is already positive. Moving _ResCounter >
        ' 0 in front of an OrElse would skip the check, and missing defaults would then never be
        ' added or written.
        If Not Me.CheckIfAllLanguageResources() Or _ResCounter > 0 Then
            ' The file is written to the same path it was read from. WriteLanguageResources
            ' deletes that file and saves the full table in its place.
            Me.WriteLanguageResources(LanguageFilePath)
        End If

    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns Object. The result is True only when every
    ''' default id was already in _LanguageResources. As a side effect it adds each missing id, so a
    ''' False result means the table has just changed.
    ''' </summary>
    Private Function CheckIfAllLanguageResources()
        ' Starts as True and is only ever set to False below, so a single missing id is enough for
        ' a False result.
        CheckIfAllLanguageResources = True

        ' Entries are added in the order of the defaults list, and that is also the order in which
        ' the translation requests go out.
        For Each _defResource As COADefaultLanguageResource In Me._DefaultLanguageResources
            ' The default id is used as written, without trimming, both for this check and as the
            ' new key. A file id matches it only in its trimmed form.
            If Not Me._LanguageResources.Contains(_defResource.ResourceId) Then
                ' Each missing default costs five translation requests, one per target language,
                ' made one after another on the calling thread. With 10 missing ids that is 50
                ' requests before LoadLanguageStringsOld can write the file.
                CheckIfAllLanguageResources = False

                ' This constructor takes only the id, unlike the two-argument form used when the
                ' file is read. The texts are then set one language at a time below.
                Dim _resource As COALanguageResource = New COALanguageResource(_defResource.ResourceId)

                ' German is the source text; each of the other five languages is translated from
                ' it and not from one another.
                _resource.SetLanguageString("de", _defResource.DefaultLanguageString)
                _resource.SetLanguageString("en", Me.TranslateResourceString(_defResource.DefaultLanguageString, "de", "en"))
                _resource.SetLanguageString("es", Me.TranslateResourceString(_defResource.DefaultLanguageString, "de", "es"))
                _resource.SetLanguageString("fr", Me.TranslateResourceString(_defResource.DefaultLanguageString, "de", "fr"))
                _resource.SetLanguageString("it", Me.TranslateResourceString(_defResource.DefaultLanguageString, "de", "it"))
                ' Only these six codes, German plus the five targets, receive a text for an entry
                ' added here.
                _resource.SetLanguageString("nl", Me.TranslateResourceString(_defResource.DefaultLanguageString, "de", "nl"))

                ' The entry is stored even when a translation failed, and then holds the German
                ' text for that language. The presence check above looks only at the id, so that
                ' language is not translated again on later runs; the German text stays in the
                ' file until the entry is removed from it.
                Me._LanguageResources.Add(_defResource.ResourceId, _resource)
            End If
        Next
    End Function

    ''' <summary>
    ''' Translates one text through the DeepL v2 translate endpoint, sent as a POST form. This call
    ''' always returns a string and never throws.
    ''' </summary>
    Private Function TranslateResourceString(sourceText As String, sourceLanguage As String, targetLanguage As String) As String
        ' The source text is the result whenever anything fails: an exception, a non-success
        ' status, an empty body or an empty translation list. Callers therefore always get a
        ' usable string, in the worst case the German original.
        TranslateResourceString = sourceText

        ' The field is assigned only after the constructor returns. If constructing ApiRestCaller
        ' throws, the field stays Nothing and the next translation tries to build it again.
        Try
            ' The caller is built on the first call only. Its log path is taken from
            ' GetLogFilePath at that moment and is not updated afterwards.
            If Me.m_arcDeepl Is Nothing Then
                ' TranslationBaseUrl is read only here, on the first translation. Setting the
                ' property later has no effect on the caller this instance keeps.
                Me.m_arcDeepl = New ApiRestCaller(Me.TranslationBaseUrl, False)
                Me.m_arcDeepl.LogFilePath = DRARODORGlob.GetLogFilePath()
            End If

            If Not Me.m_arcDeepl Is Nothing Then
                ' A new call-data object is built for every request; only the ApiRestCaller is
                ' shared between translations.
                Dim _ApiRestCallData As New ApiRestCallData
                Dim m_ApiKey As String = "YOUR_DEEPL_API_KEY"

                ' The key is sent twice: in the query string here and again as a form field in the
                ' body below.
                _ApiRestCallData.RelativeAddress = String.Format("v2/translate?auth_key={0}", m_ApiKey)
                ' POST carries the form body, so the translation text travels in the body and not
                ' in the URL.
                _ApiRestCallData.HttpMethod = ApiRestCallHttpMethod.Post

                ' Only the text is URL-encoded, so characters such as &, = or / inside it cannot
                ' split or break the form fields. For example, "Anrede einfügen" is sent as
                ' "Anrede+einf%C3%BCgen". The language codes are upper-cased, so "de" is sent as
                ' "DE".
                Dim httpStringContent As String = String.Format("auth_key={0}&text={1}&source_lang={2}&target_lang={3}", m_ApiKey, System.Net.WebUtility.UrlEncode(sourceText), sourceLanguage.ToUpper, targetLanguage.ToUpper)

                ' The body is built as key=value pairs joined by &, which is the form encoding
                ' this content type declares.
                _ApiRestCallData.HttpContent = New Net.Http.StringContent(httpStringContent, System.Text.Encoding.UTF8, "application/x-www-form-urlencoded")

                ' The result is checked for Nothing below before any of its members are read.
                Dim _httpResponse As ApiRestCallResultData = Me.m_arcDeepl.DoApiRestCall(_ApiRestCallData)

                ' AndAlso stops at the first failed test, so IsSuccessStatusCode and Content are
                ' read only on a non-Nothing response. A response such as 403 raises no exception
                ' here, so the German text is returned without any log line.
                If Not _httpResponse Is Nothing AndAlso _httpResponse.IsSuccessStatusCode AndAlso Not _httpResponse.Content Is Nothing Then
                    ' Result blocks the calling thread until the whole response body has been
                    ' read.
                    Dim _deeplResult As DeeplResult = JsonConvert.DeserializeObject(Of DeeplResult)(_httpResponse.Content.ReadAsStringAsync.Result)

                    ' Only the first translation is used. The request carries a single text field,
                    ' so one entry is the expected case.
                    If Not _deeplResult Is Nothing AndAlso Not _deeplResult.Translations Is Nothing AndAlso _deeplResult.Translations.Count > 0 Then
                        TranslateResourceString = _deeplResult.Translations(0).Text
                    End If
                End If
            End If
        Catch ex As Exception
            ' Every exception in the chain is logged with code 43, and the source text set at the
            ' start is returned.
            Dim _exception As Exception = ex
            ' Each level of the chain is logged with the same prefix. .Result wraps a failed read
            ' in an AggregateException, so such a failure shows as at least two lines: the wrapper
            ' first, then its inner exception.
            While Not _exception Is Nothing
                DRARODORGlob.WriteLog("DRARODORGlobals.TranslateResourceString, Fehler: " & _exception.Message, 43)
                _exception = _exception.InnerException
            End While
        End Try

    End Function

    ''' <summary>
    ''' Writes every entry in _LanguageResources under one language_resources root. Entries that
    ''' came from the file but are not among the defaults are kept, because they are still in the
    ''' table.
    ''' </summary>
    Private Sub WriteLanguageResources(LanguageFilePath As String)
        Dim _doc As Xml.XmlDocument
        ' _node is the root element under which every entry is appended.
        Dim _node As Xml.XmlElement

        ' A new, empty document is built. Nothing from the old file's layout, comments or unread
        ' elements carries over; only what is in the table is written.
        _doc = New Xml.XmlDocument

        If IO.File.Exists(LanguageFilePath) Then
            ' The old file is deleted before the new one is built. If anything below throws, no
            ' file is left, and the next LoadLanguageStringsOld starts again from the defaults and
            ' their translations.
            IO.File.Delete(LanguageFilePath)
        End If

        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(LanguageFilePath)) Then
            ' Creates the target folder, so the write also works for a file path whose folder does
            ' not exist yet.
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(LanguageFilePath))
        End If

        Dim _xmlDec As Xml.XmlProcessingInstruction

        _xmlDec = _doc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8""")
        ' An empty document has no child at index 0, so the instruction becomes the first node.
        ' The root element appended next follows it.
        _doc.InsertBefore(_xmlDec, _doc.ChildNodes.Item(0))

        ' The root name is exactly language_resources, the name LoadLanguageStringsOld looks for
        ' among top-level nodes. With any other name, the file written here would be read back as
        ' empty.
        _node = _doc.CreateElement("language_resources")

        ' The root is appended after the declaration was inserted, so it follows the declaration
        ' and becomes the document element.
        _doc.AppendChild(_node)

        ' Hashtable does not keep insertion order, so the entries may come out in a different
        ' order than they were read or added. Two written files can differ in order only.
        For Each sLanguageResourceId As String In Me._LanguageResources.Keys
            ' Entries whose translation failed are written like the rest, holding the German text
            ' for that language. The file alone therefore does not show which texts were
            ' machine-translated.
            CType(Me._LanguageResources(sLanguageResourceId), COALanguageResource).AddToXml(_doc, _node, 2)
        Next

        Dim _newTextNode As Xml.XmlText


        ' Puts a line break after the last resource, so the closing root tag starts on a new line.
        _newTextNode = _doc.CreateTextNode(vbNewLine)

        _node.AppendChild(_newTextNode)

        ' Save overwrites LanguageFilePath with the full document. Any text changed by hand in the
        ' old file survives only if it was read into the table above.
        _doc.Save(LanguageFilePath)
    End Sub

    ''' <summary>
    ''' Starts from a fresh list, so calling this again does not duplicate entries. Each id maps to
    ''' its German text, which is the source for every translation made in
    ''' CheckIfAllLanguageResources.
    ''' </summary>
    Private Sub FillDefaultlanguageResources()
        Me._DefaultLanguageResources = New List(Of COADefaultLanguageResource)

        Dim _resource As COADefaultLanguageResource

        ' The id given here is the exact, case-sensitive key that callers of GetResourceStringOld
        ' must pass. Ids are plain strings, and the dots in them are part of the key, not a
        ' hierarchy.
        _resource = New COADefaultLanguageResource("ui.ribbon.action.pl", "Aktionen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.grabberAutomatic", "Grabberautomatik")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.ribbon.info and ui.ribbon.info.toolTip are two separate keys. When a tooltip id is
        ' missing from the table, GetResourceStringOld returns the tooltip id itself, not the text
        ' of the base id.
        _resource = New COADefaultLanguageResource("ui.ribbon.info", "Info")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.info.toolTip", "Öffnet das DRARODOR Info-System")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.archiv", "Archiv")
        Me._DefaultLanguageResources.Add(New COADefaultLanguageResource("ui.ribbon.archiv", "Archiv"))

        _resource = New COADefaultLanguageResource("ui.ribbon.archiv.toolTip", "Öffnet as DRARODOR Archiv-System")
        Me._DefaultLanguageResources.Add(_resource)

        ' The order and process entries come in two forms, with and without Positions, and each
        ' form has its own tooltip id. None of them share a key.
        _resource = New COADefaultLanguageResource("ui.ribbon.order", "Auftrag")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.order.toolTip", "Öffnet einen neuen Auftrag")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.process", "Vorgang")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.process.toolTip", "Öffnet einen neuen Vorgang")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.orderPositions", "Auftrag mit Positionen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.orderPositions.toolTip", "Öffnet einen neuen Auftrag mit Positionen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.processPositions", "Vorgang mit Positionen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.processPositions.toolTip", "Öffnet einen neuen Vorgang mit Positionen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.letter", "Brief")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.letter.toolTip", "Öffnet DRARODORTextverarbeitung")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.phonecall", "Anruf")
        Me._DefaultLanguageResources.Add(_resource)

        ' The parenthesised remark is part of the stored text and is sent for translation together
        ' with the rest of the sentence.
        _resource = New COADefaultLanguageResource("ui.ribbon.phonecall.toolTip", "Rufe diesen Kontakt in CRM an (Nur, wenn CRM installiert ist)")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.inquiry", "Anfrage")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.selectSupplier", "Lieferanten auswählen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.selectSupplier.toolTip", "Auswählen der Empfänger aus den DRARODOR Lieferanten")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.sendInquiry", "Senden")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.sendInquiry.toolTip", "E-Mail an die ausgewählten Empfänger versenden")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.newsletter", "Kunden Newsletter")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.sendNewsletter", "Kunden-Newsletter Senden")
        Me._DefaultLanguageResources.Add(_resource)

        ' The trailing space is part of the stored German text and is sent for translation
        ' together with it.
        _resource = New COADefaultLanguageResource("ui.ribbon.sendNewsletter.toolTip", "Excel-Tabelle (10/3) mit Empfängern auswählen und Newsletter versenden. ")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.insert", "Einfügen")
        Me._DefaultLanguageResources.Add(_resource)

        ' "Anrede einfügen" is also the text of ui.action.salutationAdd and of two form headers
        ' further down. Each id is still its own entry and, when missing, is translated
        ' separately.
        _resource = New COADefaultLanguageResource("ui.ribbon.insert.salutation", "Anrede einfügen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.insert.salutation.toolTip", "Anrede aus DRARODOR Office ermitteln, auswählen und einfügen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.boilerPlateTexts", "Textbausteine")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.boilerPlateTextInsert", "Textbaustein einfügen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.boilerPlateTextInsert.toolTip", "Textbaustein auswählen und in E-Mail einfügen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.boilerPlateTextsImport", "Textbausteine importieren")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.boilerPlateTextsImport.toolTip", "Textbausteine aus DRARODOR Office nach Outlook importieren")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.help", "Hilfe")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.about", "Über WelleRex")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.about.toolTip", "Informationen zu WelleRex")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.email", "E-Mail")
        Me._DefaultLanguageResources.Add(_resource)

        'Neue E-mail - Nachricht
        _resource = New COADefaultLanguageResource("ui.ribbon.newEmail", "Neue" & vbNewLine & "E-Mail-Nachricht")
        ' The text just created holds a vbNewLine, so the label is stored on two lines. The line
        ' break is URL-encoded like any other character when this entry is sent for translation.
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.newEmail.toolTip", "Erstellt eine neue E-Mail-Nachricht")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.ribbon.group.info has the same text as ui.ribbon.info and ui.action.info, but the
        ' three ids are separate entries.
        _resource = New COADefaultLanguageResource("ui.ribbon.group.info", "Info")
        Me._DefaultLanguageResources.Add(_resource)

        ' Several ids hold the text Version, one per form, and each is looked up by its own key.
        _resource = New COADefaultLanguageResource("ui.ribbon.group.info.label.version", "Version")
        Me._DefaultLanguageResources.Add(_resource)

        'ORDER MANAGEMENT
        _resource = New COADefaultLanguageResource("ui.ribbon.groupOrder", "Auftrag/Angebot/Dispo-BE")
        ' The slashes are literal characters of the group label and are sent for translation as
        ' part of the text.
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.orderEditOrder", "Bearbeiten")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.orderEditOrder.toolTip", "Öffnet den Vorgang entsprechend der Kommissions-Nummer im Betreff")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.orderSchedule", "Termin")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.orderSchedule.toolTip", "Öffnet das Terminmanagement entsprechend der Kommissions-Nummer im Betreff")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.orderPrint", "Druck")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.orderPrint.toolTip", "Öffnet die Ausdrucke entsprechend der Kommissions-Nummer im Betreff")
        Me._DefaultLanguageResources.Add(_resource)

        'Ordner Öffnen
        _resource = New COADefaultLanguageResource("ui.ribbon.groupFolder", "Ordner öffnen")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.ribbon.folderCustomer and ui.frmRecipients.customer share the German text Kunde but
        ' are looked up separately.
        _resource = New COADefaultLanguageResource("ui.ribbon.folderCustomer", "Kunde")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.folderCustomer.toolTip", "Öffnet den Kundenordner anhand der E-Mail-Adresse")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.folderSupplier", "Lieferant")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.folderSupplier.toolTip", "Öffnet den Lieferantenordner anhand der E-Mail-Adresse")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.ribbon.folderOrder shares the text Vorgang with ui.ribbon.process and
        ' ui.frmAskProcessType.gbSelect.header, under three different keys.
        _resource = New COADefaultLanguageResource("ui.ribbon.folderOrder", "Vorgang")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.folderOrder.toolTip", "Öffnet den Vorgangsordner entsprechend der Kommissions-Nummer im Betreff")
        Me._DefaultLanguageResources.Add(_resource)

        'Mail Job
        _resource = New COADefaultLanguageResource("ui.ribbon.groupMailJob", "Mail Job")
        Me._DefaultLanguageResources.Add(_resource)

        ' Label and tooltip of the demo entry carry the same text. They are still two ids and cost
        ' two sets of translations when missing.
        _resource = New COADefaultLanguageResource("ui.ribbon.mailJobDemo", "MailJob-Demo")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.mailJobDemo.toolTip", "MailJob-Demo")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.mailJobTemplate", "MailJob-Vorlage mit Signatur anlegen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.mailJobTemplate.toolTip", "MailJob-Vorlage mit Signatur anlegen")
        Me._DefaultLanguageResources.Add(_resource)
        ' From here on, some entries follow each other without blank lines. The spacing has no
        ' effect; only the order of the Add calls matters.
        _resource = New COADefaultLanguageResource("ui.ribbon.mailJob.caption", "Mail Job Vorlage")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.ribbon.mailJob.questiontext1", "Möchten Sie wirklich eine neue Vorlage anlegen?")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.ribbon.mailJob.questiontext2", "Das ist nur notwendig, wenn automatische Mails bisher ohne Signatur versendet werden.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.ribbon.mailJob.infotext", "Vorlage erfolgreich angelegt.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.action.salutationAdd", "Anrede einfügen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.action.ok", "Ok")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.action.cancel and ui.frmProjectManagementNewRow.button.cancel share the text
        ' Abbrechen but are separate keys.
        _resource = New COADefaultLanguageResource("ui.action.cancel", "Abbrechen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.action.create", "Erstellen")

        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.action.info", "Info")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.functionNotAvailible", "Diese Funktion steht leider zur Zeit nicht zur Verfügung")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.email.recipient", "Empfänger")
        Me._DefaultLanguageResources.Add(_resource)

        ' The plain and .newsletter headers are distinct keys, each with its own text and its own
        ' translations.
        _resource = New COADefaultLanguageResource("ui.frmRecipients.header", "Anfragen versenden")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmRecipients.header.newsletter", "Newsletter versenden")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmRecipients.listHeader", "Anfrage wird an folgende Empfänger versendet")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmRecipients.listHeader.newsletter", "Der Newsletter wird an folgende Empfänger versendet")
        Me._DefaultLanguageResources.Add(_resource)

        ' The notSent text is two sentences in one entry, so it is translated as a single text.
        _resource = New COADefaultLanguageResource("ui.frmRecipients.listHeader.newsletter.notSent", "An die unten aufgeführten Empfänger konnten keine E-Mails versendet werden. Die anderen E-Mails wurden versendet.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmRecipients.supplier", "Lieferant")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmRecipients.customer", "Kunde")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmRecipients.salutation", "Anrede")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.frmRecipients.email shares the text E-Mail with ui.ribbon.email and with the
        ' project-management email header, under separate keys.
        _resource = New COADefaultLanguageResource("ui.frmRecipients.email", "E-Mail")
        Me._DefaultLanguageResources.Add(_resource)

        'Anrede
        _resource = New COADefaultLanguageResource("ui.frmRecipients.infoSalutation", "Die Anrede wird am Textanfang automatisch eingfügt." & vbNewLine & "Falls sie an einer anderen Stelle stehen soll, dann bitte folgenden Platzhalter für die Anrede einfügen:" & vbNewLine & "$Anrede$")
        ' The text just built joins three parts with vbNewLine, and its last line is the marker
        ' $Anrede$. The whole string, marker included, is sent for translation; no part of it is
        ' held back.
        Me._DefaultLanguageResources.Add(_resource)

        'Betreff
        _resource = New COADefaultLanguageResource("ui.frmRecipients.subject", "Betreff")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.frmInfo.header has the same text as ui.ribbon.about, but each is looked up by its own
        ' key.
        _resource = New COADefaultLanguageResource("ui.frmInfo.header", "Über WelleRex")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmInfo.detail.version", "Version")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.frmInfo.detail.date shares Datum with the project-management date header further
        ' down.
        _resource = New COADefaultLanguageResource("ui.frmInfo.detail.date", "Datum")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmInfo.detail.instance", "Instanz")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmInfo.detail.appPath", "Anwendungs-Pfad")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmInfo.detail.drarodorPath", "DRARODOR-Pfad")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmInfo.detail.configurationPath", "Konfigurations-Pfad")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.selectRecipientsFirst", "Bitte zunächst Empfänger auswählen!")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmRecipients.emailsAreSent", "E-Mails wurden versendet!")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.emailsWillBeSend", "Die E-Mails werden jetzt versendet.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.salutationAddAuto", "Möchten Sie, dass zu Beginn der E-Mail eine personalisierte Anrede eingefügt wird?")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.noEmailAddressesFoundOut", "Es konnten keine E-Mail Addressen ermittelt werden")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.noActiveoutlookWindow", "Keine aktive Outlook Oberfläche")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.noEmailSelected", "Keine E-Mail ausgewählt")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.noEmailAddressesForFurtherHandling", "Es konnten keine E-Mail-Adressen für die Weiterverarbeitung ermittelt werden.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.noSenderAddressFound", "Die Absender-Adresse konnte nicht ermittelt werden.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.errorOnGetEmailAddressFromExchange", "Fehler bei der Ermittlung der E-Mail-Adresse vom Exchange-Server.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.errorOnGetRecipientAddresses", "Die Empänger-Adressen konnten nicht ermittelt werden.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.errorOnGetSomeRecipientAddresses", "Einzelne Empänger-Adressen konnten nicht ermittelt werden.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.errorOnGetSomeEmailAddresses", "Es konnten nicht alle E-Mail-Adressen ermittelt werden.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.continueWithAddresses", "Soll mit den folgenden E-Mail-Adressen fortgesetzt werden?")
        Me._DefaultLanguageResources.Add(_resource)

        ' The newsletter info texts are separate ids, one per paragraph or list item. The numbers
        ' in the ids run 01 to 08 here and continue at 15 and 30 further down.
        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.01", "Die erstellte E-Mail wird an die Empfänger versendet, die in der nachfolgend auszuwählenden Excel-Datei enthalten sind.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.02", "Die Excel-Datei muss eine der beiden folgenden Anforderungen erfüllen:")
        Me._DefaultLanguageResources.Add(_resource)

        ' The doubled quotes give one literal quote mark in the text.
        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.03", "1. erstellt über ""10/3 Newsletter-Verwaltung über Excel""")
        Me._DefaultLanguageResources.Add(_resource)

        ' Column names such as AnredeBrief and eMail sit inside the text, so they are sent for
        ' translation too; nothing marks them as names to keep.
        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.04", "2. Excel-Tabelle, die mindestens die 2 Spalten ""AnredeBrief"" (persönliche Anrede) und ""eMail"" enthält. Zusätzlich wird noch die Spalte ""Name1"" (Kundenname) ausgewertet. Die Überschriften müssen in der ersten Zeile stehen.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.05", "Persönliche Anrede:")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.06", "1. Die persönliche Anrede wird am Anfang des E-Mail-Textes eingefügt.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.07", "2. Ist allerdings im E-Mail-Text der Platzhalter $Anrede$ vorhanden, so wird die persönliche Anrede an dieser Stelle eingefügt.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.08", "3. Soll keine persönliche Anrede eingefügt werden, so kann dies in einer späteren Abfrage unterdrückt werden.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.header", "Kunden-Newsletter Versand")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.fileOpen.header", "Excel-Tabelle mit den Newsletter-Empfängern auswählen.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.invalid.fileFormat", "Ungültiges Dateiformat")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.no.file", "Die ausgewählte Datei ist nicht vorhanden.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.noEmailAddresses", "Die ausgewählte Datei enthält keine E-Mail Empfänger.")
        Me._DefaultLanguageResources.Add(_resource)

        ' {0} is a composite-format placeholder, so with 4 the text reads "Es wurden 4 Einträge
        ' …".
        _resource = New COADefaultLanguageResource("ui.message.newsletter.notUsedAddresses", "Es wurden {0} Einträge mit fehlerhaften E-Mail-Adressen ausgelassen.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.progress.header", "Newsletterversand")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.readRecipients.progress.subHeader", "Newsletterempfänger einlesen")
        Me._DefaultLanguageResources.Add(_resource)

        ' Two placeholders: with 3 and 10 this reads "Empfänger 3 von 10".
        _resource = New COADefaultLanguageResource("ui.message.newsletter.readRecipients.progress.countMask", "Empfänger {0} von {1}")
        Me._DefaultLanguageResources.Add(_resource)

        ' {0:f0} prints a number with no decimals, so 12.7 shows as "13".
        _resource = New COADefaultLanguageResource("ui.message.newsletter.readRecipients.progress.speedMask", "{0:f0} Empfänger pro Sekunde")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.send.progress.subHeader", "Newsletter versenden")
        Me._DefaultLanguageResources.Add(_resource)

        ' Same two-placeholder form as the recipient counter: with 5 and 20 it reads "E.Mail 5 von
        ' 20".
        _resource = New COADefaultLanguageResource("ui.message.newsletter.send.progress.countMask", "E.Mail {0} von {1}")
        Me._DefaultLanguageResources.Add(_resource)

        ' Like the recipient rate, {0:f0} rounds to a whole number, so a rate of 0.4 e-mails per
        ' second shows as "0".
        _resource = New COADefaultLanguageResource("ui.message.newsletter.send.progress.speedMask", "{0:f0} E-Mails pro Sekunde")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.frmSettings.header shares the text Einstellungen with ui.ribbon.settings and
        ' ui.ribbon.settings.cmdSettings further down.
        _resource = New COADefaultLanguageResource("ui.frmSettings.header", "Einstellungen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.archive.header", "Archivierung")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.view.header", "Anzeige")
        Me._DefaultLanguageResources.Add(_resource)

        ' The three view settings differ only in where the tab is shown (main view, new e-mail or
        ' opened e-mail), and each has its own key.
        _resource = New COADefaultLanguageResource("ui.frmSettings.view.activateDRARODORTabInMainViewCheck", "DRARODOR-AddIn in der Hauptansicht als Standard-Reiter anzeigen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.view.activateDRARODORTabInNewEmailViewCheck", "DRARODOR-AddIn beim Erstellen einer neuen E-Mail als Standard-Reiter anzeigen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.view.activateDRARODORTabInSingleEmailViewCheck", "DRARODOR-AddIn beim Öffnen einer E-Mail als Standard-Reiter anzeigen")
        Me._DefaultLanguageResources.Add(_resource)

        ' A long paragraph with doubled quotes around a button name. It is stored and translated
        ' as one text, quotes included.
        _resource = New COADefaultLanguageResource("ui.frmSettings.archive.info", "Mit der einfachen E-Mail Archivierung aus Outlook können Sie E-Mails direkt aus Outlook archivieren und über DRARODORArchivInfo einsehen. Für Empfangene E-Mails steht der Button ""In DRARODOR Archivieren"" zur Verfügung. Beim Versenden von E-Mails erscheint beim Versenden eine Abfrage, ob die E-Mail archiviert werden soll.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.archive.sendcheck", "E-Mail-Archivierung beim Senden aktivieren")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.archive.settings", "Einstellungen Absender E-Mail Adresse")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.reset.header", "Einstellungen zurücksetzen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.reset.info", "Mit dem Zurücksetzen werden alle Einstellungen gelöscht und die Verbindung zum DRARODOR-Verzeichnis wird getrennt. Outlook wird nach dem Zurücksetzen beendet.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.reset.button", "Einstellungen zurücksetzen und DRARODOR-Verzeichnis trennen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.reset.request", "Sollen die Einstellungen wirklich zurückgesetzt werden?")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.version", "Version")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frm.status.drarodorOfficePathHeader", "DRARODOROffice Pfad")
        Me._DefaultLanguageResources.Add(_resource)

        'CRM
        _resource = New COADefaultLanguageResource("ui.frmSettings.crm.header", "CRM")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.crm.openOnEmailSelectionChange", "Info aus dem CRM-System beim Markieren einer E-Mail anzeigen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmSettings.crm.openOnEmailOpen", "Info aus dem CRM-System beim Öffnen einer E-Mail anzeigen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmArchiveSettings.header", "Archiv-Einstellungen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmArchiveSettings.groupAddresses", "E-Mail-Adressen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmArchiveSettings.ownAddressesHeader", "Eigene E-Mail-Adressen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmArchiveSettings.notAutoAddressesHeader", "Keine automatische Erkennung für folgende E-Mail-Adressen")
        Me._DefaultLanguageResources.Add(_resource)
        ' The wildcard forms in this text are only shown to the user; no address matching happens
        ' in this class.
        _resource = New COADefaultLanguageResource("ui.frmArchiveSettings.addressesInfo", "Möglich sind in allen Feldern z. B.: info@beispiel.example, *@beispiel.example, *@*.beispiel.*")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmArchiveSettings.cmdSaveToServer", "Auf Server speichern")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmArchiveSettings.cmdLoadFromServer", "Vom Server laden")
        Me._DefaultLanguageResources.Add(_resource)


        ' The process-type form entries start here. rbInquiry shares the text Anfrage with
        ' ui.ribbon.inquiry.
        _resource = New COADefaultLanguageResource("ui.frmAskProcessType.header", "Vorgang erstellen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmAskProcessType.info", "Bitte Vorgang auswählen, der erstellt werden soll")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmAskProcessType.gbSelect.header", "Vorgang")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmAskProcessType.rbOffer", "Angebot")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmAskProcessType.rbCalendarOffer", "Kalender-Angebot")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmAskProcessType.rbInquiry", "Anfrage")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.email.category.archived", "in DRARODOR archiviert")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.email.category.ignored", "für DRARODOR ignoriert")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.ribbon.archive differs from ui.ribbon.archiv further up only by its final letter. The
        ' two ids are separate entries with different German texts.
        _resource = New COADefaultLanguageResource("ui.ribbon.archive", "Archivierung")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.archive.cmdArchive", "In DRARODOR archivieren")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.archive.cmdArchive.toolTip", "E-Mail mit Auftrag und Kunde oder Lieferant verknüpfen und in DRARODOR archivieren.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.settings", "Einstellungen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.settings.cmdSettings", "Einstellungen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.settings.cmdSettings.toolTip", "Einstellungen zum AddIn")
        Me._DefaultLanguageResources.Add(_resource)

        '------ E-Mail Reminder ------'
        _resource = New COADefaultLanguageResource("ui.ribbon.emailReminder", "DRARODOR E-Mail Reminder")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.ribbon.emailReminder and ui.ribbon.emailReminder.emailReminder carry the same text.
        ' The popup-menu block further down repeats these texts again under ui.popupMenu ids.
        _resource = New COADefaultLanguageResource("ui.ribbon.emailReminder.emailReminder", "DRARODOR E-Mail Reminder")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.emailReminder.emailReminder.toolTip", "Der DRARODOR E-Mail Reminder bringt die E-Mail wieder in Erinnerung.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.emailReminder.emailReminderOverview", "DRARODOR E-Mail Reminder Übersicht")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.ribbon.emailReminder.emailReminderOverview.toolTip", "Übersicht der konfigurierten Erinnerungen mit Änderungsmöglichkeit.")
        Me._DefaultLanguageResources.Add(_resource)
        '------ E-Mail Reminder ------'

        _resource = New COADefaultLanguageResource("ui.message.archive.askOnSend", "E-Mail in DRARODOR archivieren?")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.msg.header", "DRARODOR Outlook AddIn")
        Me._DefaultLanguageResources.Add(_resource)
        ' {0} is a composite-format placeholder; formatted with "Ablage" the text reads "E-Mail in
        ' Ablage archivieren?".
        _resource = New COADefaultLanguageResource("ui.frmAskArchiv.askReplace", "E-Mail in {0} archivieren?")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmAskArchiv.never", "E-Mails nie archivieren")
        Me._DefaultLanguageResources.Add(_resource)
        ' Ja and Nein occur only in these two keys of the archive question.
        _resource = New COADefaultLanguageResource("ui.frmAskArchiv.yes", "Ja")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmAskArchiv.no", "Nein")
        Me._DefaultLanguageResources.Add(_resource)

        ' The first-start messages are split over several ids, one per sentence, and each is
        ' translated on its own.
        _resource = New COADefaultLanguageResource("ui.init.msg.fistStart", "Outlook wird das erste Mal in Verbindung mit DRARODOR Office gestartet.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.init.msg.settingsNeeded", "Hier sind mehrere Einstellungen erforderlich.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.init.msg.header", "DRARODOR Office in Outlook")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.init.msg.askEmail", "Bitte geben Sie Ihre E-Mail-Adresse ein.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.init.msg.outlookWillBeClosed", "Outlook wird jetzt beendet.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.init.msg.outlookMustBeRestarted", "Starten Sie es bitte erneut.")
        Me._DefaultLanguageResources.Add(_resource)

        ' The part before | is the description and the part after it is the pattern, in the form a
        ' file dialog Filter expects.
        _resource = New COADefaultLanguageResource("ui.newsletter.filterExcel", "Excel-Dateien (*.xls)|*.xls")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.newsletter.salutationDefault", "Sehr geehrte Damen und Herren")
        Me._DefaultLanguageResources.Add(_resource)

        ' These texts continue the newsletter info list. Their leading "3." to "6." are part of
        ' each text and are not derived from the ids.
        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.15", "3. Es dürfen keine Überschriften doppelt vorhanden sein.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.16", "4. Die Spalte ""Name1"" (Kundenname) wird für Infos ausgewertet.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.17", "5. Alle vorhandenen Spalten können als Platzhalter verwendet werden.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.18", "6. Falls die Spalte ""Betreff"" Einträge enthält, so werden diese als E-Mail-Betreff übernommen.")
        Me._DefaultLanguageResources.Add(_resource)

        ' ui.message.newsletter.info.30 is a one-word heading; 31 to 33 then describe the
        ' $Spaltenname$ placeholder format in plain text.
        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.30", "Platzhalter")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.31", "Alle Spaltenüberschriften der Excel-Datei können innerhalb des E-Mail-Textes und des Betreffs als Platzhalter verwendet werden. Dabei ist folgendes zu beachten:")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.32", "1. Format der Platzhalter: $Spaltenname$")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.newsletter.info.33", "2. Ein Platzhalter muss in in eins ohne Korrekturen eingetippt werden. Sind Korrekturen erforderlich, so ist der gesamte Platzhalter zu ersetzen.")
        Me._DefaultLanguageResources.Add(_resource)

        ' This text names the subfolder directly, while ui.message.emailSend.archivNotPossible
        ' further down has {0} in its place.
        _resource = New COADefaultLanguageResource("ui.message.newsletter.archivSendNotPossible", "Archivierung ist nicht möglich. Legen Sie bitte im Ordner 'Gesendete Elemente' einen Unterordner 'DRARODOR_Send_Archiv' an.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.boilerplates.import.done", "Import der Textbausteine abgeschlossen.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.boilerplates.import.info", "Alle Textbausteine aus DRARODOR Office werden als Schnellbausteine importiert. Dabei werden gleichnamige bestehende Schnellbausteine überschreiben.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.message.boilerplates.import.askdo", "Soll der Import jetzt durchgeführt werden?")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.progress.boilerplates.import.header", "Textbausteine importieren")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.progress.boilerplates.import.subheader", "Textbausteine aus DRARODOR Office importieren")
        Me._DefaultLanguageResources.Add(_resource)

        ' With 12 and 40 the counter reads "Textbaustein 12 von 40".
        _resource = New COADefaultLanguageResource("ui.progress.boilerplates.import.mask.count", "Textbaustein {0} von {1}")
        Me._DefaultLanguageResources.Add(_resource)

        ' Same f0 formatting as the rates above, but this rate is per minute, not per second.
        _resource = New COADefaultLanguageResource("ui.progress.boilerplates.import.mask.speed", "{0:f0} Textbausteine pro Minute")
        Me._DefaultLanguageResources.Add(_resource)

        ' These ids use the prefix ui.massage, and keys are matched exactly, so callers must use
        ' that spelling to find them.
        _resource = New COADefaultLanguageResource("ui.massage.boilerplates.import.done.start", "Import der Textbausteine nach Outlook abgeschlossen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.massage.boilerplates.import.done.imported.one", "1 Textbaustein importiert")
        Me._DefaultLanguageResources.Add(_resource)

        ' Only the .multi texts carry {0}; the .one texts have the count 1 written into them. With
        ' 3, the .multi text reads "3 Textbausteine importiert".
        _resource = New COADefaultLanguageResource("ui.massage.boilerplates.import.done.imported.multi", "{0} Textbausteine importiert")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.massage.boilerplates.import.done.notimported.one", "1 Textbaustein nicht importiert")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.massage.boilerplates.import.done.notimported.multi", "{0} Textbausteine nicht importiert")
        Me._DefaultLanguageResources.Add(_resource)


        ' The ui.massage.form prefix is shared by both salutation forms below. Their headers hold
        ' the same text but are separate keys.
        _resource = New COADefaultLanguageResource("ui.massage.form.salutations.header", "Anrede einfügen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.form.salutations.info", "Bitte Anrede auswählen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.form.salutations.grid.header.salutation", "Anrede")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.form.salutations.message.pleaseSelect", "Bitte wählen Sie eine Anrede aus!")
        Me._DefaultLanguageResources.Add(_resource)
        ' This text is repeated word for word under ui.massage.open_folder further down. Each copy
        ' is its own key and is translated on its own.
        _resource = New COADefaultLanguageResource("ui.massage.insert.salutations.message.noMailAddressRecognized", "Outlook hat noch keine Empfänger-E-Mail-Adresse erkannt, dies ist daran zu erkennen, dass der E-Mail-Empfänger noch nicht unterstrichen ist.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.insert.salutations.message.noSalutationPossible", "In diesem Zustand kann keine Anrede ermittelt werden.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.insert.salutations.message.setAddressOrWait", "Falls noch kein E-Mail-Empfänger eingetragen ist, tragen Sie diesen bitte ein, ansonsten warten Sie bitte wenige Sekunden und versuchen es dann erneut.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.insert.salutations.message.noDataFound", "Keine passenden Daten gefunden")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.massage.open_folder.message.noMailAddressRecognized", "Outlook hat noch keine Empfänger-E-Mail-Adresse erkannt, dies ist daran zu erkennen, dass der E-Mail-Empfänger noch nicht unterstrichen ist.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.open_folder.message.noSalutationPossible", "In diesem Zustand kann kein Verzeichnis ermittelt werden.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.open_folder.message.setAddressOrWait", "Falls noch kein E-Mail-Empfänger eingetragen ist, tragen Sie diesen bitte ein, ansonsten warten Sie bitte wenige Sekunden und versuchen es dann erneut.")
        Me._DefaultLanguageResources.Add(_resource)


        _resource = New COADefaultLanguageResource("ui.massage.form.autoSalutations.header", "Anrede einfügen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.form.autoSalutations.info", "Soll eine der folgenden Anreden eingefügt werden?")
        Me._DefaultLanguageResources.Add(_resource)
        ' The autoSalutations texts from Standard to Guten Tag + Nachname are option labels. Their
        ' plus signs are literal and are percent-encoded as %2B when sent for translation.
        _resource = New COADefaultLanguageResource("ui.massage.form.autoSalutations.salutationDefault", "Standard")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.form.autoSalutations.salutationHelloFirstName", "Hallo + Vorname")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.form.autoSalutations.salutationHelloLastName", "Hallo + Nachname")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.massage.form.autoSalutations.salutationGoodDay", "Guten Tag + Nachname")
        Me._DefaultLanguageResources.Add(_resource)
        ' ui.action.insert has the text Einfügen, the same as ui.ribbon.insert. insertNever and
        ' insertAllways are separate keys with their own texts.
        _resource = New COADefaultLanguageResource("ui.action.insertNever", "Nie einfügen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.action.insertAllways", "Immer einfügen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.action.insert", "Einfügen")
        Me._DefaultLanguageResources.Add(_resource)

        ' The plural askMultiReplace follows the same {0} form as askReplace further up.
        _resource = New COADefaultLanguageResource("ui.frmAskArchiv.askMultiReplace", "E-Mails in {0} archivieren?")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.multiEmail.askAutoArchiv", "Sollen die E-Mails bei eindeutiger Zurodnung automatisch archiviert werden?")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.multiEmail.askCreateUserTask", "Soll bei eindeutiger Zuordnung zum Vorgang ein Termin erstellt werden?")
        Me._DefaultLanguageResources.Add(_resource)

        ' The argument formatted into {0} replaces the placeholder, so the sentence names that
        ' folder between the single quotes.
        _resource = New COADefaultLanguageResource("ui.message.emailSend.archivNotPossible", "Archivierung ist nicht möglich. Legen Sie bitte im Ordner 'Gesendete Elemente' einen Unterordner '{0}' an.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.frmAskOrderItemsSource.text", "Datenquelle für Positionsdaten")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmAskOrderItemsSource.header", "Diese E-Mail besitzt Dateianlagen. Bitte wählen Sie aus, woher die Positionsdaten extrahiert werden sollen:")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmAskOrderItemsSource.colSource", "Datenquelle")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmAskOrderItemsSource.emailText", "E-Mail Text")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmAskOrderItemsSource.msgSelection", "Bitte wählen Sie eine Datenquelle für die Erkennung der Positionsdaten aus.")
        Me._DefaultLanguageResources.Add(_resource)

        '======== E-Mail Reminder ====='
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminder", "DRARODOR E-Mail Reminder")
        ' The popup-menu entries repeat ribbon texts under ui.popupMenu ids. A text change has to
        ' be made under both ids to keep them alike.
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminder.toolTip", "Der DRARODOR E-Mail Reminder bringt die E-Mail wieder in Erinnerung.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderOverview", "DRARODOR E-Mail Reminder Übersicht")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderOverview.toolTip", "Übersicht der konfigurierten Erinnerungen mit Änderungsmöglichkeit.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack", "E-Mail zurückstellen für")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack.toolTip", "E-Mail nach der vorgegebenen Wartezeit wieder zur Anzeige bringen")
        Me._DefaultLanguageResources.Add(_resource)
        ' The durations in these labels are plain text; no time span is computed from these
        ' entries.
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack15Minutes", "15 Minuten")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack15Minutes.toolTip", "E-Mail nach 15 Minuten wieder zur Anzeige bringen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack30Minutes", "30 Minuten")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack30Minutes.toolTip", "E-Mail nach 30 Minuten wieder zur Anzeige bringen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack45Minutes", "45 Minuten")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack45Minutes.toolTip", "E-Mail nach 45 Minuten wieder zur Anzeige bringen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack1Day", "1 Tag")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack1Day.toolTip", "E-Mail nach 1 Tag wieder zur Anzeige bringen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack7Days", "7 Tage")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack7Days.toolTip", "E-Mail nach 7 Tagen wieder zur Anzeige bringen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack14Days", "14 Tage")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailReminderSetBack14Days.toolTip", "E-Mail nach 14 Tagen wieder zur Anzeige bringen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailToProjectManagement", "In das Projektmanagement einfügen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailToProjectManagement.toolTip", "Die E-Mail wird mit einer Aufgabe im DRARODOR Projektmanagement verknüpft")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailToProjectManagementByMask", "DRARODOR Projektmanagement")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.emailToProjectManagementByClipboard", "Über die Zwischenablage")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.crmByEmailAddress", "CRM öffnen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.popupMenu.crmByEmailAddress.toolTip", "Kontakt im CRM über die E-Mail-Adresse suchen")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.userElements.emailReminder.noReminderFromReminderEmail", "Aus einer DRARODOR E-Mail Reminder E-Mail kann kein neuer DRARODOR E-Mail Reminder erstellt werden.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.userElements.ribEmailReminderCmdEmailReminderCreate", "DRARODOR E-Mail Reminder erstellen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.userElements.ribEmailReminderCmdEmailReminderCreateAdd", "An DRARODOR E-Mail Reminder anhängen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.userElements.puMenu.emailReminderCmdEmailReminderCreate", "DRARODOR E-Mail Reminder erstellen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.userElements.puMenu.emailReminderCmdEmailReminderAdd", "An DRARODOR E-Mail Reminder anhängen")
        Me._DefaultLanguageResources.Add(_resource)
        ' These error texts contain member names as plain text, so renaming those members does not
        ' change the texts.
        _resource = New COADefaultLanguageResource("ui.userElements.emailReminder.errorDoEmailReminderFromRibbon", "COAUserElements.DoEmailReminderFromRibbon Fehler")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.userElements.emailReminder.errorAddToEmailReminderFromRibbon", "COAUserElements.AddToEmailReminderFromRibbon Fehler")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.userElements.emailReminder.errorStartEmailReminder", "COAUserElements.StartEmailReminder Fehler")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.userElements.emailReminder.noEmailReminders", "Es sind keine DRARODOR E-Mail Reminder vorhanden")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.userElements.emailReminder.errorAddToEmailReminder", "COAUserElements.StartEmailReminder Fehler")
        Me._DefaultLanguageResources.Add(_resource)


        _resource = New COADefaultLanguageResource("ui.emailReminder.email.header", "Dies ist eine Erinnerung aus dem DRARODOR E-Mail Reminder")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.askRecommentdation", "Bitte empfehlen Sie uns weiter.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.destPath", "DRARODOR E-Mail Reminder Zielverzeichnis")
        Me._DefaultLanguageResources.Add(_resource)
        ' Each of these short fragments is translated on its own, with none of the surrounding
        ' words it may later be shown with.
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderDateInfo.today", "heute")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderDateInfo.yesterday", "gestern")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderDateInfo.terminatedFor", "Sie hatten die Erinnerung terminiert für")
        Me._DefaultLanguageResources.Add(_resource)
        ' The two terminatedForWithPlaceholder texts differ only in "den" before {0}. With
        ' "Montag", the first reads "Sie hatten die Erinnerung für Montag terminiert."
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderDateInfo.terminatedForWithPlaceholder", "Sie hatten die Erinnerung für {0} terminiert.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderDateInfoDate.terminatedForWithPlaceholder", "Sie hatten die Erinnerung für den {0} terminiert.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderDateInfo.Hour", "Uhr")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.repeat", "Wiederholung")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.no", "keine")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.hourTo", "Uhr bis zum")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.dayOn", "am")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.dayLast", "am letzten")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.MonthIn", "im")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.daily.daily", "täglich")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.daily.every", "jeden")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.daily.day", "Tag")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.daily.everyWorkday", "jeden Werktag")
        Me._DefaultLanguageResources.Add(_resource)
        ' The weekday forms from montags to sonntags are seven separate keys, one per day.
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.daily.onMonday", "montags")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.daily.onTuesday", "dienstags")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.daily.onWednesday", "mittwochs")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.daily.onThursday", "donnerstags")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.daily.onFriday", "freitags")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.daily.onSaturday", "samstags")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.daily.onSunday", "sonntags")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.weekly.weekly", "wöchentlich")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.weekly.every", "jede")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.weekly.week", "Woche")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.monthly.monthly", "monatlich")
        Me._DefaultLanguageResources.Add(_resource)
        ' .monthly.every and .daily.every both hold jeden, while .weekly.every and .yearly.every
        ' hold jede and jedes. All four are separate keys.
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.monthly.every", "jeden")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.monthly.month", "Monat")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.yearly.yearly", "jährlich")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.yearly.every", "jedes")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderRepeatInfo.yearly.year", "Jahr")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.emailReminder.email.reminderSenderInfo.SentFrom", "Diese E-Mail hätte eigentlich von folgender E-Mail-Adresse versendet werden sollen")
        Me._DefaultLanguageResources.Add(_resource)

        '------ Projektmanagement ------'
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.header", "DRARODOR Projektmanagement")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.infoEmail.header", "E-Mail")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.infoEmail.dateHeader", "Datum")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.infoEmail.senderHeader", "Absender")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.infoEmail.recipientsHeader", "Empfänger")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.infoEmail.subjectHeader", "Betreff")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.projectManagement.header", "Projektmanagement")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.projectManagement.rowGroupHeader", "Projekte")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.projectManagement.rowHeader", "Aufgaben")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.progress.loadDataHeader", "Daten laden")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.progress.loadDataInfoUsers", "Sachbearbeiter laden ...")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.progress.loadDataInfoRowGroups", "Projekte laden ...")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.progress.loadDataInfoRows", "Aufgaben laden ...")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.progress.writeDataHeader", "Daten schreiben")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.progress.writeDataConnectEmailToRow", "E-Mail mit Aufgabe verknüpfen ...")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.buttonOpenProjectManagement", "Projektmanagement öffnen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.buttonConnectToNewProjectManagementRow", "Mit neuer Aufgabe verknüpfen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.buttonConnectToSelectedProjectManagementRow", "Mit ausgewähler Aufgabe verknüpfen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.buttonCopyToClipboard", "E-Mail in Spezialzwischenablage kopieren")
        Me._DefaultLanguageResources.Add(_resource)
        ' The message box header text is the same for the connect form and for
        ' frmProjectManagementNewRow further down, under two keys.
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.msgBoxHeader", "WelleRex Projektmanagement")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.projectAdd.askRowGroup", "Bitte Projekt auswählen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.connectEmail.askRow", "Bitte Aufgabe auswählen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.connectEmail.ready", "Die E-Mail wurde mit der Aufgabe verknüpft.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmConnectToProjectManagement.version", "Version")
        Me._DefaultLanguageResources.Add(_resource)


        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.header", "DRARODOR Projektmanagement")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.newRow.header", "Neue Aufgabe")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.newRow.info", "Bitte Name und Benutzer für die neue Aufgabe festlegen.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.newRow.rowGroupHeader", "Projekt")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.newRow.rowHeader", "Aufgaben-Name")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.newRow.userHeader", "DRARODOR-Benutzer")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.newRow.sharedWithHeader", "Geteilt mit")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.button.add", "Anlegen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.button.cancel", "Abbrechen")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.progress.loadDataHeader", "Daten laden")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.progress.loadDataInfoUsers", "Benutzerdaten laden ...")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.progress.writeDataHeader", "Daten schreiben")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.progress.writeDataCreateRow", "Aufgabe anlegen ...")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.result.rowCreated", "Die Aufgabe wurde erstellt.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.msgBox.AskForRow", "Bitte einen Namen für die Aufgabe angeben.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.msgBox.header", "WelleRex Projektmanagement")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmProjectManagementNewRow.version", "Version")
        Me._DefaultLanguageResources.Add(_resource)

        ' These data-handler texts all begin with the same prefix inside the text, and that prefix
        ' is translated anew for each entry.
        _resource = New COADefaultLanguageResource("ui.projectManagementDataHandler.errorLogin", "DRARODOR Projektmanagement API: Fehler beim Login")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.projectManagementDataHandler.errorReadRowGroups", "DRARODOR Projektmanagement API: Fehler beim Lesen der Projekte")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.projectManagementDataHandler.errorReadRows", "DRARODOR Projektmanagement API: Fehler beim Lesen der Aufgaben")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.projectManagementDataHandler.errorMissingData", "DRARODOR Projektmanagement API: Fehlende Daten.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.projectManagementDataHandler.errorCreateRow", "DRARODOR Projektmanagement API: Fehler beim Anlegen einer Aufgabe")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.projectManagementDataHandler.errorConnectEmailToRow", "DRARODOR Projektmanagement API: Fehler beim Verbinden einer E-Mail mit einer Aufgabe")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.projectManagementDataHandler.errorClearUser", "Sie sind bei DRARODOR Office mit einem leeren Benutzer angemeldet. Bitte melden Sie sich mit einem Benutzer-Namen an, sonst ist die Anmeldung an das Projektmanagement nicht möglich.")
        Me._DefaultLanguageResources.Add(_resource)
        ' The six-character rule appears only inside this message; no password is checked here.
        _resource = New COADefaultLanguageResource("ui.projectManagementDataHandler.errorShortPassword", "Sie sind bei DRARODOR Office mit einem Benutzer angemeldet, der ein Passwort mit weniger als 6 Zeichen verwendet. Bitte melden Sie sich mit einem Benutzer an, dessen Passwort mindestens 6 Zeichen lang ist, sonst ist die Anmeldung an das Projektmanagement nicht möglich.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.connectToProjectManagement.isInClipboard", "E-Mail wurde in die Zwischenablage kopiert und kann in das Projektmanagement eingefügt werden.")
        Me._DefaultLanguageResources.Add(_resource)

        _resource = New COADefaultLanguageResource("ui.archive.errorMissingTool", "Archivierung ist nicht möglich, da das Tool DRARODOROutlookArchivierung.exe nicht vorhanden ist. Bitte Update erneut installieren und ggf. Ausnahme im Virenscanner bilden.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.callCrmByEmailAddress.crmCannotBeOpened", "CRM konnte nicht geöffnet werden.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.callCrmByEmailAddress.emailAddressesCannotBeFound", "Es konnten keine E-Mail-Adressen ermittelt werden.")
        Me._DefaultLanguageResources.Add(_resource)

        'frmFunctionMissing
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.buttonEnd", "Danke für den Hinweis!")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.pmHeader", "DRARODOR Projektmanagement")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.pmWelcome", "Herzlich willkommen zum DRARODOR Projektmanagement!")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.pmInfoHeader", "Nutzen Sie das DRARODOR Projektmanagement, um sich selbst und Ihren Arbeitsplatz zu organisieren.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.pmNotInstalled", "Das DRARODOR Projektmanagement ist noch nicht eingerichtet.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.pmContactDrarodor", "Nehmen Sie jetzt Kontakt mit DRARODOR GmbH auf, um diese Funktion anzufragen bzw. einzurichten.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.crmHeader", "CRMonPhone")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.crmWelcome", "Herzlich willkommen zum CRM!")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.crmInfoHeader", "Nutzen Sie das CRMonphone, um folgenden Mehrwert zu bieten:")
        Me._DefaultLanguageResources.Add(_resource)
        ' The crmInfoLine texts carry their list numbers 1. to 4. inside the text itself.
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.crmInfoLine1", "1. Blitzschnelles Telefonieren")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.crmInfoLine2", "2. Rückruf Infomeldung über das Netzwerk")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.crmInfoLine3", "3. Telefonate terminieren")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.crmInfoLine4", "4. Spaßfaktor bei der Akquise")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.crmNotInstalled", "CRMonPhone ist noch nicht eingerichtet oder nicht gestartet.")
        Me._DefaultLanguageResources.Add(_resource)
        _resource = New COADefaultLanguageResource("ui.frmFunctionMissing.crmContactDrarodor", "Nehmen Sie jetzt Kontakt mit DRARODOR GmbH auf, um diese Funktion anzufragen bzw. einzurichten.")
        ' This is the last default. An id added after it is also found missing by
        ' CheckIfAllLanguageResources on the next LoadLanguageStringsOld, which then translates
        ' only the ids the file does not yet have and writes the file.
        Me._DefaultLanguageResources.Add(_resource)

    End Sub
End Class
End Namespace
