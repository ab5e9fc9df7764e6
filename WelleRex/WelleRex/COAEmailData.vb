Imports DRARODORGlobalsHelper
Imports DRARODOR.Common.Core


Namespace WelleRex
''' <summary>
''' Holds one Outlook email and the results of reading its addresses and order data. Each step
''' stores a result code, where below zero means failure, above zero means success, and zero means
''' the step never ran.
''' </summary>
Public Class COAEmailData
    ' Outlook inspector for the source email / current item object
    Private m_OutlookInspector As Microsoft.Office.Interop.Outlook.Inspector
    ' Object of the source email / current item object
    Private m_CurrentItem As Object = Nothing
    ' Object of the source email
    Private m_EmailItem As Microsoft.Office.Interop.Outlook.MailItem = Nothing
    ' Sender address of the email
    Private m_SenderAddress As String = ""
    ' Collection of all recipient addresses
    Private m_RecipientAddresses As New Microsoft.VisualBasic.Collection

    ' Result codes of all collection methods
    Private m_EmailItemFoundResult As Long = 0
    ''' <summary>
    ''' These codes are read together by CheckDataOkOrder. MergeAddresses also reads the sender and
    ''' recipient main codes, so they must be set before it runs.
    ''' </summary>
    Private m_SenderAddressFoundResult As Long = 0
    Private m_RecipientAddressFoundMainResult As Long
    ''' <summary>
    ''' Every entry here is a negative code from one recipient lookup. A non-empty collection counts
    ''' as a partial failure even when some recipient addresses were found.
    ''' </summary>
    Private m_RecipientAddressFoundResults As New Microsoft.VisualBasic.Collection
    Private m_MergeAddressesResult As Long = 0

    ' List of all external addresses
    Private m_ExternalAddressesString As String = ""

    ' List of articles found in the order mail
    Private m_OrderItems As New List(Of COAOrderItemData)
    Private m_OrderEmailAddress As String = ""
    Private m_OrderData As New COAOrderData

    Public ReadOnly Property SenderAddress As String
        Get
            Return m_SenderAddress
        End Get
    End Property

    ''' <summary>
    ''' VB Collections are 1-based, so index 1 is the first recipient. Returns an empty string when
    ''' no recipient address was found.
    ''' </summary>
    Public ReadOnly Property FirstRecipientAddress As String
        Get
            If m_RecipientAddresses.Count > 0 Then
                Return m_RecipientAddresses(1)
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property ExternalAddressesString As String
        Get
            Return m_ExternalAddressesString
        End Get
    End Property

    Public ReadOnly Property EmailItem As Microsoft.Office.Interop.Outlook.MailItem
        Get
            Return m_EmailItem
        End Get
    End Property


    Public ReadOnly Property OrderItems As List(Of COAOrderItemData)
        Get
            Return m_OrderItems
        End Get
    End Property

    Public ReadOnly Property OrderEmailAddress As String
        Get
            Return m_OrderEmailAddress
        End Get
    End Property

    Public ReadOnly Property OrderData As COAOrderData
        Get
            Return m_OrderData
        End Get
    End Property

    ''' <summary>
    ''' Releases the COM references this instance holds, but leaves the fields set, so EmailItem
    ''' must not be used after this call. After GetDataFromMailItem, the released MailItem is the
    ''' one the caller passed in.
    ''' </summary>
    Public Sub FreeItems()
        If m_EmailItem IsNot Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(m_EmailItem) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(m_EmailItem)
        End If
        If m_CurrentItem IsNot Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(m_CurrentItem) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(m_CurrentItem)
        End If
        If m_OutlookInspector IsNot Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(m_OutlookInspector) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(m_OutlookInspector)
        End If
    End Sub


    ''' <summary>
    ''' Bestimmt die E-Mail Objekte und füllt die E-Mail Daten (Absender, Empfänger)
    ''' </summary>
    ''' <param name="control"></param>
    ''' <remarks></remarks>
    Public Sub GetDataFromControl(control As Microsoft.Office.Core.IRibbonControl)
        ' Clears the references from any earlier call before the new lookup fills them again.
        m_OutlookInspector = Nothing
        m_CurrentItem = Nothing
        m_EmailItem = Nothing

        ' E-Mail Objekte ermitteln
        If GetMailItemFromControl(control) = True Then
            ' E-Mail Daten füllen

            ' Bestimme die Absender-Adresse
            GetSenderAddress()
            ' Bestimme alle Empfänger Adressen
            GetRecipientAddresses()
            ' Vereinige Absender und Empfänger zu einer Sammelliste für externe Adressen
            MergeAddresses()

        End If
    End Sub


    ''' <summary>
    ''' Bestimmt die E-Mail Objekte und füllt die E-Mail Daten (Absender, Empfänger)
    '''     aus dem vorhandenem MailItem Objekt
    ''' </summary>
    ''' <param name="mi"></param>
    ''' <remarks></remarks>
    Public Sub GetDataFromMailItem(mi As Microsoft.Office.Interop.Outlook.MailItem)
        m_OutlookInspector = Nothing
        m_CurrentItem = Nothing
        ' The caller's object is used as it is. m_EmailItemFoundResult is set from whether a
        ' mail item was passed in.
        m_EmailItem = mi
        m_EmailItemFoundResult = If(m_EmailItem IsNot Nothing, 1, -3)

        ' Bestimmen, ob MailItem vorhanden ist
        If m_EmailItem IsNot Nothing Then
            ' E-Mail Daten füllen

            ' Bestimme die Absender-Adresse
            GetSenderAddress()
            ' Bestimme alle Empfänger Adressen
            GetRecipientAddresses()
            ' Vereinige Absender und Empfänger zu einer Sammelliste für externe Adressen
            MergeAddresses()

        End If
    End Sub


    ''' <summary>
    ''' Saves every attachment whose extension matches (or every attachment when none are given) to
    ''' the local temp folder. Returns temp path mapped to display name. Extensions include the dot
    ''' and ignore case, so ".pdf" matches "Order.PDF". Two attachments with the same file name end
    ''' up as one file and one entry, and the later one wins.
    ''' </summary>
    Private Function ExtractAttachments(ParamArray Extensions() As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        Dim tempFilePath As String

        If m_EmailItem IsNot Nothing Then
            For Each attachment As Microsoft.Office.Interop.Outlook.Attachment In m_EmailItem.Attachments
                ' Pfade zum Speichern des Anhangs im Temp bestimmen
                '   ich muss die Anhänge temporär speichern, da die Funktion, die die PDFs auslesen sollen,
                '   nur mit Dateien aber nicht mit OLE-Objecten arbeitet und diese können auch nicht als Stream oder Memory-Block übergeben werden, 
                '   sondern nur als Datei
                Dim attachmentFileName As String = IO.Path.GetFileName(If(attachment.FileName, ""))
                If String.IsNullOrEmpty(attachmentFileName) OrElse attachmentFileName = "." OrElse attachmentFileName = ".." Then
                    Continue For
                End If
                tempFilePath = IO.Path.Combine(DRARODORGlob.DrarodorApp.DRARODORLocalTempPath, attachmentFileName)
                ' Anhang speichern, wenn keine Extension übergeben wurde oder die Extension passt
                If Extensions.Count = 0 OrElse Extensions.Contains(IO.Path.GetExtension(tempFilePath), StringComparer.CurrentCultureIgnoreCase) Then
                    attachment.SaveAsFile(tempFilePath)
                    result(tempFilePath) = attachment.DisplayName
                End If
            Next
        End If

        Return result
    End Function


    ''' <summary>
    ''' Passes the exception on if the file cannot be loaded or read, so GetOrderData logs the error
    ''' instead of parsing empty text.
    ''' </summary>
    Private Function ExtractTextFromPDF(filePath As String) As String
        Dim result As String = ""
        Using pdfProcessor As New DevExpress.Pdf.PdfDocumentProcessor()
            pdfProcessor.LoadDocument(filePath)
            result = pdfProcessor.Text
        End Using

        Return result
    End Function


    ''' <summary>
    ''' Holt die Auftragsdaten aus der E-Mail
    ''' </summary>
    Public Sub GetOrderData()

        ' Errors are only logged and never rethrown. Items collected before a failure are not
        ' added.
        Try
            If m_EmailItem IsNot Nothing Then
                DRARODORGlob.WriteLog("COAMailData.GetOrderItems Lese Anhänge...", 40000)

                Dim dct As Dictionary(Of String, String) = ExtractAttachments(".pdf")

                Dim orderItemDataSource As FrmAskOrderItemsSource
                Dim orderDataText As String = m_EmailItem.Body
                Dim orderItems As List(Of COAOrderItemData)
                Dim extractor As COAOrderDataExtractor
                ' The source dialog is only shown when at least one PDF attachment was saved.
                ' Otherwise the message body is used.
                If dct.Count > 0 Then
                    orderItemDataSource = New FrmAskOrderItemsSource
                    orderItemDataSource.Attachments = New List(Of String)(dct.Keys)
                    orderItemDataSource.ShowDialog()
                    ' Cancel or type 0 selects the body. Type 1 passes SelectedDataSource as the
                    ' PDF file path. Any other type keeps the body assigned above.
                    If orderItemDataSource.DialogResult = System.Windows.Forms.DialogResult.Cancel _
                        Or orderItemDataSource.SelectedType = 0 Then
                        orderDataText = m_EmailItem.Body
                        DRARODORGlob.WriteLog("COAMailData.GetOrderItems Verwende E-Mail body", 40001)
                    Else
                        If orderItemDataSource.SelectedType = 1 Then
                            ' Extrahiere PDF-Text
                            orderDataText = ExtractTextFromPDF(orderItemDataSource.SelectedDataSource)
                            DRARODORGlob.WriteLog("COAMailData.GetOrderItems Verwende Anlage: " & orderItemDataSource.SelectedDataSource, 40001)
                        End If
                    End If
                Else
                    orderDataText = m_EmailItem.Body
                    DRARODORGlob.WriteLog("COAMailData.GetOrderItems Verwende E-Mail body", 40001)
                End If

                ' Bestimme die spezielle Extraction-Methode
                extractor = New COAOrderDataExtractor
                ' The user of the WelriRen order button (COIExplorerButtonNewOrderPositionsSelvoraWelriRen)
                ' gets the WelriRen extractors, which also set OrderEmailAddress and the invoice
                ' address. For all other users those two keep their previous values.
                If DRARODORGlob.DrarodorApp.UserId.Equals("FSELVORA", StringComparison.CurrentCultureIgnoreCase) Then
                    orderItems = extractor.ExtractOrderItemsWelriRen(orderDataText)
                    m_OrderEmailAddress = extractor.ExtractEmailAddressWelriRen(orderDataText)
                    Me.OrderData.InvoiceAddress = extractor.ExtractInvoiceAddressWelriRen(orderDataText)
                Else
                    orderItems = extractor.ExtractOrderItems(orderDataText)
                End If

                ' Report items from email
                m_OrderItems.AddRange(orderItems)
            End If
        Catch ex As Exception
            DRARODORGlob.WriteLog("COAEmailData.GetOrderItems Fehler beim Auslesen der Positionsdaten: " & ex.Message, 40002)
        End Try
    End Sub

    ''' <summary>
    ''' Sets m_EmailItemFoundResult to 1 (explorer mail), 2 (inspector mail), -1 (context is
    ''' neither), -2 (not exactly one item selected, or not a mail), -3 (no item) or -4 (exception).
    ''' </summary>
    Private Function GetMailItemFromControl(control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Dim result As Boolean = False
        m_EmailItem = Nothing
        Dim explorer As Microsoft.Office.Interop.Outlook.Explorer  ' Object of the source explorer

        Try
            ' Bestimme das Quell-Control
            '   Wenn das Ribboncontrol aus dem Outlook Explorer kommt, dann wird der Explorer Context für das Control zurückgegeben
            '   Wenn das Ribboncontrol aus dem Outlook Inspector kommt, dann wird der Inspector Context für das Control zurückgegeben

            If TypeOf control.Context Is Microsoft.Office.Interop.Outlook.Explorer Then
                ' Implement explorer specific code.
                explorer = DirectCast(control.Context, Microsoft.Office.Interop.Outlook.Explorer)

                If explorer.Selection.Count = 1 Then
                    ' Selection is 1-based. A selected item that is not a MailItem makes this
                    ' conversion throw, and the catch records that as -4.
                    m_EmailItem = explorer.Selection(1)

                    If m_EmailItem Is Nothing Then
                        ' Form is not a email form (a email)

                        m_EmailItemFoundResult = -3
                    Else
                        m_EmailItemFoundResult = 1
                        result = True
                    End If
                Else
                    ' Kein Item oder mehrere Items selektiert
                    m_EmailItemFoundResult = -2
                End If

            ElseIf TypeOf control.Context Is Microsoft.Office.Interop.Outlook.Inspector Then
                ' Implement inspector specific code.
                m_OutlookInspector = DirectCast(control.Context, Microsoft.Office.Interop.Outlook.Inspector)
                ' The inspector and its current item are kept in fields so FreeItems can release
                ' them later.
                m_CurrentItem = m_OutlookInspector.CurrentItem

                ' Bestimme, ob es eine Email ist
                If TypeOf m_CurrentItem Is Microsoft.Office.Interop.Outlook.MailItem Then
                    'Cast Object to MailItem Object
                    m_EmailItem = DirectCast(m_CurrentItem, Microsoft.Office.Interop.Outlook.MailItem)

                    If m_EmailItem Is Nothing Then
                        ' Form is not a email form (a email)

                        m_EmailItemFoundResult = -3
                    Else
                        m_EmailItemFoundResult = 2
                        result = True
                    End If
                Else
                    ' Wenn kein E-Mail-Objekt
                    m_EmailItemFoundResult = -2
                End If
            Else
                ' Wenn kein Explorer und Kein Inspector
                m_EmailItemFoundResult = -1
            End If

        Catch ex As Exception
            m_EmailItemFoundResult = -4

            ' Fehler
            DRARODORGlob.WriteLog("COAEmailData.GetMailItemFromControl Fehler beim Ermitteln der E-Mail Daten: " & ex.Message, 400101)

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Bestimmt die Absender-Adresse der E-Mail
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetSenderAddress()
        Dim addressData As COAMailAddressData
        Dim helper As New COAEmailAddressHelper

        Try
            ' Bestimme die Absender-Adresse
            addressData = helper.GetSenderAddress(m_EmailItem)

            m_SenderAddressFoundResult = addressData.AddressSearchResult
            ' The address is only taken over on a positive result. Otherwise SenderAddress keeps
            ' its previous value.
            If m_SenderAddressFoundResult > 0 Then
                m_SenderAddress = addressData.Address
            End If

        Catch ex As Exception
            ' Fehler
            m_SenderAddressFoundResult = -1
            DRARODORGlob.WriteLog("COAEmailData.GetUserAddress Fehler beim Ermitteln der Sender-Adresse: " & ex.Message, 400103)
        End Try
    End Sub

    ''' <summary>
    ''' Holt die Adresse(n) aller Empfänger der E-Mail
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetRecipientAddresses()
        Dim addressDatas As List(Of COAMailAddressData)
        Dim addressData As COAMailAddressData
        Dim helper As New COAEmailAddressHelper
        Dim max As Long = 0

        ' Collection zurücksetzen
        m_RecipientAddresses = New Microsoft.VisualBasic.Collection
        m_RecipientAddressFoundResults = New Microsoft.VisualBasic.Collection

        ' The main result steps from -1 to -5 so that, after an exception, the code shows how far
        ' the loop got. It ends at 1 only when at least one address was collected. An empty list
        ' leaves -2, and entries with no positive result leave -4.
        Try
            ' Default
            m_RecipientAddressFoundMainResult = -1

            ' Lese Adressen der Empfänger aus der Mail
            addressDatas = helper.GetRecipientAddresses(m_EmailItem, max)

            ' nur wenn Fehler beim Ermitteln der Eigenen Adressen
            If max < 0 Then
                ' Fehler
                ' Lege Fehler ab
                m_RecipientAddressFoundResults.Add(max)
            End If

            ' Default 
            m_RecipientAddressFoundMainResult = -2

            For Each addressData In addressDatas

                ' Default
                m_RecipientAddressFoundMainResult = -3
                ' Wenn fehler aufgetreten ist, lege ab
                If addressData.AddressSearchResult < 0 Then
                    ' Fehler
                    ' Lege Fehler ab
                    m_RecipientAddressFoundResults.Add(addressData.AddressSearchResult)
                End If

                ' Default
                m_RecipientAddressFoundMainResult = -4
                ' Entries with a result of 0 are neither stored nor counted as errors.
                If addressData.AddressSearchResult > 0 Then
                    ' OK
                    m_RecipientAddressFoundMainResult = -5

                    ' Lege die Adresse in die Sammel-Liste ab
                    m_RecipientAddresses.Add(addressData.Address)

                End If
            Next

            ' Ermittle, ob Adressen zurückgegeben wurden
            If m_RecipientAddresses.Count > 0 Then
                m_RecipientAddressFoundMainResult = 1
            End If

        Catch ex As Exception
            ' Fehler
            DRARODORGlob.WriteLog("COAEmailData.GetRecipientAddresses Fehler beim Ermitteln der Empfänger-Adresse: " & ex.Message, 400104)
        End Try

    End Sub


    ''' <summary>
    ''' Fügt alle externen E-Mail Adressen zusammen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MergeAddresses()
        Dim address As String

        Try
            ' Default
            m_MergeAddressesResult = -1
            ' Liste füllen
            m_ExternalAddressesString = ""

            ' Default
            m_MergeAddressesResult = -2

            ' Merge Absender
            If m_SenderAddressFoundResult > 0 Then
                ' OK
                m_MergeAddressesResult = -3
                m_MergeAddressesResult = -6
                ' Add address
                AddAddressToExternals("S:" & m_SenderAddress)
            End If

            ' Default 
            m_MergeAddressesResult = -7
            If m_RecipientAddressFoundMainResult > 0 Then

                ' Merge Empfänger
                ' Default
                m_MergeAddressesResult = -8
                For Each address In m_RecipientAddresses
                    ' Default
                    m_MergeAddressesResult = -9
                    m_MergeAddressesResult = -12
                    ' Add address
                    AddAddressToExternals("R:" & address)
                Next
            End If

            ' Erfolg
            m_MergeAddressesResult = -13

            If String.IsNullOrWhiteSpace(m_ExternalAddressesString) = False Then
                m_MergeAddressesResult = 1
            End If

        Catch ex As Exception
            ' Fehler
            DRARODORGlob.WriteLog("COAEmailData.MergeAddresses Fehler beim Zusammenstellen aller Adressen: " &
                     m_MergeAddressesResult.ToString & " " & ex.Message, 400105)
        End Try
    End Sub

    Private Sub AddAddressToExternals(AddressToAdd As String)
        ' Check add
        If String.IsNullOrWhiteSpace(AddressToAdd) = False Then
            ' The separator is only placed between entries, never before the first one.
            If String.IsNullOrWhiteSpace(m_ExternalAddressesString) = False Then
                m_ExternalAddressesString &= ";"
            End If
            m_ExternalAddressesString &= AddressToAdd
        End If
    End Sub

    ''' <summary>
    ''' Returns False after an error message when no email was found, or when any address step
    ''' failed and nothing usable was merged. When address steps failed but merged addresses exist,
    ''' it asks the user and returns True only on Yes. With no failures it returns True without a
    ''' prompt.
    ''' </summary>
    Public Function CheckDataOkOrder() As Boolean
        Dim result As Boolean = False

        If m_EmailItemFoundResult < 0 Then
            ' Fehler
            MsgBox(GetResourceString("ui.message.noEmailSelected"), vbInformation)
        ElseIf m_SenderAddressFoundResult < 0 _
            Or m_RecipientAddressFoundMainResult < 0 _
            Or m_RecipientAddressFoundResults.Count > 0 _
            Or m_MergeAddressesResult < 0 Then
            ' Wenn kein Sender oder keine Empfänger gefunden wurden
            ' oder mindestens ein Empfänger nicht gefunden wurde,
            ' oder keine gültigen und vollständige Adressen zusammengestellt wurden,
            ' Breche ab
            Dim msgInfo As String
            If m_MergeAddressesResult < 0 Then
                ' Wenn gar keine oder unvollständiger Adressen gesammelt wurden
                msgInfo = GetResourceString("ui.message.noEmailAddressesForFurtherHandling")
                If m_SenderAddressFoundResult < 0 Then
                    msgInfo &= vbNewLine & vbNewLine
                    msgInfo &= GetResourceString("ui.message.noSenderAddressFound")
                    Select Case m_SenderAddressFoundResult
                        ' Sender codes in these ranges add a hint that the address lookup on
                        ' Exchange failed.
                        Case -116 To -112, -109 To -107
                            msgInfo &= vbNewLine
                            msgInfo &= GetResourceString("ui.message.errorOnGetEmailAddressFromExchange")
                    End Select
                End If
                If m_RecipientAddressFoundMainResult < 0 Then
                    msgInfo &= vbNewLine & vbNewLine
                    msgInfo &= GetResourceString("ui.message.errorOnGetRecipientAddresses")
                ElseIf m_RecipientAddressFoundResults.Count > 0 Then
                    msgInfo &= vbNewLine & vbNewLine
                    msgInfo &= GetResourceString("ui.message.errorOnGetSomeRecipientAddresses")
                End If
                ' Zeige Warnung an und brich ab
                MsgBox(msgInfo, vbInformation)
            Else
                ' Frage beim User nach, ob weiter gemacht wird.
                msgInfo = GetResourceString("ui.message.errorOnGetSomeEmailAddresses")
                If m_SenderAddressFoundResult < 0 Then
                    msgInfo &= vbNewLine & vbNewLine
                    msgInfo &= GetResourceString("ui.message.noSenderAddressFound")
                    Select Case m_SenderAddressFoundResult
                        Case -116 To -112, -109 To -107
                            msgInfo &= vbNewLine
                            msgInfo &= GetResourceString("ui.message.errorOnGetEmailAddressFromExchange")
                    End Select
                End If
                If m_RecipientAddressFoundMainResult < 0 Then
                    msgInfo &= vbNewLine & vbNewLine
                    msgInfo &= GetResourceString("ui.message.errorOnGetRecipientAddresses")
                ElseIf m_RecipientAddressFoundResults.Count > 0 Then
                    msgInfo &= vbNewLine & vbNewLine
                    msgInfo &= GetResourceString("ui.message.errorOnGetSomeRecipientAddresses")
                End If
                msgInfo &= vbNewLine & vbNewLine
                msgInfo &= GetResourceString("ui.message.continueWithAddresses")
                msgInfo &= vbNewLine
                ' The collected addresses are shown so the user can decide whether to continue
                ' with them.
                msgInfo &= m_ExternalAddressesString
                If MsgBox(msgInfo, vbInformation Or vbYesNo) = vbYes Then
                    result = True
                End If
            End If
        Else
            ' Wenn erfolgreich
            result = True

        End If

        Return result
    End Function


    ''' <summary>
    ''' Only checks that an email was found. Address failures do not block archiving.
    ''' </summary>
    Public Function CheckDataOkArchivEmail() As Boolean
        Dim result As Boolean = False

        If m_EmailItemFoundResult < 0 Then
            ' Fehler
            MsgBox(GetResourceString("ui.message.noEmailSelected"), vbInformation)
        Else
            ' Wenn erfolgreich
            result = True
        End If

        Return result
    End Function

End Class
End Namespace
