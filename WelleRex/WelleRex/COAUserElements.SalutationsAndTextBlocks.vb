' Implements ribbon actions of an Outlook add-in that put salutations and text blocks into the
' message being composed, and that import text blocks as Quick Parts. Each action deletes a fixed
' result XML file in the local temp folder and starts the external messenger with a command such
' as /ask_salutations, /select_text_block or /import_text_blocks. It then reads that file only if
' it exists again, so a missing file means no result. The import drives a progress window through
' ShowProgressBar, InitProgressHandling, IncrementProgress, ProgressMustExit and HideProgressBar.
' These share m_frmProgress and the m_ counters, so ShowProgressBar must run before the others.
Imports DRARODOR.Common.Core
Imports DRARODORGlobalsHelper
Imports Microsoft.VisualBasic
Imports DRARODOR.UI.Globals
Imports System.Xml
Imports System.Text
Imports System.IO
Imports System.Web
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports System.Windows.Forms
Imports DRARODOR.WebCommunication.Communicator
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

Namespace WelleRex

Partial Public Class COAUserElements
    Implements Microsoft.Office.Core.IRibbonExtensibility


    ''' <summary>
    ''' Fügt eine passende Anrede in die aktuelle E-Mail ein.
    ''' </summary>
    Private Sub DoInsertSalutation()
        ' Collects the recipient addresses of the open mail and asks the messenger for salutations
        ' that fit them. It then lets the user pick one and writes it over the current selection
        ' in the mail's Word editor.
        Dim curInspector As Outlook.Inspector

        If DRARODORGlob.DrarodorApp.AddInAllowed Then
            ' The salutation can only be placed into an item that is open in its own window, which
            ' is the active inspector.
            curInspector = Globals.ThisAddIn.Application.ActiveInspector

            Dim obj As Object = curInspector.CurrentItem

            ' Items that are not mail items skip all steps and only reach the COM release at the
            ' end, without any message.
            If ((obj IsNot Nothing) AndAlso (TypeOf obj Is Outlook.MailItem)) Then
                Dim curMailItem As Outlook.MailItem = CType(obj, Outlook.MailItem)

                ' Passed to GetRecipientAddresses; its value is not read again here.
                Dim keepAttachments As Long = 0
                Dim curEAH As New COAEmailAddressHelper
                Dim curList As List(Of COAMailAddressData) = curEAH.GetRecipientAddresses(curMailItem, keepAttachments)
                Dim mailAddresses As String = ""
                ' Joins the addresses with semicolons, e.g. a@x and b@y give "a@x;b@y"; the
                ' separator is added only once the string is non-empty, so there is no leading
                ' semicolon.
                For Each curMailAddress As COAMailAddressData In curList
                    If Not String.IsNullOrWhiteSpace(mailAddresses) Then
                        mailAddresses &= ";"
                    End If
                    mailAddresses &= curMailAddress.Address
                Next

                ' Without any address the messenger is not started; the user gets a three-line
                ' hint and the item is released before leaving.
                If String.IsNullOrWhiteSpace(mailAddresses) Then
                    MsgBox(DRARODORGlob.GetResourceString("ui.massage.insert.salutations.message.noMailAddressRecognized") & vbNewLine &
                           DRARODORGlob.GetResourceString("ui.massage.insert.salutations.message.noSalutationPossible") & vbNewLine &
                           DRARODORGlob.GetResourceString("ui.massage.insert.salutations.message.setAddressOrWait"))
                    If System.Runtime.InteropServices.Marshal.IsComObject(obj) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
                    Exit Sub
                End If

                ' The old result file is deleted first so that a file from an earlier call is
                ' never read as this call's answer.
                Dim salutationFilePath As String = DRARODORGlob.DrarodorApp.DRARODORLocalTempPath & "\DRARODORAddInSalutations.xml"
                If File.Exists(salutationFilePath) Then
                    File.Delete(salutationFilePath)
                End If
                ' Gives e.g. "/emailList:a@x;b@y" as the argument to the messenger.
                Dim param As String = "/emailList:" & mailAddresses
                ' The result file is checked right after this call returns, so salutations are
                ' only found if the messenger has written them by then.
                DRARODORGlob.StartDRARODORMessenger("/ask_salutations", param, True, False)
                If File.Exists(salutationFilePath) Then
                    Dim salutationList As List(Of String) = ReadSalutationsFromXml(salutationFilePath)
                    Dim selectedSalutation As String = AskSalutationFromUser(salutationList)
                    If Not String.IsNullOrWhiteSpace(selectedSalutation) Then
                        ' The inspector's WordEditor is the Word document of the mail body; its
                        ' selection is the user's caret or marked text, which the chosen
                        ' salutation replaces.
                        Dim curDoc As Word.Document = DirectCast(curInspector.WordEditor, Word.Document)
                        Dim curSelection As Word.Selection = curDoc.Application.Selection
                        curSelection.Text = selectedSalutation
                        ' Collapses the selection to its end so the caret stands after the
                        ' salutation and further typing does not overwrite it.
                        curSelection.Start = curSelection.End
                    End If
                Else
                    ' No result file means the messenger delivered nothing; the item is released
                    ' here because the method leaves early.
                    MsgBox(DRARODORGlob.GetResourceString("ui.massage.insert.salutations.message.noDataFound"))
                    If System.Runtime.InteropServices.Marshal.IsComObject(obj) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
                    Exit Sub
                End If
            End If

            ' Common release for every path that did not leave early, including items that are not
            ' mail items.
            If obj IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(obj) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fügt einen Textbaustein aus einer Word-Datei ein.
    ''' </summary>
    Private Sub DoInsertBoilerPlateText()

        ' Declared outside the Try so the Finally block can close the document and quit Word when
        ' a step fails midway.
        Dim curWord As Word.Application = Nothing
        Dim curDoc As Word.Document = Nothing
        DRARODORGlob.WriteLog("COAUserElements.DoInsertBoilerPlateText", 311)
        Try
            ' The whole action is skipped when the text block function is not available.
            If DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_AddBoilerPlateText, False) Then
                Dim boilerPlateRetFilePath As String = DRARODORGlob.DrarodorApp.DRARODORLocalTempPath & "\DRARODORAddInTextBlocks.xml"
                If File.Exists(boilerPlateRetFilePath) Then
                    File.Delete(boilerPlateRetFilePath)
                End If
                DRARODORGlob.StartDRARODORMessenger("/select_text_block", "", True, True)
                If File.Exists(boilerPlateRetFilePath) Then
                    DRARODORGlob.WriteLog("COAUserElements.DoInsertBoilerPlateText: Rückgabedatei existiert", 31101)
                    ' An empty path comes back when the file has no usable text_block element;
                    ' File.Exists then fails and nothing is inserted.
                    Dim boilerPlateFilePath As String = ReadBoilerPlateFilePathFromXml(boilerPlateRetFilePath)
                    DRARODORGlob.WriteLog("COAUserElements.DoInsertBoilerPlateText: Textbaustein: " & boilerPlateFilePath, 31102)
                    If File.Exists(boilerPlateFilePath) Then
                        DRARODORGlob.WriteLog("COAUserElements.DoInsertBoilerPlateText: Textbausteindatei existiert.", 31102)

                        ' The target is taken from the mail editor before a second Word instance
                        ' is started, so the paste goes into the mail and not into the opened
                        ' file.
                        Dim dest As Word.Selection = DirectCast(Globals.ThisAddIn.Application.ActiveInspector().WordEditor, Word.Document).Application.Selection
                        DRARODORGlob.WriteLog("COAUserElements.DoInsertBoilerPlateText: Ziel festgelegt.", 31102)

                        ' A separate Word instance opens the text block file, keeping it apart
                        ' from the mail editor's document.
                        curWord = CType(CreateObject("Word.Application"), Word.Application)

                        ' Opened with ConfirmConversions False and ReadOnly True, so the text
                        ' block file itself is never changed.
                        curDoc = curWord.Documents.Open(boilerPlateFilePath, False, True)
                        DRARODORGlob.WriteLog("COAUserElements.DoInsertBoilerPlateText: Textbaustein geöffnet.", 31102)

                        ' Marks the whole content from its first to its last position so the
                        ' complete text block, with formatting, is copied.
                        curWord.Selection.Start = curDoc.Content.Start
                        curWord.Selection.End = curDoc.Content.End
                        DRARODORGlob.WriteLog("COAUserElements.DoInsertBoilerPlateText: Bereich markiert.", 31102)

                        ' Copying goes through the system clipboard, so whatever the user had
                        ' there is replaced.
                        curWord.Selection.Copy()
                        ' Logs the clipboard object's type and whether it holds text, to trace a
                        ' paste that comes out empty or wrong.
                        DRARODORGlob.WriteLog("COAUserElements.DoInsertBoilerPlateText: Bereich kopiert. Typ: " & System.Windows.Forms.Clipboard.GetDataObject.GetType.ToString & ", enthält Text: " & System.Windows.Forms.Clipboard.ContainsText() & " ", 31102)

                        dest.Paste()
                        DRARODORGlob.WriteLog("COAUserElements.DoInsertBoilerPlateText: Textbaustein eingefügt.", 31102)
                        ' Collapses the selection behind the pasted block so further typing
                        ' continues after it.
                        dest.Start = dest.End
                        DRARODORGlob.WriteLog("COAUserElements.DoInsertBoilerPlateText: Markierung ans Ende gesetzt.", 31102)

                        ' Closed without saving and set to Nothing so the Finally block does not
                        ' close or quit a second time.
                        curDoc.Close(SaveChanges:=Word.WdSaveOptions.wdDoNotSaveChanges)
                        curDoc = Nothing
                        curWord.Quit()
                        curWord = Nothing
                        DRARODORGlob.WriteLog("COAUserElements.DoInsertBoilerPlateText: Word geschlossen.", 31102)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Walks the InnerException chain and logs each message; the message box shows only the
            ' outer exception's text.
            Dim curEx21 As System.Exception = ex
            Do While curEx21 IsNot Nothing
                DRARODORGlob.WriteLog("RibbonEdit.CmdInsertTextBlock_Click Fehler: " & curEx21.Message, 312)
                curEx21 = curEx21.InnerException
            Loop
            MsgBox(ex.Message)
        Finally
            ' Cleans up a document and Word instance that are still open because an exception came
            ' before the normal close.
            If curDoc IsNot Nothing Then
                curDoc.Close(SaveChanges:=Word.WdSaveOptions.wdDoNotSaveChanges)
                curDoc = Nothing
            End If
            If curWord IsNot Nothing Then
                curWord.Quit()
                curWord = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Ermittelt den Dateinamen des gewählten Textbausteins aus dem Rückgabexml.
    ''' </summary>
    ''' <param name="BoilerPlateSrcFilePath">Pfad der Rückgabe-XML-Datei</param>
    ''' <returns>Dateipfad des Textbausteins</returns>
    Private Function ReadBoilerPlateFilePathFromXml(ByVal BoilerPlateSrcFilePath As String) As String
        ' Returns the file_path attribute of the first text_block element that has one, or an
        ' empty string if there is none or reading fails.
        Dim curReader As XmlReader = Nothing
        Dim boilerPlateFilePath As String = ""
        Try
            ' With no XmlResolver, external DTDs and entities in the file are not resolved.
            curReader = New XmlTextReader(BoilerPlateSrcFilePath) With {.XmlResolver = Nothing}

            While curReader.Read()
                Dim nt As XmlNodeType = curReader.NodeType
                Select Case nt
                    Case XmlNodeType.Element
                        Select Case curReader.Name
                            Case "text_block"
                                ' text_block elements without attributes are skipped, and reading
                                ' goes on to the next one.
                                If curReader.AttributeCount > 0 Then
                                    If curReader.MoveToAttribute("file_path") Then
                                        boilerPlateFilePath = curReader.Value
                                        ' Leaves at the first match, so any later text_block
                                        ' elements are ignored.
                                        Exit While
                                    End If
                                End If
                        End Select
                End Select
            End While
            curReader.Close()
        Catch ex As Exception
            DRARODORGlob.WriteLog("RibbonEdit.ReadBoilerPlateFilePathFromXml Fehler: " & ex.Message, 360)
            ' On a read error the reader is closed here and the path found so far, normally empty,
            ' is returned.
            If curReader IsNot Nothing Then curReader.Close()
        End Try

        Return boilerPlateFilePath
    End Function

    ''' <summary>
    ''' Startet die Importfunktion für Textbausteine 
    ''' </summary>
    Private Sub DoImportBoilerPlateTexts()
        Dim nrOfValues As Integer = 0
        DRARODORGlob.WriteLog("COAUserElements.DoImportBoilerPlateTexts, Start", 321)
        ' Resets the counters that ImportTextBlock increments, so the summary reports only this
        ' run.
        m_okCount = 0
        m_errorCount = 0
        ' Nothing happens unless the user confirms the import in the Yes/No dialog.
        If MsgBox(DRARODORGlob.GetResourceString("ui.message.boilerplates.import.info") &
                  vbNewLine & vbNewLine &
                  DRARODORGlob.GetResourceString("ui.message.boilerplates.import.askdo"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then

            If DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_AddBoilerPlateText, False) Then
                ' Shows the window with maximum 0 in dummy mode while the messenger runs;
                ' InitProgressHandling later switches it to step mode with the real count.
                ShowProgressBar(DRARODORGlob.GetResourceString("ui.progress.boilerplates.import.header"), DRARODORGlob.GetResourceString("ui.progress.boilerplates.import.subheader"), 0, "", "", ProgressBarShowTypes.pbstDummy)

                Try
                    ' Deleted first so a file from an earlier import is never imported again.
                    Dim boilerPlatesFilePath As String = DRARODORGlob.DrarodorApp.DRARODORLocalTempPath & "\DRARODORAddInTextBlocksImport.xml"
                    If File.Exists(boilerPlatesFilePath) Then
                        File.Delete(boilerPlatesFilePath)
                    End If
                    DRARODORGlob.StartDRARODORMessenger("/import_text_blocks", "", True, False)
                    If File.Exists(boilerPlatesFilePath) Then
                        Dim boilerPlateList As List(Of TextBlockData) = ReadTextBlocksFromXml(boilerPlatesFilePath)
                        ' The maximum is the number of complete text blocks read from the file,
                        ' and counting starts at 0.
                        InitProgressHandling(DRARODORGlob.GetResourceString("ui.progress.boilerplates.import.subheader"), DRARODORGlob.GetResourceString("ui.progress.boilerplates.import.mask.count"), DRARODORGlob.GetResourceString("ui.progress.boilerplates.import.mask.speed"), boilerPlateList.Count, 0)

                        For Each curBoilerPlate As TextBlockData In boilerPlateList
                            ' Checked before each block, so the user can stop the import between
                            ' blocks; blocks already stored stay stored.
                            If ProgressMustExit() Then
                                Exit For
                            End If
                            ' Counts the block before it is imported, so the bar includes the
                            ' block currently being worked on.
                            IncrementProgress(1)
                            ImportTextBlock(curBoilerPlate)
                            nrOfValues += 1
                        Next

                    End If
                Catch ex As Exception
                    ' A failure while reading or looping is only logged; the summary below still
                    ' reports the counts reached so far.
                    DRARODORGlob.WriteLog("RibbonEdit.DoImportBoilerPlateTexts Fehler: " & ex.Message, 329)
                End Try

                Dim msg As String = DRARODORGlob.GetResourceString("ui.massage.boilerplates.import.done.start")
                msg &= vbNewLine & vbNewLine

                ' E.g. m_okCount 3 and m_errorCount 1 add the "multi" line with 3 and the single
                ' "notimported" line; with both at 0 only the opening text is shown.
                If m_okCount = 1 Then
                    msg &= vbNewLine
                    msg &= DRARODORGlob.GetResourceString("ui.massage.boilerplates.import.done.imported.one")
                ElseIf m_okCount > 1 Then
                    msg &= vbNewLine
                    msg &= String.Format(DRARODORGlob.GetResourceString("ui.massage.boilerplates.import.done.imported.multi"), m_okCount)
                End If

                If m_errorCount = 1 Then
                    msg &= vbNewLine
                    msg &= DRARODORGlob.GetResourceString("ui.massage.boilerplates.import.done.notimported.one")
                ElseIf m_errorCount > 1 Then
                    msg &= vbNewLine
                    msg &= String.Format(DRARODORGlob.GetResourceString("ui.massage.boilerplates.import.done.notimported.multi"), m_errorCount)
                End If

                ' The progress window is closed before the summary box so it does not stay open
                ' behind the message.
                HideProgressBar()
                MsgBox(msg, MsgBoxStyle.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Liest die Textbausteindaten aus dem Importxml.
    ''' </summary>
    ''' <param name="BoilerPlatesSrcFilePath">Pfad des Importxml</param>
    ''' <returns>Liste der ausgelesenen Textbausteindaten</returns>
    Private Function ReadTextBlocksFromXml(ByVal BoilerPlatesSrcFilePath As String) As List(Of TextBlockData)
        ' Parses the file as a stream: each text_block start element begins a new TextBlockData,
        ' and each text node is assigned by the name of the element last opened. It returns an
        ' empty list when the file is missing, and the blocks gathered so far when reading fails.
        Dim curReader As XmlReader = Nothing
        Dim fieldKey As String = ""
        Dim TextBlockDataList As New List(Of TextBlockData)
        Try
            If File.Exists(BoilerPlatesSrcFilePath) Then
                curReader = New XmlTextReader(BoilerPlatesSrcFilePath) With {.XmlResolver = Nothing}

                Dim curTextBlock As TextBlockData = Nothing
                While curReader.Read()
                    Dim nt As XmlNodeType = curReader.NodeType
                    Select Case nt
                        Case XmlNodeType.Element
                            ' fieldKey keeps the name of the most recent start element, so the
                            ' next text node is routed to the matching field.
                            fieldKey = curReader.Name
                            Select Case curReader.Name
                                Case "text_block"
                                    ' The previous block is stored only when the next text_block
                                    ' begins, e.g. in
                                    ' <text_block><letter_no>5</letter_no></text_block><text_block>,
                                    ' the block with letter_no 5 is stored at the second start
                                    ' tag, if DataComplete.
                                    If Not IsNothing(curTextBlock) AndAlso curTextBlock.DataComplete Then
                                        TextBlockDataList.Add(curTextBlock)
                                    End If
                                    curTextBlock = New TextBlockData
                            End Select
                        Case XmlNodeType.Text
                            Select Case fieldKey
                                Case "letter_no"
                                    ' Field text that appears before the first text_block element
                                    ' has no block to go to and is ignored.
                                    If IsNothing(curTextBlock) Then
                                        Continue While
                                    End If
                                    curTextBlock.LetterNo = curReader.Value

                                Case "letter_text_block_position"
                                    If IsNothing(curTextBlock) Then
                                        Continue While
                                    End If
                                    curTextBlock.LetterTextBlockPosition = curReader.Value

                                Case "name_of_letter"
                                    If IsNothing(curTextBlock) Then
                                        Continue While
                                    End If
                                    curTextBlock.NameOfLetter = curReader.Value

                                Case "letter_name"
                                    If IsNothing(curTextBlock) Then
                                        Continue While
                                    End If
                                    curTextBlock.LetterName = curReader.Value

                                Case "letter_path"
                                    If IsNothing(curTextBlock) Then
                                        Continue While
                                    End If
                                    curTextBlock.LetterPath = curReader.Value

                                Case "letter_name_doc"
                                    If IsNothing(curTextBlock) Then
                                        Continue While
                                    End If
                                    curTextBlock.LetterNameDoc = curReader.Value

                                Case "customer_name1"
                                    If Not IsNothing(curTextBlock) Then
                                        curTextBlock.CustomerName1 = curReader.Value
                                    End If

                            End Select
                    End Select
                End While
                ' The last block has no following text_block start tag, so it is stored here after
                ' the loop.
                If Not IsNothing(curTextBlock) AndAlso curTextBlock.DataComplete Then
                    TextBlockDataList.Add(curTextBlock)
                End If
                curReader.Close()
            End If
        Catch ex As Exception
            DRARODORGlob.WriteLog("RibbonEdit.ReadTextBlocksFromXml Fehler: " & ex.Message, 339)
            If curReader IsNot Nothing Then curReader.Close()
        End Try

        Return TextBlockDataList

    End Function

    ''' <summary>
    ''' Importiert ein Textbaustein in Word.
    ''' </summary>
    ''' <param name="tb">Daten des Textbausteins</param>
    Private Sub ImportTextBlock(ByVal tb As TextBlockData)

        ' Inserts the file at the end of the mail body's selection, stores that content as a Quick
        ' Part under a shortened name, then removes the inserted text again.
        Dim boilerPlateName As String = ""
        Dim boilerPlateSelection As Word.Selection = Nothing
        Try
            ' A block whose file does not exist is skipped silently and is counted neither as
            ' imported nor as failed.
            If File.Exists(tb.DocFilePath) Then
                DRARODORGlob.WriteLog("RibbonEdit.ImportTextBlock: (" & tb.Name & ")", 350)
                boilerPlateName = tb.Name
                ' Cuts the name at the last space within the first 33 characters, e.g. a
                ' 40-character name whose last such space is at position 28 keeps 27 characters.
                ' Names shorter than 33 characters stay whole, because InStrRev then returns 0.
                Dim pos As Integer = InStrRev(boilerPlateName, " ", 33)
                If pos >= 2 Then
                    boilerPlateName = Left(boilerPlateName, pos - 1)
                End If
                ' Caps the name at 32 characters, which cuts hard when no space at position 2 or
                ' later was found.
                boilerPlateName = Left(boilerPlateName, 32)

                DRARODORGlob.WriteLog("RibbonEdit.ImportTextBlock: (" & boilerPlateName & ")", 354)
                Dim curWordDoc As Word.Document = DirectCast(Globals.ThisAddIn.Application.ActiveInspector().WordEditor, Word.Document)
                boilerPlateSelection = curWordDoc.Application.Selection
                ' Collapses to the end so existing mail text is not replaced; selStart marks where
                ' the inserted content begins.
                boilerPlateSelection.Start = boilerPlateSelection.End
                Dim selStart As Integer = boilerPlateSelection.Start
                ' The fifth argument, Attachment, is False, so the file's content is inserted as
                ' text rather than attached.
                boilerPlateSelection.InsertFile(tb.DocFilePath, , , , False)
                ' Moving Start back makes the selection span exactly the inserted content, which
                ' becomes the range of the building block.
                boilerPlateSelection.Start = selStart
                ' The entry goes into the template attached to the mail document, so it is stored
                ' outside the mail itself.
                Dim curTemplate As Word.Template = CType(curWordDoc.AttachedTemplate, Word.Template)
                Dim rng As Word.Range = boilerPlateSelection.Range
                ' Stored as a Quick Part in category "DRARODOR" in the template attached to the
                ' message document, not in the message itself.
                curTemplate.BuildingBlockEntries.Add(boilerPlateName, Word.WdBuildingBlockTypes.wdTypeQuickParts, "DRARODOR", rng, , Word.WdDocPartInsertOptions.wdInsertContent)
                DRARODORGlob.WriteLog("RibbonEdit.ImportTextBlock: Importiert (" & boilerPlateName & ")", 373)
                m_okCount += 1
            End If
        Catch ex As Exception
            DRARODORGlob.WriteLog("RibbonEdit.ImportTextBlock: " & tb.Name & "(" & boilerPlateName & "); Fehler: " & ex.Message, 349)
            m_errorCount += 1
        Finally
            ' Runs after a failed import too, so content inserted by InsertFile is not left in the
            ' mail body.
            If boilerPlateSelection IsNot Nothing Then
                boilerPlateSelection.Text = ""
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Ermittelt die möglichen Anreden aus dem Rückgabexml.
    ''' </summary>
    ''' <param name="SalutationFilePath">Rückgabexml</param>
    ''' <returns>Liste der Anreden</returns>
    Private Function ReadSalutationsFromXml(ByVal SalutationFilePath As String) As List(Of String)
        ' Collects the text of every element named salutation, at any depth and in any letter
        ' case, in file order. On a read error it returns the entries gathered up to then.
        Dim curReader As XmlReader = Nothing
        Dim salutations As New List(Of String)
        Dim fieldKey As String = ""
        Try
            curReader = New XmlTextReader(SalutationFilePath) With {.XmlResolver = Nothing}

            While (curReader.Read())
                Dim nt As XmlNodeType = curReader.NodeType
                Select Case nt
                    Case XmlNodeType.Element
                        ' Both sides are upper-cased, so <Salutation> and <SALUTATION> match
                        ' alike.
                        fieldKey = UCase(curReader.Name)

                    Case XmlNodeType.Text
                        Select Case fieldKey
                            Case UCase("salutation")
                                salutations.Add(curReader.Value)

                        End Select
                End Select
            End While
            curReader.Close()
        Catch ex As Exception
            DRARODORGlob.WriteLog("RibbonEdit.ReadSalutationFromXml Fehler: " & ex.Message, 370)
            If curReader IsNot Nothing Then curReader.Close()
        End Try

        Return salutations
    End Function

    ''' <summary>
    ''' Das Anredefenster wird aufgemacht.
    ''' </summary>
    ''' <param name="salutations">List der mögliche Anreden</param>
    ''' <returns>Ausgewälte Anrede. oder leer wenn nichts gewählt wurde.</returns>
    Private Function AskSalutationFromUser(ByVal salutations As List(Of String)) As String
        ' Shows the salutation dialog modally; only OK returns the choice, while cancel or close
        ' returns an empty string, which the caller treats as nothing to insert.
        Dim selectedSalutation As String = ""
        Dim curFrmSalutation As New FrmAskSalutation
        curFrmSalutation.Salutations = salutations
        curFrmSalutation.ShowDialog()
        If curFrmSalutation.DialogResult = System.Windows.Forms.DialogResult.OK Then
            selectedSalutation = curFrmSalutation.SelectedSalutation
        End If
        Return selectedSalutation
    End Function

    ''' <summary>
    ''' Das Fortschrittsfenster wird angezeigt.
    ''' </summary>
    ''' <param name="mainAction">Aktion die ausgefünrt wird</param>
    ''' <param name="subAction">Details zur Aktion</param>
    ''' <param name="valueMax">Interne Max-Wert</param>
    ''' <param name="countMask">Beschriftungsmaske</param>
    ''' <param name="speedMask">Beschriftungsmaske</param>
    Private Sub ShowProgressBar(ByVal mainAction As String, ByVal subAction As String, ByVal valueMax As Integer, ByVal countMask As String, ByVal speedMask As String, ByVal showType As ProgressBarShowTypes)
        ' Each call creates a new form and replaces m_frmProgress; DoEvents lets the window paint
        ' before the blocking work that follows.
        m_frmProgress = New FrmProgress
        m_frmProgress.Init(mainAction, subAction, valueMax, countMask, speedMask, showType)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Versteckt das Fortschrittsfenster.
    ''' </summary>
    Private Sub HideProgressBar()
        ' After this, m_frmProgress is Nothing, so the other progress methods need a new
        ' ShowProgressBar first.
        m_frmProgress.StopAction()
        m_frmProgress = Nothing
    End Sub

    ''' <summary>
    ''' Initialisierung der Variable für das Fortschrittsfenster.
    ''' </summary>
    ''' <param name="actionDescription">Aktion die ausgefünrt wird</param>
    ''' <param name="countMask">Beschriftungsmaske</param>
    ''' <param name="speedMask">Beschriftungsmaske</param>
    ''' <param name="maxCount">Max-Wert</param>
    Protected Sub InitProgressHandling(ByVal actionDescription As String, ByVal countMask As String, ByVal speedMask As String, ByVal maxCount As Integer, ByVal dataDone As Integer)
        ' Resets the speed to 0 and the step timer to now; m_alpha 0.5 weighs the old speed and
        ' the newest rate equally.
        m_actionDescription = actionDescription
        m_countMask = countMask
        m_speedMask = speedMask
        m_maxCount = maxCount
        m_dataDone = dataDone
        m_dataDoneShown = dataDone
        m_currentSpeed = 0
        m_timeStepStart = Now
        m_alpha = 0.5
        m_frmProgress.ReInit(m_actionDescription, m_maxCount, m_dataDone, countMask, speedMask, ProgressBarShowTypes.pbstStep)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Diese Funktion füllt das Fortschrittsfenster.
    ''' </summary>
    ''' <param name="incVal">Der letzte Wert</param>
    Protected Sub IncrementProgress(ByVal incVal As Integer, Optional ByVal TimeBase As String = "m")
        ' Adds incVal at once, but updates the window's numbers at most once per second. Speed is
        ' smoothed as alpha times the old speed plus (1 minus alpha) times the rate since the last
        ' update. E.g. with old speed 0 and 30 items in 1.5 s using "m": 30 / 0.025 min gives
        ' 1200, then 0.5 × 1200 gives 600 per minute. "s" gives a rate per second; any other value
        ' gives a rate per minute.
        Dim dif As TimeSpan
        m_dataDone += incVal
        dif = Now.Subtract(m_timeStepStart)
        If dif.TotalSeconds >= 1 Then
            m_timeStepStart = Now
            If TimeBase = "m" Then
                m_currentSpeed = m_alpha * m_currentSpeed + (1 - m_alpha) * (m_dataDone - m_dataDoneShown) / dif.TotalMinutes
            ElseIf TimeBase = "s" Then
                m_currentSpeed = m_alpha * m_currentSpeed + (1 - m_alpha) * (m_dataDone - m_dataDoneShown) / dif.TotalSeconds
            Else
                m_currentSpeed = m_alpha * m_currentSpeed + (1 - m_alpha) * (m_dataDone - m_dataDoneShown) / dif.TotalMinutes
            End If
            m_dataDoneShown = m_dataDone
            m_frmProgress.UpdateValues(m_dataDoneShown, m_maxCount, m_currentSpeed)
        End If
        ' Brought to the front on every call, even when the numbers were not updated.
        m_frmProgress.BringToFront()
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Prüft ob der Balken fertig ist.
    ''' </summary>
    ''' <returns>True-Balken ist voll. False-Balken nicht fertig.</returns>
    Private Function ProgressMustExit() As Boolean
        ' Returns the form's MustExit flag, which the import loop uses as its signal to stop.
        ProgressMustExit = m_frmProgress.MustExit
    End Function

    ''' <summary>
    ''' Schreibt die Daten der aktuellen E-Mail in eine XML-Datei
    ''' </summary>
    ''' <param name="mi">Daten der aktuellen E-Mail</param>
    ''' <returns>Der Name der XML-Datei</returns>
    Private Function WriteEmailDataForOpenOrderFolder(ByVal mi As Outlook.MailItem) As String

        ' Writes an XML file with the root DRARODOROpenOrderFolder and the mail's subject. It
        ' returns the file's path, or an empty string if the file is not found after writing.
        Dim tempPath As String = DRARODORGlob.DrarodorApp.DRARODORLocalTempPath
        ' The time stamp down to milliseconds gives calls at least one millisecond apart different
        ' file names.
        Dim emailFilePath As String = tempPath & "\EMail_" & Now.ToString("yyyyMMdd_HHmmssfff") & ".xml"

        'utf8 enconding
        Dim utf8_enc As UTF8Encoding = New UTF8Encoding()
        ' The parameterless UTF8Encoding writes no byte order mark; XmlTextWriter creates the file
        ' or overwrites an existing one with the same name.
        Dim xmlWriter As XmlTextWriter = New XmlTextWriter(emailFilePath, utf8_enc)
        xmlWriter.Formatting = System.Xml.Formatting.Indented
        xmlWriter.Indentation = 4
        xmlWriter.WriteStartDocument()
        xmlWriter.WriteStartElement("DRARODOROpenOrderFolder")
        xmlWriter.WriteElementString("subject", mi.Subject)
        xmlWriter.WriteEndElement()
        xmlWriter.Close()
        If IO.File.Exists(emailFilePath) = False Then
            emailFilePath = ""
        End If
        Return emailFilePath
    End Function


End Class
End Namespace
