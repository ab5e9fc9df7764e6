' Works out Outlook mail addresses as COAMailAddressData objects for four cases: a message's
' sender, the session's current user, a given account's user, and a message's To recipients. The
' shared pattern is to take an Exchange address entry through GetExchangeUser and
' ReadFromExchangeUser. Any other entry is copied with ReadFromAddressEntry, and the mail item
' itself is the last fallback. The sender and recipient lookups record numbered progress codes as
' they go, and they log and swallow exceptions. GetDefaultAddress combines the user address with
' the message's sending account into a single string.
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace WelleRex


Public Class COAEmailAddressHelper

  ''' <summary>
  ''' Never throws and never returns Nothing. Before each step, AddressSearchResult is set to a more
  ''' negative code (-101 to -120). If an exception occurs, the catch leaves the code unchanged, so
  ''' the value shows the last step reached unless a Read call has set it itself. For example, a
  ''' failure inside GetExchangeUser on an Exchange sender leaves -107.
  ''' </summary>
  Public Function GetSenderAddress(mi As Microsoft.Office.Interop.Outlook.MailItem) As COAMailAddressData

    Dim ResultValue As New COAMailAddressData

    DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress Start", 31101)

    Try


      ' Starting value, kept if an exception occurs before the mail item is examined.
      ResultValue.AddressSearchResult = -101

      If Not IsNothing(mi) Then
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress Email Daten vorhanden", 31102)
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress mi.SenderEmailType: " + mi.SenderEmailType, 31102)
        ResultValue.AddressSearchResult = -102

        ' Only the "EX" sender type goes through address-book resolution; every other type is read
        ' directly from the mail item (code -119).
        If mi.SenderEmailType = "EX" Then
          ResultValue.AddressSearchResult = -103

          ' The sender entry is taken from mi.Sender only when the recorded Outlook major version
          ' is 14 or above. Older versions resolve the sender through a MAPI recipient instead.
          If DRARODORGlobalsHelper.DRARODORGlob.AddInData.OutlookVersionMain >= 14 Then
            ResultValue.AddressSearchResult = -104
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress Sender typ EX", 31103)
            Dim es As Microsoft.Office.Interop.Outlook.AddressEntry = mi.Sender
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress Nach es = mi.Sender", 31103)
            ResultValue.AddressSearchResult = -105

            If Not IsNothing(es) Then
              DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress Adress Entry vorhanden", 31104)
              ResultValue.AddressSearchResult = -106

              ' Plain Or evaluates AddressEntryUserType twice on the COM object. Local and remote
              ' Exchange users both go to GetExchangeUser, and any other entry type is copied as
              ' it stands.
              If (es.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry Or es.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry) Then
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress Ist Exchange Adress Entry", 31105)
                ResultValue.AddressSearchResult = -107
                Dim eu As Microsoft.Office.Interop.Outlook.ExchangeUser = es.GetExchangeUser()
                ResultValue.AddressSearchResult = -108
                ' If GetExchangeUser gives Nothing, nothing is read and the result stays at -108
                ' unless an earlier Read set it.
                If Not IsNothing(eu) Then
                  DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress Exchange User nicht nothing", 31106)
                  ResultValue.AddressSearchResult = -109
                  ResultValue.ReadFromExchangeUser(eu)
                  DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromExchangeUser(eu)", 31107)
                End If
              Else
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress vor ResultValue.ReadFromAddressEntry(es)", 31108)
                ResultValue.AddressSearchResult = -110
                ResultValue.ReadFromAddressEntry(es)
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromAddressEntry(es)", 31109)
              End If
            Else
              ' A Nothing Sender falls back to the fields on the mail item itself.
              DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress vor ResultValue.ReadFromMailItem(mi)", 31110)
              ResultValue.AddressSearchResult = -111
              ResultValue.ReadFromMailItem(mi)
              DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromMailItem(mi)", 31111)
            End If
          Else
            ResultValue.AddressSearchResult = -112


            ' Builds a recipient from SenderEmailAddress through the session's MAPI namespace so
            ' that an Exchange user can be looked up without the Sender property.
            Dim mapiname As Outlook.Recipient = Globals.ThisAddIn.Application.GetNamespace("MAPI").CreateRecipient(mi.SenderEmailAddress)
            DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress" + ResultValue.AddressSearchResult.ToString, 31115)

            ResultValue.AddressSearchResult = -113

            If Not IsNothing(mapiname) Then


              ResultValue.AddressSearchResult = -114
              ' If the recipient has no AddressEntry, this throws, and the catch leaves the result
              ' at -114.
              Dim eu As Microsoft.Office.Interop.Outlook.ExchangeUser = mapiname.AddressEntry.GetExchangeUser()
              DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress" + ResultValue.AddressSearchResult.ToString, 31116)
              ResultValue.AddressSearchResult = -115

              If Not IsNothing(eu) Then
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress Exchange User nicht nothing", 31117)

                ResultValue.AddressSearchResult = -116
                ResultValue.ReadFromExchangeUser(eu)
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromExchangeUser(eu)", 31118)
              Else
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress vor ResultValue.ReadFromMailItem(mi)", 31119)
                ResultValue.AddressSearchResult = -117
                ResultValue.ReadFromMailItem(mi)
                DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromMailItem(mi)", 31120)

              End If

            Else
              DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress vor ResultValue.ReadFromMailItem(mi)", 31121)
              ResultValue.AddressSearchResult = -118
              ResultValue.ReadFromMailItem(mi)
              DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromMailItem(mi)", 31122)
            End If
          End If
        Else
          DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress vor ResultValue.ReadFromMailItem(mi)", 31123)
          ResultValue.AddressSearchResult = -119
          ResultValue.ReadFromMailItem(mi)
          DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress nach ResultValue.ReadFromMailItem(mi)", 31124)
        End If
      Else
        ' A Nothing mail item gives an empty result object marked -120.
        ResultValue.AddressSearchResult = -120
      End If

    Catch ex As Exception

      DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetSenderAddress Fehler beim Armitteln der Adresse: " + ex.Message, 31114)
    End Try
    Return ResultValue

  End Function

  ''' <summary>
  ''' Unlike the other lookups, it has no Try block, so COM errors propagate to the caller;
  ''' GetDefaultAddress catches them. It always returns a new object, which stays empty when the
  ''' current user has no address entry or the Exchange user cannot be obtained.
  ''' </summary>
  Public Shared Function GetUserAddress() As COAMailAddressData

    Dim ResultValue As New COAMailAddressData


    Dim es As Microsoft.Office.Interop.Outlook.AddressEntry = Globals.ThisAddIn.Application.Session.CurrentUser.AddressEntry

    If Not IsNothing(es) Then
      ' The entry Type is checked first, so a non-Exchange entry never reaches GetExchangeUser.
      If es.Type = "EX" Then

        If (es.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry Or es.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry) Then

          Dim eu As Microsoft.Office.Interop.Outlook.ExchangeUser = es.GetExchangeUser()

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

    Return ResultValue

  End Function


  ''' <summary>
  ''' Returns an empty string when neither source gives a non-blank address. The sending account is
  ''' tried second and wins when non-blank. For example, a user address a@x and a send account b@y
  ''' give b@y; a send account with a blank SmtpAddress keeps a@x. The two sources sit in separate
  ''' Try blocks, so a failure in one does not skip the other.
  ''' </summary>
  Public Shared Function GetDefaultAddress(mailItemSet As Outlook.MailItem) As String
    Dim address As String = ""

    DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetDefaultAddress Start", 10842)

    Try
      Dim userAddress As COAMailAddressData = GetUserAddress()
      If userAddress IsNot Nothing Then

        DRARODORGlobalsHelper.DRARODORGlob.WriteLog($"COAEmailAddressHelper.GetDefaultAddress User Address gefunden: {userAddress.Address}", 10843)

        ' A whitespace-only address is ignored so that it cannot hide the empty default.
        If Not String.IsNullOrWhiteSpace(userAddress.Address) Then
          address = userAddress.Address
        End If
      Else
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog($"COAEmailAddressHelper.GetDefaultAddress User Address nicht gefunden", 10844)
      End If

    Catch ex As Exception
      Dim CurrentEx As Exception = ex
      ' Walks the whole InnerException chain so that the root COM error message is also written to
      ' the log.
      While CurrentEx IsNot Nothing
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetDefaultAddress Fehler get default addresses addin: " + CurrentEx.Message, 10841)
        CurrentEx = CurrentEx.InnerException
      End While
    End Try


    ' Then try with email sending account
    Try
      ' AndAlso prevents SendUsingAccount from being read on a Nothing item. SendUsingAccount is
      ' then read again for each use below.
      If mailItemSet IsNot Nothing AndAlso mailItemSet.SendUsingAccount IsNot Nothing Then
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog($"COAEmailAddressHelper.GetDefaultAddress Adresse des send account: {mailItemSet.SendUsingAccount.SmtpAddress}", 10845)

        If Not String.IsNullOrWhiteSpace(mailItemSet.SendUsingAccount.SmtpAddress) Then
          address = mailItemSet.SendUsingAccount.SmtpAddress
        End If
      End If

    Catch ex As Exception
      Dim CurrentEx As Exception = ex
      While CurrentEx IsNot Nothing
        DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetDefaultAddress Fehler get default addresses email: " + CurrentEx.Message, 10840)
        CurrentEx = CurrentEx.InnerException
      End While
    End Try

    DRARODORGlobalsHelper.DRARODORGlob.WriteLog($"COAEmailAddressHelper.GetDefaultAddress Ende: {address}", 10849)

    Return address

  End Function

  ''' <summary>
  ''' Returns Nothing, not an empty object, when the account, its CurrentUser or its AddressEntry is
  ''' missing, or when an exception occurs before the object is created. An Exchange entry whose
  ''' GetExchangeUser gives Nothing yields an empty object.
  ''' </summary>
  Public Function GetAccountAddress(ua As Outlook.Account) As COAMailAddressData
    Dim ResultValue As COAMailAddressData = Nothing

    Try
      ' Short-circuit AndAlso makes the chained property reads safe for a Nothing account or user.
      If (Not IsNothing(ua) AndAlso Not IsNothing(ua.CurrentUser) AndAlso Not IsNothing(ua.CurrentUser.AddressEntry)) Then

        Dim es As Microsoft.Office.Interop.Outlook.AddressEntry = ua.CurrentUser.AddressEntry

        If Not IsNothing(es) Then
          ResultValue = New COAMailAddressData

          If es.Type = "EX" Then
            If (es.AddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry Or es.AddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry) Then
              Dim eu As Outlook.ExchangeUser = es.GetExchangeUser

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
    Catch ex As Exception
      DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetAccountAddress Fehler: : " + ex.Message, 4011)
    End Try

    Return ResultValue
  End Function


  ''' <summary>
  ''' Returns only To recipients whose AddressSearchResult ends above zero. ResultValue reports the
  ''' outcome through ByRef: -201 for a Nothing item, -202 when no To recipient was processed, -205
  ''' when To recipients were read but none were kept, and 201 when at least one was kept. After an
  ''' exception, it holds the last code reached. For example, with a kept To recipient, a CC
  ''' recipient and a To recipient that is not kept, the list has one entry and the code is 201.
  ''' </summary>
  Public Function GetRecipientAddresses(mi As Microsoft.Office.Interop.Outlook.MailItem, ByRef ResultValue As Long) As List(Of COAMailAddressData)
    Dim ResultListe As New List(Of COAMailAddressData)

    Dim ra As COAMailAddressData

    DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetRecipientAddresses Start (01)", 4012)

    Try
      ResultValue = -201

      If Not IsNothing(mi) Then

        ResultValue = -202

        Dim reps As Microsoft.Office.Interop.Outlook.Recipients = mi.Recipients
        If Not reps Is Nothing Then
          Dim rep As Microsoft.Office.Interop.Outlook.Recipient
          Dim cnt As Long = reps.Count
          Dim i As Long

          ' The Outlook Recipients collection is 1-based, so the loop runs from 1 to Count
          ' inclusive. With Count = 0 the loop body never runs.
          For i = 1 To cnt
            rep = reps.Item(i)

            ' CC and BCC recipients are skipped but are still released below.
            If rep.Type = Outlook.OlMailRecipientType.olTo Then
              ResultValue = -203
              ra = New COAMailAddressData

              ResultValue = -204
              ra.ReadFromRecipient(rep)
              ResultValue = -205

              ' ReadFromRecipient is relied on to set a positive AddressSearchResult for a usable
              ' address; all other results are dropped.
              If ra.AddressSearchResult > 0 Then
                ResultValue = -206
                ResultListe.Add(ra)
              End If


            End If

            ' Each Recipient COM wrapper is released in the same iteration, so Outlook references
            ' do not pile up over long recipient lists.
            If Not IsNothing(rep) Then
              If System.Runtime.InteropServices.Marshal.IsComObject(rep) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(rep)
            End If

          Next

          ' The collection wrapper is released only after the loop, because every Item call needs
          ' it.
          If Not reps Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(reps) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(reps)
          End If
        End If

        ' The positive code is set only here, after the loop, so a partly processed list that hit
        ' an exception never reports 201.
        If ResultListe.Count > 0 Then

          ResultValue = 201

        End If
      End If

    Catch ex As Exception

      DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetRecipientAddresses Fehler: : " + ex.Message, 4012)
    End Try

    DRARODORGlobalsHelper.DRARODORGlob.WriteLog("COAEmailAddressHelper.GetRecipientAddresses Ende", 4012)

    Return ResultListe


  End Function

End Class
End Namespace
