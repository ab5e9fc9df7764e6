' Reads mail addresses from Outlook interop objects into COAMailAddressData instances: the sender
' of a mail item, the current session user, an account's user, and the To recipients of a mail
' item. Each path prefers an ExchangeUser when the address entry is of an Exchange user type.
' Otherwise it reads the plain address entry or the mail item itself. GetSenderAddress and
' GetRecipientAddresses record negative step codes as they go, so after a caught exception the
' returned code shows how far the lookup got. Errors are logged through
' DRARODORGlobalsHelper.DRARODOR.WriteLog rather than rethrown, except in GetUserAddress.
Imports System.Windows.Forms
Namespace TorveTra
Public Class COAEmailAddressHelper


    ''' <summary>
    ''' Tries sources from the most specific to the least: an Exchange user reached from mi.Sender,
    ''' then a plain address entry, then the mail item's own fields. AddressSearchResult is
    ''' overwritten with a new negative code before each step. If an exception is caught before a
    ''' Read call, the returned object therefore carries the code of the step that was reached.
    ''' </summary>
    Public Function GetSenderAddress(ByVal mi As Microsoft.Office.Interop.Outlook.MailItem) As COAMailAddressData

        Dim ResultValue As New COAMailAddressData

        Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress Start", 31101)

        Try

            ResultValue.AddressSearchResult = -101

            If Not IsNothing(mi) Then
                Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress Email Daten vorhanden", 31102)
                Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress mi.SenderEmailType: " & mi.SenderEmailType, 31102)
                ResultValue.AddressSearchResult = -102
                ' Only senders of type EX go through the address book. Every other type is read
                ' straight from the mail item in the outer Else.
                If mi.SenderEmailType = "EX" Then
                    ResultValue.AddressSearchResult = -103
                    ' mi.Sender is used only when OutlookVersionMain is at least 14. Below that,
                    ' the sender is resolved by building a recipient from SenderEmailAddress in
                    ' the Else branch.
                    If DRARODORGlobalsHelper.DRARODOR.OutlookVersionMain >= 14 Then
                        ResultValue.AddressSearchResult = -104
                        Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress Sender typ EX", 31103)
                        Dim es As Microsoft.Office.Interop.Outlook.AddressEntry = mi.Sender
                        Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress Nach es = mi.Sender", 31103)
                        ResultValue.AddressSearchResult = -105
                        If Not IsNothing(es) Then
                            Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress Adress Entry vorhanden", 31104)
                            ResultValue.AddressSearchResult = -106
                            ' Or evaluates both comparisons. Local and remote Exchange users both
                            ' go through GetExchangeUser, and every other entry type is read as a
                            ' plain address entry.
                            If es.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry Or es.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry Then
                                Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress Ist Exchange Adress Entry", 31105)
                                ResultValue.AddressSearchResult = -107
                                Dim eu As Microsoft.Office.Interop.Outlook.ExchangeUser = es.GetExchangeUser
                                ResultValue.AddressSearchResult = -108
                                ' When GetExchangeUser yields Nothing, no data is read here and
                                ' the code stays at -108.
                                If Not IsNothing(eu) Then
                                    Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress Exchange User nicht nothing", 31106)
                                    ResultValue.AddressSearchResult = -109
                                    ResultValue.ReadFromExchangeUser(eu)
                                    Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromExchangeUser(eu)", 31107)
                                End If
                            Else
                                Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress vor ResultValue.ReadFromAddressEntry(es)", 31108)
                                ResultValue.AddressSearchResult = -110
                                ResultValue.ReadFromAddressEntry(es)
                                Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromAddressEntry(es)", 31109)
                            End If
                        Else
                            ' mi.Sender was Nothing, so this falls back to the fields of the mail
                            ' item.
                            Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress vor ResultValue.ReadFromMailItem(mi)", 31110)
                            ResultValue.AddressSearchResult = -111
                            ResultValue.ReadFromMailItem(mi)
                            Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromMailItem(mi)", 31111)
                        End If
                    Else
                        ResultValue.AddressSearchResult = -112
                        ' Builds a recipient from the sender's address to reach its address entry.
                        ' If recip.AddressEntry is Nothing, the next call throws and the catch
                        ' returns the object with -114.
                        Dim recip As Microsoft.Office.Interop.Outlook.Recipient = Globals.ThisAddIn.Application.GetNamespace("MAPI").CreateRecipient(mi.SenderEmailAddress)
                        Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress", 31115)
                        ResultValue.AddressSearchResult = -113
                        If Not IsNothing(recip) Then
                            ResultValue.AddressSearchResult = -114
                            Dim eu As Microsoft.Office.Interop.Outlook.ExchangeUser = recip.AddressEntry.GetExchangeUser
                            Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress", 31116)
                            ResultValue.AddressSearchResult = -115
                            If Not IsNothing(eu) Then
                                Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress Exchange User nicht nothing", 31117)
                                ResultValue.AddressSearchResult = -116
                                ResultValue.ReadFromExchangeUser(eu)
                                Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromExchangeUser(eu)", 31118)
                            Else
                                ' Without an Exchange user, the mail item's own fields are used,
                                ' as in the other fallbacks.
                                Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress vor ResultValue.ReadFromMailItem(mi)", 31119)
                                ResultValue.AddressSearchResult = -117
                                ResultValue.ReadFromMailItem(mi)
                                Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromMailItem(mi)", 31120)
                            End If
                        Else
                            Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress vor ResultValue.ReadFromMailItem(mi)", 31121)
                            ResultValue.AddressSearchResult = -118
                            ResultValue.ReadFromMailItem(mi)
                            Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromMailItem(mi)", 31122)
                        End If
                    End If
                Else
                    ' For non-EX senders, for example SMTP, the address is taken directly from the
                    ' mail item.
                    Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress vor ResultValue.ReadFromMailItem(mi)", 31123)
                    ResultValue.AddressSearchResult = -119
                    ResultValue.ReadFromMailItem(mi)
                    Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromMailItem(mi)", 31124)
                End If
            Else
                ' -120 alone marks a missing mail item; no Read call is made for it.
                ResultValue.AddressSearchResult = -120
            End If

        Catch ex As Exception
            ' The exception is only logged, and the partly filled ResultValue is still returned.
            Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetSenderAddress Fehler beim Armitteln der Adresse: " & ex.Message, 31114)
        End Try


        Return ResultValue
    End Function


    ''' <summary>
    ''' Reads the session's current user with the same Exchange-first rule. It has no Try block, so
    ''' COM errors, including a Nothing CurrentUser, reach the caller. An EX entry whose
    ''' GetExchangeUser is Nothing yields an empty but non-Nothing result.
    ''' </summary>
    Public Function GetUserAddress() As COAMailAddressData
        Dim ResultData = New COAMailAddressData
        Dim es As Microsoft.Office.Interop.Outlook.AddressEntry = Globals.ThisAddIn.Application.Session.CurrentUser.AddressEntry

        If Not IsNothing(es) Then

            ' Only EX entries are checked for an Exchange user type; any other type goes straight
            ' to ReadFromAddressEntry.
            If es.Type = "EX" Then
                If es.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry Or es.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry Then

                    Dim eu As Microsoft.Office.Interop.Outlook.ExchangeUser = es.GetExchangeUser
                    If Not IsNothing(eu) Then
                        ResultData.ReadFromExchangeUser(eu)
                    End If
                Else
                    ResultData.ReadFromAddressEntry(es)
                End If
            Else
                ResultData.ReadFromAddressEntry(es)
            End If
        End If

        Return ResultData

    End Function

    ''' <summary>
    ''' Returns Nothing when ua, its CurrentUser or that user's AddressEntry is missing, or when an
    ''' exception is caught before the result object is created. Once the entry is found, a new
    ''' object is returned even if GetExchangeUser gives Nothing and nothing is read into it. An
    ''' exception after that point returns the partly filled object.
    ''' </summary>
    Public Function GetAccountAddress(ByVal ua As Microsoft.Office.Interop.Outlook.Account) As COAMailAddressData

        Dim ResultValue As COAMailAddressData = Nothing
        Try
            If Not IsNothing(ua) Then
                If Not IsNothing(ua.CurrentUser) Then
                    If Not IsNothing(ua.CurrentUser.AddressEntry) Then
                        Dim es As Microsoft.Office.Interop.Outlook.AddressEntry = ua.CurrentUser.AddressEntry
                        If Not IsNothing(es) Then
                            ResultValue = New COAMailAddressData
                            If es.Type = "EX" Then
                                If es.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry Or es.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry Then

                                    Dim eu As Microsoft.Office.Interop.Outlook.ExchangeUser = es.GetExchangeUser
                                    If Not IsNothing(eu) Then
                                        ResultValue.ReadFromExchangeUser(eu)
                                    End If
                                Else
                                    ResultValue.ReadFromAddressEntry(es)
                                End If
                            Else
                                ResultValue.ReadFromAddressEntry(es)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetAccountAddress Fehler: : " & ex.Message, 4011)
        End Try
        Return ResultValue
    End Function


    ''' <summary>
    ''' Collects, in a 1-based VB Collection, the To recipients whose ReadFromRecipient leaves a
    ''' positive AddressSearchResult. ResultValue reports progress: -201 means no mail item, and
    ''' -202 means a mail item without To recipients. -203 to -205 give the step reached for the
    ''' last To recipient examined, and 201 means at least one address was added. For example, two
    ''' To recipients that both end with a non-positive search result leave -205 and an empty
    ''' collection.
    ''' </summary>
    Public Function GetRecipientAddresses(ByVal mi As Microsoft.Office.Interop.Outlook.MailItem, ByRef ResultValue As Long) As Collection
        Dim ResultCollection As New Collection
        Try
            ResultValue = -201
            If Not IsNothing(mi) Then

                ResultValue = -202

                For Each rp As Microsoft.Office.Interop.Outlook.Recipient In mi.Recipients

                    ' Type 1 is olTo in Outlook's OlMailRecipientType, so CC and BCC recipients
                    ' are skipped.
                    If rp.Type = 1 Then

                        ResultValue = -203

                        Dim tempAd As New COAMailAddressData

                        ResultValue = -204

                        tempAd.ReadFromRecipient(rp)

                        ResultValue = -205

                        ' Only a positive result counts as a usable address; the entry is dropped
                        ' otherwise.
                        If tempAd.AddressSearchResult > 0 Then

                            ResultValue = -206
                            ResultCollection.Add(tempAd)

                        End If

                    End If
                Next

                ' 201 is the only positive code and is set only when something was collected.
                ' Otherwise the last negative code stays for the caller.
                If ResultCollection.Count > 0 Then
                    ResultValue = 201
                End If

            End If
        Catch ex As Exception

            ' After a logged exception, the collection still holds the addresses added before it.
            Call DRARODORGlobalsHelper.DRARODOR.WriteLog("COAEmailAddressHelper.GetRecipientAddresses Fehler: : " & ex.Message, 4012)

        End Try

        Return ResultCollection

    End Function

End Class
End Namespace
