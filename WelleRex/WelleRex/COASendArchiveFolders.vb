' Processes the mail items waiting in a holding folder (ArchiveFolder) and moves each handled one
' to DefaultFolder. A caller sets both folder properties and then calls ArchiveEmails. For each
' saved mail, ArchiveEmails reads marker user properties and, by priority, archives the mail
' through COAMailArchiver, sets a category, or sets a flag, then moves it. Every step reopens the
' mail by EntryID from the MAPI namespace and releases the COM reference right after use. The
' return value and the emailsLeftCount parameter tell the caller whether anything was done and how
' many unsaved mails are still waiting.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports DRARODORGlobalsHelper

Namespace WelleRex
Public Class COASendArchiveFolders
  ''' <summary>
  ''' Destination folder that handled mails are moved to. ArchiveEmails does nothing unless this is
  ''' set.
  ''' </summary>
  Private m_DefaultFolder As Outlook.MAPIFolder = Nothing
  ''' <summary>
  ''' Holding folder whose items ArchiveEmails scans. Items leave it only when one of the branches
  ''' moves them.
  ''' </summary>
  Private m_ArchiveFolder As Outlook.MAPIFolder = Nothing

  Public Property DefaultFolder() As Outlook.MAPIFolder
    Get
      Return m_DefaultFolder
    End Get
    Set(ByVal value As Outlook.MAPIFolder)
      m_DefaultFolder = value
    End Set
  End Property

  Public Property ArchiveFolder() As Outlook.MAPIFolder
    Get
      Return m_ArchiveFolder
    End Get
    Set(ByVal value As Outlook.MAPIFolder)
      m_ArchiveFolder = value
    End Set
  End Property

  ''' <summary>
  ''' Returns True if at least one mail was archived, categorised or flagged and then moved. A move
  ''' in the final Else branch leaves the result unchanged. emailsLeftCount is reset to 0 and then
  ''' counts the mail items that were not yet saved.
  ''' </summary>
  Public Function ArchiveEmails(ByVal OutlookApp As Outlook.Application, ByRef archiveTimes As Dictionary(Of String, DateTime), ByRef emailsLeftCount As Long) As Boolean
    Dim retVal As Boolean = False

    DRARODORGlob.WriteLog("COASendArchiveFolders.ArchiveEmails Start ", 20001)
    emailsLeftCount = 0
    ' Both folders are required. If either is Nothing, the loop is skipped and the method returns
    ' False with emailsLeftCount at 0.
    If m_DefaultFolder IsNot Nothing And m_ArchiveFolder IsNot Nothing Then
      DRARODORGlob.WriteLog("COASendArchiveFolders.ArchiveEmails Ordner vorhanden ", 20002)

      Dim index As Long
      Dim EntryId As String
      Dim act_email As Outlook.MailItem

      ' Outlook Items collections are 1-based, so the scan starts at 1. Count is re-read on each
      ' pass because moves shrink the folder.
      index = 1
      While index <= m_ArchiveFolder.Items.Count
        DRARODORGlob.WriteLog("COASendArchiveFolders.ArchiveEmails Item im Ordner", 20003)

        ' Items that are not a MailItem are skipped and are not counted in emailsLeftCount.
        If TypeOf m_ArchiveFolder.Items.Item(index) Is Outlook.MailItem Then
          DRARODORGlob.WriteLog("COASendArchiveFolders.ArchiveEmails Mail Item", 20004)
          EntryId = CType(m_ArchiveFolder.Items.Item(index), Outlook.MailItem).EntryID
          DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails EntryId: {0}", EntryId), 20004)

          ' The mail is fetched again by EntryID from the MAPI namespace instead of being used
          ' from the collection. A Nothing result skips the item.
          act_email = CType(OutlookApp.GetNamespace("MAPI").GetItemFromID(EntryId), Outlook.MailItem)

          If act_email IsNot Nothing Then
            DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails Mail ist gespeichert: {0}, gesendet: {1}, submitted: {2}, Betreff: {3}", act_email.Saved, act_email.Sent, act_email.Submitted, act_email.Subject), 20004)
            Dim archiveId As Boolean = False
            Dim flagId As Boolean = False
            Dim ignoredId As Boolean = False
            ' Only saved items are handled. Unsaved ones stay in the holding folder and are
            ' counted in emailsLeftCount, so the timer runs again.
            If act_email.Saved Then
              DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails gespeichert"), 20004)
              ' Only the presence of each marker property is recorded here. Their values are read
              ' later from ItemProperties in the chosen branch. Several markers can be present on
              ' one mail.
              For Each it_prop In act_email.UserProperties
                DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails Property: {0}", it_prop.Name), 20004)
                If it_prop.Name = "DRARODORMustArchiveId" Then
                  DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails Property DRARODORMustArchiveId gefunden "), 20005)
                  archiveId = True
                ElseIf it_prop.Name = "DRARODORMustFlagId" Then
                  DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails Property DRARODORMustFlagId gefunden "), 20005)
                  flagId = True
                ElseIf it_prop.Name = "DRARODORMustSetIgnoredId" Then
                  DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails Property DRARODORMustSetIgnoredId gefunden "), 20005)
                  ignoredId = True
                End If
              Next
              ' A saved mail with none of the three markers is treated as one to archive, so
              ' emailId below stays empty for it.
              If Not archiveId And Not flagId And Not ignoredId Then
                DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails Property keine ID gefunden, set must archive"), 20005)
                archiveId = True
              End If
              ' The mail is closed without saving and its COM reference is released before any
              ' branch runs. Each branch reopens it by EntryID, so no reference is held across the
              ' archiver calls or the Move.
              act_email.Close(Outlook.OlInspectorClose.olDiscard)
              If System.Runtime.InteropServices.Marshal.IsComObject(act_email) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(act_email)
              act_email = Nothing
              ' Branch priority is archive, then ignored, then flag. A mail carrying both
              ' DRARODORMustArchiveId and DRARODORMustFlagId is only archived.
              If archiveId Then
                'Archivieren
                DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails muss archivieren"), 20006)
                Try
                  act_email = CType(OutlookApp.GetNamespace("MAPI").GetItemFromID(EntryId), Outlook.MailItem)
                  Dim emailId As String = ""
                  ' Looks up the value of the archive marker. If the mail reached this branch only
                  ' by default, nothing matches and emailId stays an empty string.
                  For indexProp = 0 To act_email.ItemProperties.Count - 1
                    Dim act_prop As Outlook.ItemProperty = act_email.ItemProperties.Item(indexProp)
                    If act_prop.Name = "DRARODORMustArchiveId" Then
                      DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails id DRARODORMustArchiveId"), 20008)
                      emailId = act_prop.Value
                      DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails EmailId {0}", emailId), 20009)
                      Exit For
                    End If
                  Next
                  act_email.Close(Outlook.OlInspectorClose.olDiscard)
                  If System.Runtime.InteropServices.Marshal.IsComObject(act_email) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(act_email)
                  act_email = Nothing
                  ' Datei schreiben und Verschieben
                  Dim archiver As COAMailArchiver = New COAMailArchiver()
                  Dim emailList As List(Of COAEmailDataForArchiving) = New List(Of COAEmailDataForArchiving)
                  Dim archivingEmailData As COAEmailDataForArchiving = New COAEmailDataForArchiving(EntryId, emailId, Nothing, False, 0)
                  ' If reading the mail data fails, the list stays empty, yet DoArchiveFromList is
                  ' still called and the mail is still moved below.
                  If archivingEmailData.ReadDataFromMailItem(OutlookApp, False, True) Then
                    emailList.Add(archivingEmailData)
                  End If
                  archiver.DoArchiveFromList(OutlookApp, emailList, COAArchiveOption.aoOnlyFiles, "", False, False, COAMultiEmailArchivingType.meatNone)
                  DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails Nach Archivierung Dateien schreiben OK"), 20012)
                  act_email = CType(OutlookApp.GetNamespace("MAPI").GetItemFromID(EntryId), Outlook.MailItem)
                  ' Moving removes the mail from the holding folder, which is why index is
                  ' decremented afterwards.
                  act_email.Move(m_DefaultFolder)
                  act_email.Close(Outlook.OlInspectorClose.olDiscard)
                  If System.Runtime.InteropServices.Marshal.IsComObject(act_email) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(act_email)
                  act_email = Nothing
                  DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails E-Mail verschoben"), 20013)
                  ' Compensates for the move, since the next item has slid into the current
                  ' position. Example: with index 1 and Count 3, the move leaves Count 2, index
                  ' drops to 0 and returns to 1 at the loop end, so the former second item is
                  ' examined next.
                  index -= 1
                  retVal = True
                Catch ex As Exception
                  DRARODORGlob.WriteLog("COASendArchiveFolders.ArchiveEmails Fehler beim Archivieren: " + ex.Message, 20014)
                End Try
              ElseIf ignoredId Then
                DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails muss ignoriert setzen"), 20006)
                Try
                  act_email = CType(OutlookApp.GetNamespace("MAPI").GetItemFromID(EntryId), Outlook.MailItem)
                  Dim ignoredValue As String = ""
                  For indexProp = 0 To act_email.ItemProperties.Count - 1
                    Dim act_prop As Outlook.ItemProperty = act_email.ItemProperties.Item(indexProp)
                    If act_prop.Name = "DRARODORMustSetIgnoredId" Then
                      DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails id DRARODORMustSetIgnoredId"), 20008)
                      ignoredValue = act_prop.Value
                      DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails EmailId {0}", ignoredValue), 20009)
                      Exit For
                    End If
                    act_prop = Nothing
                  Next
                  act_email.Close(Outlook.OlInspectorClose.olDiscard)
                  If System.Runtime.InteropServices.Marshal.IsComObject(act_email) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(act_email)
                  act_email = Nothing
                  ' A blank marker value leaves the mail in the holding folder with no category
                  ' and no move. It is also not counted in emailsLeftCount.
                  If Not String.IsNullOrWhiteSpace(ignoredValue) Then
                    Dim archiver As COAMailArchiver = New COAMailArchiver()
                    ' Applies a category through COAMailArchiver with the argument 1 before the
                    ' mail is reopened and moved.
                    archiver.SetCategorie(OutlookApp, EntryId, 1)
                    DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails Nach Flag setzen"), 20012)
                    act_email = CType(OutlookApp.GetNamespace("MAPI").GetItemFromID(EntryId), Outlook.MailItem)
                    act_email.Move(m_DefaultFolder)
                    DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails E-Mail verschoben"), 20013)
                    act_email.Close(Outlook.OlInspectorClose.olDiscard)
                    If System.Runtime.InteropServices.Marshal.IsComObject(act_email) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(act_email)
                    act_email = Nothing
                    index -= 1
                    retVal = True
                  End If
                Catch ex As Exception
                  DRARODORGlob.WriteLog("COASendArchiveFolders.ArchiveEmails Fehler beim Flag setzen: " + ex.Message, 20014)
                End Try
              ElseIf flagId Then
                'Flag setzen
                DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails muss flag setzen"), 20006)
                Try
                  act_email = CType(OutlookApp.GetNamespace("MAPI").GetItemFromID(EntryId), Outlook.MailItem)
                  Dim FlaggedId As String = ""
                  For indexProp = 0 To act_email.ItemProperties.Count - 1
                    Dim act_prop As Outlook.ItemProperty = act_email.ItemProperties.Item(indexProp)
                    If act_prop.Name = "DRARODORMustFlagId" Then
                      DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails id DRARODORMustFlagId"), 20008)
                      FlaggedId = act_prop.Value
                      DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails EmailId {0}", FlaggedId), 20009)
                      Exit For
                    End If
                    act_prop = Nothing
                  Next
                  act_email.Close(Outlook.OlInspectorClose.olDiscard)
                  If System.Runtime.InteropServices.Marshal.IsComObject(act_email) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(act_email)
                  act_email = Nothing
                  ' Same rule as the ignored branch: a blank flag marker value means no flag, no
                  ' move and no change to index.
                  If Not String.IsNullOrWhiteSpace(FlaggedId) Then
                    Dim archiver As COAMailArchiver = New COAMailArchiver()
                    archiver.SetFlagged(OutlookApp, EntryId, 1)
                    DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails Nach Flag setzen"), 20012)
                    act_email = CType(OutlookApp.GetNamespace("MAPI").GetItemFromID(EntryId), Outlook.MailItem)
                    act_email.Move(m_DefaultFolder)
                    DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails E-Mail verschoben"), 20013)
                    act_email.Close(Outlook.OlInspectorClose.olDiscard)
                    If System.Runtime.InteropServices.Marshal.IsComObject(act_email) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(act_email)
                    act_email = Nothing
                    index -= 1
                    retVal = True
                  End If
                Catch ex As Exception
                  DRARODORGlob.WriteLog("COASendArchiveFolders.ArchiveEmails Fehler beim Flag setzen: " + ex.Message, 20014)
                End Try
              Else
                ' Moves the mail without archiving. This path decrements index like the others but
                ' does not set retVal.
                Try
                  act_email = CType(OutlookApp.GetNamespace("MAPI").GetItemFromID(EntryId), Outlook.MailItem)
                  act_email.Move(m_DefaultFolder)
                  DRARODORGlob.WriteLog(String.Format("COASendArchiveFolders.ArchiveEmails E-Mail verschoben, die nicht archiviert werden musste"), 20016)
                  act_email.Close(Outlook.OlInspectorClose.olDiscard)
                  If System.Runtime.InteropServices.Marshal.IsComObject(act_email) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(act_email)
                  act_email = Nothing
                  index -= 1
                Catch ex As Exception
                  DRARODORGlob.WriteLog("COASendArchiveFolders.ArchiveEmails Fehler beim Verschieben einer E-Mail: " + ex.Message, 20017)
                End Try
              End If
            Else
              emailsLeftCount += 1
            End If
          End If
        End If
        ' Advances to the next position. After a successful move this cancels the earlier
        ' decrement, so the same position is examined again.
        index += 1
      End While
    End If
    DRARODORGlob.WriteLog("COASendArchiveFolders.ArchiveEmails Ende: " + retVal.ToString(), 20015)

    Return retVal
  End Function

End Class
End Namespace
