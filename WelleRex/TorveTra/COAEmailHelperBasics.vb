' COAEmailData finds one Outlook mail item from a ribbon control, an explorer or an inspector,
' then asks COAEmailAddressHelper for the sender and recipient addresses. It joins them into one
' semicolon-separated string with "S:" and "R:" prefixes. Each step stores a numeric result code
' in a field. CheckDataOkOrder and CheckDataOkArchivEmail later read those codes to decide whether
' to go on and which message to show, so one of the GetDataFrom methods must run first.
' COALanguageResource keeps one resource id with a text for each of six languages, falls back to
' the German text, and writes itself to or reads itself from an XML element.
Imports DRARODORGlobalsHelper

Imports System.Xml

Imports Microsoft.Office.Interop.Outlook

Imports Microsoft.Office.Core

Namespace TorveTra
Public Class COAEmailData
	''' <summary>
	''' Reset to Nothing at the start of every lookup, so a failed lookup never leaves the previous
	''' mail item here.
	''' </summary>
	Private m_EmailItem As MailItem = Nothing
	Private m_SenderAddress As String = ""
	Private m_RecipientAddresses As Collection = New Collection
	''' <summary>
	''' 1 or 2 means found (2 only from the ribbon inspector path). -1 means there is no usable
	''' explorer or inspector, -2 means not exactly one selected item or a current item that is not
	''' a MailItem, -3 means the cast gave Nothing, and -4 means an exception. The initial 0 is not
	''' negative, so the checks pass it.
	''' </summary>
	Private m_EmailItemFoundResult As Int64 = 0
	''' <summary>
	''' Copied from the helper's AddressSearchResult; only a positive value makes the sender address
	''' count. It is -1 when this class catches an exception.
	''' </summary>
	Private m_SenderAddressFoundResult As Int64 = 0
    ''' <summary>
    ''' Has no initializer, so it is 0 until GetRecipientAddresses runs. It ends at 1 only when at
    ''' least one recipient address was accepted.
    ''' </summary>
    Private m_RecipientAddressFoundMainResult As Int64
	''' <summary>
	''' Collects only negative codes, from the whole recipient search and from single recipients.
	''' Any entry makes CheckDataOkOrder report a partial failure.
	''' </summary>
	Private m_RecipientAddressFoundResults As Collection = New Collection
	''' <summary>
	''' Holds progress markers while merging; it is 1 only when the merged string is not blank.
	''' </summary>
	Private m_MergeAddressesResult As Int64 = 0
	Private m_ExternalAddressesString As String = ""

	Public ReadOnly Property SenderAddress() As String
		Get
			Return m_SenderAddress
		End Get
	End Property

	Public ReadOnly Property ExternalAddressesString() As String
		Get
			Return m_ExternalAddressesString
		End Get
	End Property

    Public ReadOnly Property EmailItem() As MailItem
        Get
            Return m_EmailItem
        End Get
    End Property

    ''' <summary>
    ''' The address steps run in this order because MergeAddresses reads the codes that the two
    ''' earlier steps set. If no mail item is found, the address fields keep their earlier values,
    ''' but the checks test the mail-item code first.
    ''' </summary>
    Public Sub GetDataFromControl(control As IRibbonControl)
        If GetMailItemFromControl(control) Then
            GetSenderAddress()
            GetRecipientAddresses()
            MergeAddresses()
        End If

    End Sub

    Public Sub GetDataFromExplorer(MailExplorer As Explorer)
        If GetMailItemFromExplorer(MailExplorer) Then
            GetSenderAddress()
            GetRecipientAddresses()
            MergeAddresses()
        End If

    End Sub

    Public Sub GetDataFromInspector(MailInspector As Inspector)
        If GetMailItemFromInspector(MailInspector) Then
            GetSenderAddress()
            GetRecipientAddresses()
            MergeAddresses()
        End If

    End Sub

	''' <summary>
	''' The Explorer context sets code 1 and the Inspector context sets code 2. Any other context
	''' type sets -1.
	''' </summary>
	Private Function GetMailItemFromControl(control As IRibbonControl) As Boolean
		Dim MailExplorer As Explorer
		Dim MailInspector As Inspector
		Dim RetVal As Boolean = False

        m_EmailItem = Nothing

		Try
			If TypeOf control.Context Is Explorer Then
				MailExplorer = DirectCast(control.Context, Explorer)
				If MailExplorer.Selection.Count = 1 Then
					' A selected item that is not a MailItem makes DirectCast throw
					' InvalidCastException, which ends in code -4 through the Catch.
					m_EmailItem = DirectCast(MailExplorer.Selection(1), MailItem)
					If IsNothing(m_EmailItem) = True Then
						m_EmailItemFoundResult = -3
					Else
						m_EmailItemFoundResult = 1
                        RetVal = True
					End If
				Else
					m_EmailItemFoundResult = -2
				End If
			ElseIf TypeOf control.Context Is Inspector Then
				MailInspector = DirectCast(control.Context, Inspector)
				' TypeOf is checked before the cast here, so a non-mail item in an inspector gives
				' -2 rather than an exception.
				If TypeOf MailInspector.CurrentItem Is MailItem Then
					m_EmailItem = DirectCast(MailInspector.CurrentItem, MailItem)
					If IsNothing(m_EmailItem) = True Then
						m_EmailItemFoundResult = -3
					Else
						m_EmailItemFoundResult = 2
                        RetVal = True
					End If
				Else
					m_EmailItemFoundResult = -2
				End If
			Else
				m_EmailItemFoundResult = -1
			End If
		Catch ex As System.Exception
			m_EmailItemFoundResult = -4
			DRARODOR.WriteLog("COAEmailData.GetMailItemFromControl Fehler beim ermitteln der E-Mail Daten: " & ex.Message, 400101)
		End Try

		Return RetVal
	End Function

	Private Function GetMailItemFromExplorer(MailExplorer As Explorer) As Boolean
		Dim RetVal As Boolean = False

		m_EmailItem = Nothing

		Try
			' A Nothing explorer gives -1 without touching Selection.
			If IsNothing(MailExplorer) = False Then
				If MailExplorer.Selection.Count = 1 Then
					m_EmailItem = DirectCast(MailExplorer.Selection(1), MailItem)
					If IsNothing(m_EmailItem) = True Then
						m_EmailItemFoundResult = -3
					Else
						m_EmailItemFoundResult = 1
                        RetVal = True
					End If
				Else
					m_EmailItemFoundResult = -2
				End If
			Else
				m_EmailItemFoundResult = -1
			End If
		Catch ex As System.Exception
			m_EmailItemFoundResult = -4
			DRARODOR.WriteLog("COAEmailData.GetMailItemFromExplorer Fehler beim ermitteln der E-Mail Daten: " & ex.Message, 400101)
		End Try

		Return RetVal
	End Function

	Private Function GetMailItemFromInspector(MailInspector As Inspector) As Boolean
		Dim RetVal As Boolean = False

		m_EmailItem = Nothing

		Try
			If IsNothing(MailInspector) = False Then
                If TypeOf MailInspector.CurrentItem Is MailItem Then
                    m_EmailItem = DirectCast(MailInspector.CurrentItem, MailItem)
                    If IsNothing(m_EmailItem) = True Then
                        m_EmailItemFoundResult = -3
                    Else
                        ' Unlike the ribbon inspector path, this sets 1, not 2.
                        m_EmailItemFoundResult = 1
                        RetVal = True
                    End If
                Else
                    m_EmailItemFoundResult = -2
                End If
            Else
                m_EmailItemFoundResult = -1
            End If
		Catch ex As System.Exception
			m_EmailItemFoundResult = -4
			DRARODOR.WriteLog("COAEmailData.GetMailItemFromInspector Fehler beim ermitteln der E-Mail Daten: " & ex.Message, 400101)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' The address is kept only for a positive helper result. A result of 0 leaves the address
	''' empty without being treated as an error by the checks.
	''' </summary>
	Private Sub GetSenderAddress()
		Dim AddressData As COAMailAddressData
		Dim AddressHelperClass As New COAEmailAddressHelper

		Try
			m_SenderAddress = ""
			AddressData = AddressHelperClass.GetSenderAddress(m_EmailItem)
			m_SenderAddressFoundResult = AddressData.AddressSearchResult
			If m_SenderAddressFoundResult > 0 Then
				m_SenderAddress = AddressData.Address
			End If
		Catch ex As System.Exception
			m_SenderAddressFoundResult = -1
			DRARODOR.WriteLog("COAEmailData.GetSenderAddress Fehler beim ermitteln der Sender-Adresse: " & ex.Message, 400103)
		End Try
	End Sub

	''' <summary>
	''' m_RecipientAddressFoundMainResult moves through -1 to -5 as progress markers, so after an
	''' exception it shows how far the loop got. For example, with two recipients whose results are
	''' 1 and -3, one address is stored, -3 is added to the failure list, and the main result ends
	''' at 1. A recipient with result 0 is neither stored nor recorded.
	''' </summary>
	Private Sub GetRecipientAddresses()
		Dim RecipientAddresses As Collection
		Dim RecipientAddress As COAMailAddressData
		Dim AddressHelperClass As New COAEmailAddressHelper
		Dim RecipientsSearchResult As Int64 = 0

		m_RecipientAddresses = New Collection
		m_RecipientAddressFoundResults = New Collection

		Try
			m_RecipientAddressFoundMainResult = -1
			RecipientAddresses = AddressHelperClass.GetRecipientAddresses(m_EmailItem, RecipientsSearchResult)
            If RecipientsSearchResult < 0 Then
                m_RecipientAddressFoundResults.Add(RecipientsSearchResult)
            End If
			m_RecipientAddressFoundMainResult = -2

            For Each RecipientAddress In RecipientAddresses
                m_RecipientAddressFoundMainResult = -3
                If RecipientAddress.AddressSearchResult < 0 Then
					m_RecipientAddressFoundResults.Add(RecipientAddress.AddressSearchResult)
				End If
				m_RecipientAddressFoundMainResult = -4
				If RecipientAddress.AddressSearchResult > 0 Then
					m_RecipientAddressFoundMainResult = -5
					m_RecipientAddresses.Add(RecipientAddress.Address)
				End If
			Next

			' With no accepted recipient the main result stays at -2, -4 or -5, and
			' CheckDataOkOrder reports the recipient error.
			If m_RecipientAddresses.Count > 0 Then
				m_RecipientAddressFoundMainResult = 1
			End If
		Catch ex As System.Exception
			DRARODOR.WriteLog("COAEmailData.GetRecipientAddresses Fehler beim ermitteln der Empfänger-Adresse: " & ex.Message, 400104)
		End Try

	End Sub

	''' <summary>
	''' Each marker value is written into the log text if an exception occurs, which shows the step
	''' that failed.
	''' </summary>
	Private Sub MergeAddresses()
		Dim RecipientAddress As String

		Try
			m_MergeAddressesResult = -1
			m_ExternalAddressesString = ""
			m_MergeAddressesResult = -2

			If m_SenderAddressFoundResult > 0 Then
				m_MergeAddressesResult = -3

				m_MergeAddressesResult = -6
				AddAddressToExternals("S:" & m_SenderAddress)
			End If

			m_MergeAddressesResult = -7
			' Recipients are merged only when at least one was accepted. Each one gets the "R:"
			' prefix after the sender's "S:" entry.
			If m_RecipientAddressFoundMainResult > 0 Then
				m_MergeAddressesResult = -8
				For Each RecipientAddress In m_RecipientAddresses
					m_MergeAddressesResult = -9
					m_MergeAddressesResult = -12
					AddAddressToExternals("R:" & RecipientAddress)
				Next
			End If

			m_MergeAddressesResult = -13
			If String.IsNullOrWhiteSpace(m_ExternalAddressesString) = False Then
				m_MergeAddressesResult = 1
			End If

		Catch ex As System.Exception
			DRARODOR.WriteLog("COAEmailData.MergeAddresses Fehler beim zusammenstellen aller Adresse: " & m_MergeAddressesResult.ToString & " " & ex.Message, 400105)
		End Try

	End Sub

	''' <summary>
	''' A separator is added only when the string already has content, so the result never starts
	''' with ";".
	''' </summary>
	Private Sub AddAddressToExternals(ByVal AddressToAdd As String)
		If String.IsNullOrWhiteSpace(AddressToAdd) = False Then
			If String.IsNullOrWhiteSpace(m_ExternalAddressesString) = False Then
				m_ExternalAddressesString &= ";"
			End If
			m_ExternalAddressesString &= AddressToAdd
		End If
	End Sub

	''' <summary>
	''' Returns True without a prompt only when every code is non-negative and no single recipient
	''' failed. If the merged string stayed blank, it only shows an information box and returns
	''' False. Otherwise it lists the failures and the addresses found and asks Yes/No. For example,
	''' with the sender found and one of three recipients failed, the user sees "S:..;R:..;R:.." and
	''' Yes returns True.
	''' </summary>
	Public Function CheckDataOkOrder() As Boolean
		Dim RetVal As Boolean = False
		Dim strMsg As String

		If m_EmailItemFoundResult < 0 Then
			MsgBox(DRARODOR.GetResourceString("ui.message.noEmailSelected"), MsgBoxStyle.Information)
		ElseIf m_SenderAddressFoundResult < 0 Or m_RecipientAddressFoundMainResult < 0 Or m_RecipientAddressFoundResults.Count > 0 Or m_MergeAddressesResult < 0 Then
			If m_MergeAddressesResult < 0 Then
				strMsg = DRARODOR.GetResourceString("ui.message.noEmailAddressesForFurtherHandling")
				If m_SenderAddressFoundResult < 0 Then
					strMsg &= vbCrLf & vbCrLf
					strMsg &= DRARODOR.GetResourceString("ui.message.noSenderAddressFound")
                    Select Case m_SenderAddressFoundResult
                        ' These specific sender codes come from the address helper and add an
                        ' extra line about the Exchange lookup.
                        Case -116, -115, -114, -113, -112, -109, -108, -107
                            strMsg &= vbCrLf
                            strMsg &= DRARODOR.GetResourceString("ui.message.errorOnGetEmailAddressFromExchange")
                    End Select
                End If
                If m_RecipientAddressFoundMainResult < 0 Then
                    strMsg &= vbCrLf & vbCrLf
                    strMsg &= DRARODOR.GetResourceString("ui.message.errorOnGetRecipientAddresses")
                ElseIf m_RecipientAddressFoundResults.Count > 0 Then
                    strMsg &= vbCrLf & vbCrLf
                    strMsg &= DRARODOR.GetResourceString("ui.message.errorOnGetSomeRecipientAddresses")
                End If
                MsgBox(strMsg, MsgBoxStyle.Information)
			Else
                ' This branch is reached when some addresses were merged but at least one lookup
                ' reported a negative code.
                strMsg = DRARODOR.GetResourceString("ui.message.errorOnGetSomeEmailAddresses")
				If m_SenderAddressFoundResult < 0 Then
					strMsg &= vbCrLf & vbCrLf
					strMsg &= DRARODOR.GetResourceString("ui.message.noSenderAddressFound")
                    Select Case m_SenderAddressFoundResult
                        Case -116, -115, -114, -113, -112, -109, -108, -107
                            strMsg &= vbCrLf
                            strMsg &= DRARODOR.GetResourceString("ui.message.errorOnGetEmailAddressFromExchange")
                    End Select
                End If
				If m_RecipientAddressFoundMainResult < 0 Then
					strMsg &= vbCrLf & vbCrLf
					strMsg &= DRARODOR.GetResourceString("ui.message.errorOnGetRecipientAddresses")
				ElseIf m_RecipientAddressFoundResults.Count > 0 Then
					strMsg &= vbCrLf & vbCrLf
					strMsg &= DRARODOR.GetResourceString("ui.message.errorOnGetSomeRecipientAddresses")
				End If
				strMsg &= vbCrLf & vbCrLf
				strMsg &= DRARODOR.GetResourceString("ui.message.continueWithAddresses")
				strMsg &= vbCrLf
				strMsg &= m_ExternalAddressesString
				If MsgBox(strMsg, MsgBoxStyle.Information Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    RetVal = True
				End If
            End If
        Else
            RetVal = True
		End If

		Return RetVal
	End Function

	''' <summary>
	''' Only the mail-item lookup matters here; address results are ignored.
	''' </summary>
	Public Function CheckDataOkArchivEmail() As Boolean
        Dim RetVal As Boolean = False

		If m_EmailItemFoundResult < 0 Then
			MsgBox(DRARODOR.GetResourceString("ui.message.noEmailSelected"), MsgBoxStyle.Information)
		Else
            RetVal = True
        End If

        Return RetVal
	End Function

End Class

''' <summary>
''' Every language text starts as the constructor's default, so a language never set later returns
''' that default.
''' </summary>
Public Class COALanguageResource
	Private _ResourceId As String
	Private _LanguageStringDe As String
	Private _LanguageStringEn As String
	Private _LanguageStringEs As String
	Private _LanguageStringFr As String
	Private _LanguageStringIt As String
	Private _LanguageStringNl As String

	Public Sub New(ByVal RsId As String, DefaultLanguageString As String)
		_ResourceId = RsId
		_LanguageStringDe = DefaultLanguageString
		_LanguageStringEn = DefaultLanguageString
		_LanguageStringEs = DefaultLanguageString
		_LanguageStringFr = DefaultLanguageString
		_LanguageStringIt = DefaultLanguageString
		_LanguageStringNl = DefaultLanguageString
	End Sub

	''' <summary>
	''' The language id is matched case-insensitively, and an unknown id is ignored silently.
	''' </summary>
	Public Sub SetLanguageString(ByVal LanguageId As String, ByVal LanguageString As String)
		Select Case LCase(LanguageId)
			Case "de"
				_LanguageStringDe = LanguageString
			Case "en"
				_LanguageStringEn = LanguageString
			Case "es"
				_LanguageStringEs = LanguageString
			Case "fr"
				_LanguageStringFr = LanguageString
			Case "it"
				_LanguageStringIt = LanguageString
			Case "nl"
				_LanguageStringNl = LanguageString
		End Select

	End Sub

	Public Function GetLanguageString(ByVal LanguageId As String) As String
		Dim RtnVal As String

		' An unrecognized language id returns the German text.
		RtnVal = _LanguageStringDe

		Select Case LCase(LanguageId)
			Case "de"
				RtnVal = _LanguageStringDe
			Case "en"
				RtnVal = _LanguageStringEn
			Case "es"
				RtnVal = _LanguageStringEs
			Case "fr"
				RtnVal = _LanguageStringFr
			Case "it"
				RtnVal = _LanguageStringIt
			Case "nl"
				RtnVal = _LanguageStringNl
		End Select

		Return RtnVal
	End Function

	''' <summary>
	''' Deepth is a count of spaces. With Deepth 2 the element starts on a new line indented by 2
	''' spaces, each language child sits on its own line indented by 4, and the closing tag returns
	''' to 2. The children are always written in the order de, en, es, fr, it, nl.
	''' </summary>
	Public Sub AddToXml(ByRef DomDoc As XmlDocument, ByRef DomRoot As XmlElement, Deepth As Int64)
		Dim DomSubRoot As XmlElement
		Dim DomLanguage As XmlElement

		DomRoot.AppendChild(DomDoc.CreateTextNode(vbCrLf & GetWideSpaces(Deepth)))
		DomSubRoot = DomDoc.CreateElement("language_resource")
		DomSubRoot.SetAttribute("id", _ResourceId)
		DomSubRoot.AppendChild(DomDoc.CreateTextNode(vbCrLf & GetWideSpaces(Deepth + 2)))
		DomLanguage = DomDoc.CreateElement("de")
		DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringDe))
		DomSubRoot.AppendChild(DomLanguage)
		DomSubRoot.AppendChild(DomDoc.CreateTextNode(vbCrLf & GetWideSpaces(Deepth + 2)))
		DomLanguage = DomDoc.CreateElement("en")
		DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringEn))
		DomSubRoot.AppendChild(DomLanguage)
		DomSubRoot.AppendChild(DomDoc.CreateTextNode(vbCrLf & GetWideSpaces(Deepth + 2)))
		DomLanguage = DomDoc.CreateElement("es")
		DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringEs))
		DomSubRoot.AppendChild(DomLanguage)
		DomSubRoot.AppendChild(DomDoc.CreateTextNode(vbCrLf & GetWideSpaces(Deepth + 2)))
		DomLanguage = DomDoc.CreateElement("fr")
		DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringFr))
		DomSubRoot.AppendChild(DomLanguage)
		DomSubRoot.AppendChild(DomDoc.CreateTextNode(vbCrLf & GetWideSpaces(Deepth + 2)))
		DomLanguage = DomDoc.CreateElement("it")
		DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringIt))
		DomSubRoot.AppendChild(DomLanguage)
		DomSubRoot.AppendChild(DomDoc.CreateTextNode(vbCrLf & GetWideSpaces(Deepth + 2)))
		DomLanguage = DomDoc.CreateElement("nl")
		DomLanguage.AppendChild(DomDoc.CreateTextNode(_LanguageStringNl))
		DomSubRoot.AppendChild(DomLanguage)
		DomSubRoot.AppendChild(DomDoc.CreateTextNode(vbCrLf & GetWideSpaces(Deepth)))
		DomRoot.AppendChild(DomSubRoot)

	End Sub

	''' <summary>
	''' Returns that many single spaces; 0 or a negative count gives an empty string.
	''' </summary>
	Private Function GetWideSpaces(NumberOfWideSpaces As Int64) As String
		Dim RtnString As String = ""

		For i As Int64 = 1 To NumberOfWideSpaces
			RtnString &= " "
		Next

		Return RtnString
	End Function

	''' <summary>
	''' Only direct child elements are read, with names matched case-insensitively and texts
	''' trimmed. Unknown names are skipped, and a repeated name overwrites the earlier one.
	''' Languages missing from the XML keep their current values.
	''' </summary>
	Public Function ReadLanguageStrings(DomElement As XmlElement) As Int64
		Dim MyNode As XmlNode
		Dim MyElement As XmlElement
		Dim Emptys As Int64 = 0

		MyNode = DomElement.FirstChild

		Do While Not MyNode Is Nothing
			If MyNode.NodeType = XmlNodeType.Element Then
				MyElement = DirectCast(MyNode, XmlElement)
				Select Case LCase(MyElement.Name)
					Case "de"
						_LanguageStringDe = Trim(MyElement.InnerText)
					Case "en"
						_LanguageStringEn = Trim(MyElement.InnerText)
					Case "es"
						_LanguageStringEs = Trim(MyElement.InnerText)
					Case "fr"
						_LanguageStringFr = Trim(MyElement.InnerText)
					Case "it"
						_LanguageStringIt = Trim(MyElement.InnerText)
					Case "nl"
						_LanguageStringNl = Trim(MyElement.InnerText)
				End Select
			End If
			MyNode = MyNode.NextSibling
		Loop

		' German is checked first and is never filled in. Every other empty text is counted and
		' then replaced by the German text. For example, a default of "X" with XML de="Ja" and
		' en="" returns 1, sets en to "Ja" and leaves the other languages at "X".
		If Len(_LanguageStringDe) = 0 Then
			Emptys += 1
		End If
		If Len(_LanguageStringEn) = 0 Then
			Emptys += 1
			_LanguageStringEn = _LanguageStringDe
		End If
		If Len(_LanguageStringEs) = 0 Then
			Emptys += 1
			_LanguageStringEs = _LanguageStringDe
		End If
		If Len(_LanguageStringFr) = 0 Then
			Emptys += 1
			_LanguageStringFr = _LanguageStringDe
		End If
		If Len(_LanguageStringIt) = 0 Then
			Emptys += 1
			_LanguageStringIt = _LanguageStringDe
		End If
		If Len(_LanguageStringNl) = 0 Then
			Emptys += 1
			_LanguageStringNl = _LanguageStringDe
		End If

		Return Emptys
	End Function

End Class
End Namespace
