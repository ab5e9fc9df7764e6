' Runs the Word ribbon commands that insert a boilerplate file or a customer or supplier address
' at the selection, and that import text blocks as Quick Parts building blocks in the attached
' template. Each command deletes a fixed-name XML file in DRARODOR.LocalTempPath, calls
' StartDRARODORMessenger with a command switch, and acts only if that file exists afterwards.
' Address insertion shares CurAddRange and must call BeginAdding, then AddText, then EndAdding, in
' that order. The import shares the m_ progress fields and the form across ShowProgressBar,
' InitProgressHandling, IncrementProgress and HideProgressBar, and tallies results in m_okCount
' and m_errorCount. A timer polls until DRARODOR reports that it is initialized, then sets the
' captions and group visibility.
Imports System.Xml
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Ribbon

Public Class RibbonMain
    ''' <summary>
    ''' Set by BeginAdding, grown by each AddText, then collapsed and cleared by EndAdding. AddText
    ''' works only between those two calls, because the field is Nothing outside them.
    ''' </summary>
    Private CurAddRange As Microsoft.Office.Interop.Word.Range

    ''' <summary>
    ''' Reset at the start of each import and raised by ImportTextBlock. The import summary then
    ''' reports both counts.
    ''' </summary>
    Private m_okCount As Long
    Private m_errorCount As Long

    ''' <summary>
    ''' Progress form used during an import. It exists only from ShowProgressBar to HideProgressBar,
    ''' and every progress method dereferences it.
    ''' </summary>
    Private m_frmProgress As FrmProgress
    Private m_actionDescription As String
    Private m_countMask As String
    Private m_speedMask As String
    Private m_maxCount As Integer
    ''' <summary>
    ''' Count at the last speed update. Its difference to m_dataDone is the number of items done
    ''' since then.
    ''' </summary>
    Private m_dataDoneShown As Integer
    Private m_dataDone As Integer
    Private m_currentSpeed As Double
    Private m_timeStepStart As DateTime
    ''' <summary>
    ''' Weight that the previous speed keeps in the smoothed speed. The newest measured rate gets
    ''' the remaining 1 - m_alpha.
    ''' </summary>
    Private m_alpha As Double

    Private Sub RibbonMain_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load
        StartProtocol.Add(New ProtocolData("RibbonMain.RibbonMain_Load Start"))

        ' Until initialization finishes, the tab and the boilerplate group are hidden and the timer polls.
        TabDRARODOR.Visible = DRARODOR.AddInAllowed
        ' If initialization has already finished, captions and group visibility are set at once.
        ' Otherwise the timer keeps retrying until it has finished.
        If DRARODOR.IsInitalized Then
            SetCaptions()
            EnableGroups(DRARODOR.InstallationComplete)
        Else
            EnableGroups(False)
            TmInitialize.Enabled = True
        End If

        StartProtocol.Add(New ProtocolData("RibbonMain.RibbonMain_Load Ende"))

    End Sub

    Private Sub CmdAbout_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdAbout.Click
        Dim frmAbout As New FrmInfo
        frmAbout.ShowDialog()
    End Sub

    Private Sub CmdInsertTextBlock_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdInsertTextBlock.Click
        Try
            If DRARODOR.CheckFunctionAvailible(COAAction.COA_FT_AddBoilerPlateText) Then
                Dim BoilerPlatesSrcFilePath As String
                Dim tbLib As String

                ' The old result file is deleted first, so a file left over from an earlier run is
                ' not taken as this run's selection.
                tbLib = DRARODOR.LocalTempPath & "\DRARODORAddInTextBlocks.xml"
                If System.IO.File.Exists(tbLib) Then
                    System.IO.File.Delete(tbLib)
                End If

                DRARODOR.StartDRARODORMessenger("/select_text_block", "", True)

                ' Nothing is inserted when no file exists after the messenger call.
                If System.IO.File.Exists(tbLib) Then

                    ' Only the first text_block element that has a file_path attribute counts. If
                    ' the path is not found, or the file is missing, nothing is inserted.
                    BoilerPlatesSrcFilePath = ReadBoilerPlateFilePathFromXml(tbLib)

                    If System.IO.File.Exists(BoilerPlatesSrcFilePath) Then
                        ' InsertFile puts the whole content of the chosen file at the current
                        ' selection.
                        Globals.ThisAddIn.Application.Selection.InsertFile(BoilerPlatesSrcFilePath)
                    End If

                End If

            End If


        Catch ex As Exception
            ' Errors are only shown to the user. Nothing is rethrown, so the ribbon keeps working.
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub CmdInsertCustomerAddress_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdInsertCustomerAddress.Click
        Try
            If DRARODOR.CheckFunctionAvailible(COAAction.COA_FT_AddCustomerAddress) Then
                Dim NewCustomerAddressFilePath As String

                NewCustomerAddressFilePath = DRARODOR.LocalTempPath & "\DRARODORAddInCustomerAddress.xml"
                If System.IO.File.Exists(NewCustomerAddressFilePath) Then
                    System.IO.File.Delete(NewCustomerAddressFilePath)
                End If

                DRARODOR.StartDRARODORMessenger("/select_customer_address", "", True)

                If System.IO.File.Exists(NewCustomerAddressFilePath) Then
                    Dim CWAAddData As New CWAAddressData
                    If CWAAddData.ReadFromCustomerAddressXml(NewCustomerAddressFilePath) Then
                        ' Each non-empty field becomes one paragraph, and empty fields leave no
                        ' blank line. The post box number gets the localized prefix. The city line
                        ' ends with two paragraph marks, which leaves an empty paragraph after the
                        ' block.
                        BeginAdding()
                        AddText(CWAAddData.Name1, 1)
                        AddText(CWAAddData.Name2, 1)
                        AddText(CWAAddData.PostCode2, 1, DRARODOR.GetResourceString("ui.text.postbox"))
                        AddText(CWAAddData.Street, 1)
                        ' Trim removes the joining space when one of the two parts is empty. If
                        ' both are empty, AddText skips the line entirely.
                        AddText(Trim(CWAAddData.CityCode1 & " " & CWAAddData.CityCode2), 2)
                        EndAdding()
                    End If
                End If

            End If

        Catch ex As Exception
            ' An error while adding skips EndAdding, so screen updating is switched back on here.
            Globals.ThisAddIn.Application.ScreenUpdating = True
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Works like the customer address command but uses its own switch, its own file and its own
    ''' XML reader.
    ''' </summary>
    Private Sub CmdInsertSupplierAddress_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CmdInsertSupplierAddress.Click
        Try
            If DRARODOR.CheckFunctionAvailible(COAAction.COA_FT_AddSupplierAddress) Then
                Dim NewSupplierAddressFilePath As String

                NewSupplierAddressFilePath = DRARODOR.LocalTempPath & "\DRARODORAddInSupplierAddress.xml"
                If System.IO.File.Exists(NewSupplierAddressFilePath) Then
                    System.IO.File.Delete(NewSupplierAddressFilePath)
                End If

                DRARODOR.StartDRARODORMessenger("/select_supplier_address", "", True)

                If System.IO.File.Exists(NewSupplierAddressFilePath) Then
                    Dim CWAAddData As New CWAAddressData
                    If CWAAddData.ReadFromSupplierAddressXml(NewSupplierAddressFilePath) Then
                        BeginAdding()
                        AddText(CWAAddData.Name1, 1)
                        AddText(CWAAddData.Name2, 1)
                        AddText(CWAAddData.PostCode2, 1, DRARODOR.GetResourceString("ui.text.postbox"))
                        AddText(CWAAddData.Street, 1)
                        AddText(Trim(CWAAddData.CityCode1 & " " & CWAAddData.CityCode2), 2)
                        EndAdding()
                    End If
                End If

            End If

        Catch ex As Exception
            ' An error while adding skips EndAdding, so screen updating is switched back on here.
            Globals.ThisAddIn.Application.ScreenUpdating = True
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns off screen updating until EndAdding runs. It then takes the selection as the range
    ''' that all later AddText calls extend.
    ''' </summary>
    Private Sub BeginAdding()
        Globals.ThisAddIn.Application.ScreenUpdating = False

        CurAddRange = Globals.ThisAddIn.Application.Selection.Range
        ' A selection with visible text is deleted, so the address replaces it. A whitespace-only
        ' selection is kept, and the address is added after it.
        If Not Trim(CurAddRange.Text) = "" Then
            CurAddRange.Delete()
        End If

    End Sub


    ''' <summary>
    ''' Collapsing to the end and selecting the range puts the cursor right after the inserted
    ''' block. Clearing the field ends the adding bracket.
    ''' </summary>
    Private Sub EndAdding()
        Globals.ThisAddIn.Application.ScreenUpdating = True
        CurAddRange.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseEnd)
        CurAddRange.Select()
        CurAddRange = Nothing

    End Sub


    ''' <summary>
    ''' Range.InsertAfter and InsertParagraphAfter both extend CurAddRange over the new text.
    ''' Because of that, each call appends after the previous one. With NewLineCount 0 the loop does
    ''' not run, and no paragraph mark is added. For example, text "  42 " with prefix "P.O. Box"
    ''' inserts "P.O. Box 42" followed by one paragraph mark. A blank text inserts nothing, not even
    ''' its prefix.
    ''' </summary>
    Private Sub AddText(TextAdd As String, Optional NewLineCount As Long = 1, Optional ByVal Prefix As String = "")
        Dim tAdd As String

        tAdd = Trim(TextAdd)

        If Not tAdd = "" Then
            If Not Prefix = "" Then
                tAdd = Prefix & " " & tAdd
            End If

            CurAddRange.InsertAfter(tAdd)

            Dim zeile As Long
            For zeile = 1 To NewLineCount
                CurAddRange.InsertParagraphAfter()
            Next

        End If

    End Sub

    ''' <summary>
    ''' Streams through the XML and stops at the first matching element. On any read error the
    ''' reader is closed, and the value found so far is returned, which is empty unless a match was
    ''' already made.
    ''' </summary>
    Private Function ReadBoilerPlateFilePathFromXml(ByVal BoilerPlateSrcFilePath As String) As String
        Dim reply As String = ""
        Dim tReader As XmlTextReader = Nothing

        Try
            tReader = New XmlTextReader(BoilerPlateSrcFilePath)
            ' With no resolver, the reader does not load external entities or DTDs that the file
            ' refers to.
            tReader.XmlResolver = Nothing

            Do While tReader.Read
                Select Case tReader.NodeType
                    Case XmlNodeType.Element
                        Select Case tReader.Name
                            Case "text_block"
                                ' A text_block without a file_path attribute is passed over, and
                                ' the search goes on with later elements.
                                If tReader.AttributeCount > 0 Then
                                    If tReader.MoveToAttribute("file_path") Then
                                        reply = tReader.Value
                                        Exit Do
                                    End If
                                End If

                        End Select
                End Select

            Loop

            tReader.Close()

        Catch ex As Exception
            If tReader IsNot Nothing Then tReader.Close()
        End Try

        Return reply
    End Function


    ''' <summary>
    ''' The labels are only replaced when installation is complete. Otherwise the designer captions
    ''' stay.
    ''' </summary>
    Private Sub SetCaptions()
        If DRARODOR.InstallationComplete Then
            Me.TabDRARODOR.Label = DRARODOR.ShowName

            Me.GroupBoilerPlateTexts.Label = DRARODOR.GetResourceString("ui.ribbon.boilerPlateTexts")
            Me.CmdInsertTextBlock.Label = DRARODOR.GetResourceString("ui.ribbon.boilerPlateTextInsert")
            Me.CmdInsertTextBlock.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.boilerPlateTextInsert.toolTip")

            Me.CmdInsertCustomerAddress.Label = DRARODOR.GetResourceString("ui.ribbon.customerAddressInsert")
            Me.CmdInsertCustomerAddress.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.customerAddressInsert.toolTip")

            Me.CmdInsertSupplierAddress.Label = DRARODOR.GetResourceString("ui.ribbon.supplierAddressInsert")
            Me.CmdInsertSupplierAddress.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.supplierAddressInsert.toolTip")

            Me.CmdImportTextBlocks.Label = DRARODOR.GetResourceString("ui.ribbon.boilerPlateTextsImport")
            Me.CmdImportTextBlocks.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.boilerPlateTextsImport.toolTip")

            Me.GroupHelp.Label = DRARODOR.GetResourceString("ui.ribbon.help")
            Me.CmdAbout.Label = DRARODOR.GetResourceString("ui.ribbon.about")
            Me.CmdAbout.ScreenTip = DRARODOR.GetResourceString("ui.ribbon.toolTip")

            Me.GroupInfo.Label = DRARODOR.GetResourceString("ui.ribbon.group.info")
            ' Shows the local path, a blank line, the assembly version, and then the last write
            ' time of the add-in DLL found in DRARODOR.AppPath.
            Me.LblVersion.Label = DRARODOR.LocalPath & vbNewLine & vbNewLine & DRARODOR.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString() & vbNewLine & System.IO.File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString()
        End If

    End Sub

    ''' <summary>
    ''' Only the boilerplate group follows EnableState. The help group is shown in every case, and
    ''' the info group is not touched here.
    ''' </summary>
    Private Sub EnableGroups(ByVal EnableState As Boolean)
        Me.GroupBoilerPlateTexts.Visible = EnableState
        Me.GroupHelp.Visible = True
    End Sub


    Private Sub TmInitialize_Tick(sender As Object, e As EventArgs) Handles TmInitialize.Tick
        StartProtocol.Add(New ProtocolData("RibbonMain.TmInitialize_Tick Start"))

        ' The timer is stopped first, so no further tick fires while Initialize may be running in
        ' this handler.
        Me.TmInitialize.Enabled = False

        ' Initialize is started only if it has neither finished nor is still running. Otherwise
        ' this tick only checks the state and re-arms the timer.
        If Not DRARODOR.IsInitalized And Not DRARODOR.InitalizeRunning Then
            DRARODOR.Initialize()
        End If

        If DRARODOR.IsInitalized Then
            SetCaptions()
            TabDRARODOR.Visible = DRARODOR.AddInAllowed
            EnableGroups(DRARODOR.InstallationComplete)
        Else
            ' Not initialized yet, so the timer is re-armed to poll again on the next tick.
            Me.TmInitialize.Enabled = True
        End If

        StartProtocol.Add(New ProtocolData("RibbonMain.TmInitialize_Tick Ende"))

        ' Runs on every tick, including the retries before initialization has finished.
        DRARODOR.DeleteOldLogfiles()


    End Sub

    Private Sub CmdImportTextBlocks_Click(sender As Object, e As RibbonControlEventArgs) Handles CmdImportTextBlocks.Click

        ' The counters are reset here, because ImportTextBlock only ever adds to them.
        m_okCount = 0
        m_errorCount = 0

        Dim msg As String

        msg = DRARODOR.GetResourceString("ui.message.boilerplates.import.info") & vbNewLine & vbNewLine &
             DRARODOR.GetResourceString("ui.message.boilerplates.import.askdo")
        If MsgBox(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            If DRARODOR.CheckFunctionAvailible(COAAction.COA_FT_AddBoilerPlateText) Then
                ' The progress form appears in dummy mode before the messenger call, so the user
                ' sees activity while that call runs. InitProgressHandling switches it to step
                ' mode once the block count is known.
                ShowProgressBar(DRARODOR.GetResourceString("ui.progress.boilerplates.import.header"), DRARODOR.GetResourceString("ui.progress.boilerplates.import.subheader"), 0, "", "", ProgressBarShowTypes.pbstDummy)
                Try
                    Dim BlocksSrcFilePath As String

                    BlocksSrcFilePath = DRARODOR.LocalTempPath & "\DRARODORAddInTextBlocksImport.xml"
                    If System.IO.File.Exists(BlocksSrcFilePath) Then
                        System.IO.File.Delete(BlocksSrcFilePath)
                    End If

                    DRARODOR.StartDRARODORMessenger("/import_text_blocks", "", True)

                    If System.IO.File.Exists(BlocksSrcFilePath) Then
                        Dim TextBlocks As List(Of TextBlockData) = ReadTextBlocksFromXml(BlocksSrcFilePath)
                        InitProgressHandling(DRARODOR.GetResourceString("ui.progress.boilerplates.import.subheader"), DRARODOR.GetResourceString("ui.progress.boilerplates.import.mask.count"), DRARODOR.GetResourceString("ui.progress.boilerplates.import.mask.speed"), TextBlocks.Count, 0)
                        For Each tb As TextBlockData In TextBlocks
                            ' A cancel is checked before each block. The block in progress is
                            ' always finished, and the loop stops before the next one.
                            If ProgressMustExit() Then
                                Exit For
                            End If
                            ' The count is raised before the import, so the bar shows the block
                            ' now being worked on.
                            IncrementProgress(1)
                            ImportTextBlock(tb)
                        Next

                    End If

                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

                ' The summary is built and shown even after an exception, or when no file came
                ' back. In that case both counts are 0, and only the opening text appears.
                Dim res As String

                res = DRARODOR.GetResourceString("ui.massage.boilerplates.import.done.start")
                res = res & vbNewLine & vbNewLine

                ' One item uses the singular resource, and more than one uses the plural format
                ' with the count. Zero adds no line.
                If m_okCount = 1 Then
                    res = res & vbNewLine & DRARODOR.GetResourceString("ui.massage.boilerplates.import.done.imported.one")
                ElseIf m_okCount > 1 Then
                    res = res & vbNewLine
                    res = res & String.Format(DRARODOR.GetResourceString("ui.massage.boilerplates.import.done.imported.multi"), m_okCount)
                End If

                If m_errorCount = 1 Then
                    res = res & vbNewLine & DRARODOR.GetResourceString("ui.massage.boilerplates.import.done.notimported.one")
                ElseIf m_errorCount > 1 Then
                    res = res & vbNewLine
                    res = res & String.Format(DRARODOR.GetResourceString("ui.massage.boilerplates.import.done.notimported.multi"), m_errorCount)
                End If

                ' The progress form is removed before the modal summary box, so it does not stay
                ' on screen behind it.
                HideProgressBar()

                MsgBox(res, MsgBoxStyle.Information)

            End If
        End If

    End Sub


    ''' <summary>
    ''' Lesen der TextBlocks aus dem angebenen Quellpfad
    ''' </summary>
    ''' <param name="BoilerPlatesSrcFilePath">Pfad </param>
    ''' <returns>Liste der gelesenen Daten</returns>
    Private Function ReadTextBlocksFromXml(ByVal BoilerPlatesSrcFilePath As String) As List(Of TextBlockData)
        ' Reads the XML as a stream. Each text_block start element closes the previous block,
        ' keeping it only if DataComplete, and starts a new one. Text nodes go to the field named
        ' by the most recent element. The last block is added after the loop. Text before the
        ' first text_block is ignored because tb is still Nothing. A missing file gives an empty
        ' list. On a parse error the message is shown, and only blocks completed before the error
        ' are returned.
        Dim reply As List(Of TextBlockData)
        Dim NodeName As String = ""
        Dim TextBlockListInt As New List(Of TextBlockData)
        Dim tReader As XmlTextReader = Nothing

        Try
            If System.IO.File.Exists(BoilerPlatesSrcFilePath) Then
                tReader = New XmlTextReader(BoilerPlatesSrcFilePath)
                tReader.XmlResolver = Nothing
                Dim tb As TextBlockData = Nothing

                Do While tReader.Read
                    Select Case tReader.NodeType
                        Case XmlNodeType.Element
                            NodeName = tReader.Name
                            Select Case tReader.Name
                                Case "text_block"
                                    If Not IsNothing(tb) Then
                                        If tb.DataComplete Then
                                            TextBlockListInt.Add(tb)
                                        End If
                                    End If
                                    tb = New TextBlockData

                            End Select

                        Case XmlNodeType.Text

                            Select Case NodeName
                                Case "letter_no"
                                    If Not IsNothing(tb) Then
                                        tb.LetterNo = tReader.Value
                                    End If
                                Case "letter_text_block_position"
                                    If Not IsNothing(tb) Then
                                        tb.LetterTextBlockPosition = tReader.Value
                                    End If
                                Case "name_of_letter"
                                    If Not IsNothing(tb) Then
                                        tb.NameOfLetter = tReader.Value
                                    End If
                                Case "letter_name"
                                    If Not IsNothing(tb) Then
                                        tb.LetterName = tReader.Value
                                    End If
                                Case "letter_path"
                                    If Not IsNothing(tb) Then
                                        tb.LetterPath = tReader.Value
                                    End If
                                Case "letter_name_doc"
                                    If Not IsNothing(tb) Then
                                        tb.LetterNameDoc = tReader.Value
                                    End If
                                Case "customer_name1"
                                    If Not IsNothing(tb) Then
                                        tb.CustomerName1 = tReader.Value
                                    End If

                            End Select


                    End Select

                Loop

                If Not IsNothing(tb) Then
                    If tb.DataComplete Then
                        TextBlockListInt.Add(tb)
                    End If
                End If

                tReader.Close()
            End If

        Catch ex As Exception
            If tReader IsNot Nothing Then tReader.Close()
            MsgBox("RibbonMain.ReadTextBlocksFromXml Fehler: " & ex.Message)
        End Try

        reply = TextBlockListInt

        Return reply
    End Function

    ''' <summary>
    ''' Inserts the block's document at the cursor, stores that content as a Quick Parts entry, and
    ''' then removes the content from the document again. A block whose file is missing is skipped
    ''' without changing either counter. Because of that, the summary counts can add up to less than
    ''' the list size.
    ''' </summary>
    Private Sub ImportTextBlock(ByVal tb As TextBlockData)
        Try
            If System.IO.File.Exists(tb.DocFilePath) Then

                Dim TextBlockNameInt As String = tb.Name

                Dim CurRange As Microsoft.Office.Interop.Word.Range
                ' Cuts the name at a word boundary to fit 32 characters. InStrRev searches back
                ' from position 33 for a space. For example, a 45-character name whose last such
                ' space is at position 27 becomes its first 26 characters. With no space found, or
                ' only one at position 1, Left keeps the first 32 characters.
                Dim myPos As Integer = InStrRev(TextBlockNameInt, " ", 33)
                If myPos >= 2 Then
                    TextBlockNameInt = Left(TextBlockNameInt, myPos - 1)
                End If

                TextBlockNameInt = Left(TextBlockNameInt, 32)

                ' The selection is collapsed to its end, so inserting the file does not replace
                ' selected text. CurPos records where the inserted content begins.
                Globals.ThisAddIn.Application.Selection.Start = Globals.ThisAddIn.Application.Selection.End
                Dim CurPos As Integer = Globals.ThisAddIn.Application.Selection.Start
                Globals.ThisAddIn.Application.Selection.InsertFile(tb.DocFilePath)

                ' Moving the start back to CurPos makes the selection run from the insertion point
                ' to its end after InsertFile. That selection becomes the building block's
                ' content.
                Globals.ThisAddIn.Application.Selection.Start = CurPos
                Dim curTemplate As Microsoft.Office.Interop.Word.Template = Globals.ThisAddIn.Application.Selection.Document.AttachedTemplate
                CurRange = Globals.ThisAddIn.Application.Selection.Range
                ' Stored in the document's attached template under the category "DRARODOR". It is
                ' set to insert its content only when used.
                curTemplate.BuildingBlockEntries.Add(Name:=TextBlockNameInt, Type:=Microsoft.Office.Interop.Word.WdBuildingBlockTypes.wdTypeQuickParts,
                            Category:="DRARODOR", Range:=CurRange, InsertOptions:=Microsoft.Office.Interop.Word.WdDocPartInsertOptions.wdInsertContent)
                m_okCount += 1

            End If

        Catch ex As Exception
            m_errorCount += 1

        Finally
            ' Clears the selection, so the inserted file content does not stay in the document.
            ' This runs after failures as well, whenever the file exists.
            If System.IO.File.Exists(tb.DocFilePath) Then Globals.ThisAddIn.Application.Selection.Text = ""

        End Try

    End Sub


    ''' <summary>
    ''' Anzeige des Progressbars
    ''' </summary>
    ''' <param name="mainAction">Überschrift</param>
    ''' <param name="subAction">zweite Überschrift (kleiner)</param>
    ''' <param name="valueMax">Maximum</param>
    ''' <param name="countMask">Angabe in der Form "`0`von`1`" (Maximalwert wird eingesetzt)</param>
    ''' <param name="speedMask">Angabe in der Form "`0`/min" (Speed wird eingesetzt)</param>
    ''' <param name="showType">Pace, step oder Dummy</param>
    Private Sub ShowProgressBar(ByVal mainAction As String, ByVal subAction As String, ByVal valueMax As Integer, ByVal countMask As String, ByVal speedMask As String, ByVal showType As ProgressBarShowTypes)
        ' A new form is made on each call. DoEvents lets it paint before the blocking messenger
        ' call that follows.
        m_frmProgress = New FrmProgress()
        m_frmProgress.Init(mainAction, subAction, valueMax, countMask, speedMask, showType)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Ausblenden und freigeben des Fortschrittsbalkens
    ''' </summary>
    Private Sub HideProgressBar()
        ' After this call, the progress methods must not run until ShowProgressBar creates a new
        ' form.
        m_frmProgress.StopAction()
        m_frmProgress = Nothing
    End Sub

    ''' <summary>
    ''' Needs a form from ShowProgressBar and switches it to step mode. The speed baseline starts
    ''' now, and m_dataDoneShown equals dataDone, so the first speed only counts items added after
    ''' this call.
    ''' </summary>
    Protected Sub InitProgressHandling(ByVal actionDescription As String, ByVal countMask As String, ByVal speedMask As String, ByVal maxCount As Integer, ByVal dataDone As Integer)
        m_actionDescription = actionDescription
        m_countMask = countMask
        m_speedMask = speedMask
        m_maxCount = maxCount
        m_dataDone = dataDone
        m_dataDoneShown = dataDone
        m_currentSpeed = 0
        m_timeStepStart = Now
        m_alpha = 0.5 'Werte um 0.5 sind ideal

        m_frmProgress.ReInit(m_actionDescription, m_maxCount, m_dataDone, countMask, speedMask, ProgressBarShowTypes.pbstStep)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Refreshes the shown values at most once per second. The speed, in items per minute, is
    ''' smoothed exponentially. For example, with alpha 0.5, a previous speed of 20, and 15 items in
    ''' 1.5 s (0.025 min, which is 600/min), the new speed is 0.5*20 + 0.5*600 = 310. On each call,
    ''' even without a refresh, the form is brought to the front and DoEvents lets it handle input
    ''' such as a cancel.
    ''' </summary>
    Protected Sub IncrementProgress(ByVal incVal As Integer)
        Dim timeSpanInt As TimeSpan

        m_dataDone = m_dataDone + incVal
        timeSpanInt = Now().Subtract(m_timeStepStart)
        If timeSpanInt.TotalSeconds >= 1 Then
            m_timeStepStart = Now() 'wenn weniger als eine Information in einer Minute bearbeitet wird, dann wird die Zeit eventuell ungenau
            m_currentSpeed = (m_alpha * m_currentSpeed + (1 - m_alpha) * ((m_dataDone - m_dataDoneShown) / timeSpanInt.TotalMinutes))
            m_dataDoneShown = m_dataDone
            m_frmProgress.UpdateValues(m_dataDoneShown, m_maxCount, m_currentSpeed)
        End If
        m_frmProgress.BringToFront()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Only reads the form's flag. The import loop calls it before each block.
    ''' </summary>
    Private Function ProgressMustExit() As Boolean
        Return m_frmProgress.MustExit
    End Function

End Class
