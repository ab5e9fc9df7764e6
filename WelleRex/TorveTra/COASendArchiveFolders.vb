' Moves each saved mail from ArchiveFolder to DefaultFolder, and first writes archive files for
' mails that carry the DRARODORMustArchiveId user property. ArchiveEmails walks the archive
' folder's items from last to first. For a marked mail it reads the property's value as the email
' id, removes the property and saves the mail; COAMailArchiver then writes the files and the mail
' is moved. Both folder properties must be set before the call, or nothing is touched and False is
' returned. A failure on one mail is logged, and the loop goes on with the next item.
Option Explicit On
Option Strict On

Imports Microsoft.Office.Interop
Imports DRARODORGlobalsHelper

Namespace TorveTra
''' <summary>
''' Empties the holding folder ArchiveFolder into DefaultFolder. Mails carrying the
''' DRARODORMustArchiveId mark have their archive files written before they are moved.
''' </summary>
Public Class COASendArchiveFolders

#Region "Properties"
    ''' <summary>
    ''' Target folder for every processed mail; while it is Nothing, ArchiveEmails skips all work.
    ''' </summary>
    Private m_DefaultFolder As Outlook.MAPIFolder = Nothing
    Public Property DefaultFolder() As Outlook.MAPIFolder
        Get
            Return Me.m_DefaultFolder
        End Get
        Set(ByVal value As Outlook.MAPIFolder)
            Me.m_DefaultFolder = value
        End Set
    End Property

    Private m_ArchiveFolder As Outlook.MAPIFolder = Nothing
    Public Property ArchiveFolder() As Outlook.MAPIFolder
        Get
            Return Me.m_ArchiveFolder
        End Get
        Set(ByVal value As Outlook.MAPIFolder)
            Me.m_ArchiveFolder = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns True only when at least one marked mail got through archiving and the move. Moving
    ''' unmarked mails alone, or finding a folder unset, leaves it False.
    ''' </summary>
    Public Function ArchiveEmails() As Boolean
        Dim Ret As Boolean = False
        Dim mi As Outlook.MailItem
        Dim ob As Object
        Dim IsMarked As Boolean
        Dim up As Outlook.ItemProperty
        Dim n As Long
        Dim EmailId As String
        Dim archive As COAMailArchiver

        DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails Start ", 20001)

        If Not Me.m_DefaultFolder Is Nothing And Not Me.m_ArchiveFolder Is Nothing Then
            DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails Ordner vorhanden ", 20002)

            Dim archiveItems As Outlook.Items = Me.m_ArchiveFolder.Items
            ' Counts down because each moved mail leaves the Items collection. With three items,
            ' moving item 1 would shift old item 2 to index 1, so a forward loop would skip it.
            For i As Integer = archiveItems.Count To 1 Step -1
                ob = archiveItems.Item(i)

                DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails Item im Ordner", 20003)

                If TypeOf (ob) Is Outlook.MailItem Then
                    DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails Mail Item", 20004)

                    mi = CType(ob, Outlook.MailItem)
                    ' Mails with unsaved changes stay in ArchiveFolder untouched and are picked up
                    ' again on a later call.
                    If (mi.Saved) Then
                        DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails gespeichert", 20004)

                        IsMarked = False

                        ' Only detects the mark; the second scan over ItemProperties below fetches
                        ' its value and removes it.
                        For Each uprop As Outlook.UserProperty In mi.UserProperties
                            If uprop.Name = "DRARODORMustArchiveId" Then
                                DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails Property gefunden " + mi.Subject, 20005)

                                IsMarked = True
                            End If
                        Next uprop

                        If IsMarked Then

                            DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails muss archivieren", 20006)

                            Try
                                n = 0
                                ' Scans the item's properties from index 0 until the mark is
                                ' found; Count is read again on each pass.
                                While n < mi.ItemProperties.Count
                                    up = mi.ItemProperties.Item(n)
                                    If up.Name = "DRARODORMustArchiveId" Then

                                        DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails id DRARODORMustArchiveId", 20008)

                                        EmailId = CType(up.Value, String)

                                        DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails EmailId " + EmailId, 20009)

                                        ' The mark is removed and saved before archiving. If
                                        ' DoArchive or Move then throws, the mail stays in
                                        ' ArchiveFolder without its mark, and a later call moves
                                        ' it as an unmarked mail without writing archive files.
                                        mi.ItemProperties.Remove(CInt(n))
                                        DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails Property entfernt", 20010)

                                        mi.Save()
                                        DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails E-Mail gespeichert", 20011)

                                        archive = New COAMailArchiver()
                                        archive.MailItem = mi
                                        ' Only files are written, named by the id taken from the
                                        ' mark; the move that follows happens only if this returns
                                        ' without an exception.
                                        archive.DoArchive(False, COAMailArchiver.COAArchiveOption.aoOnlyFiles, EmailId, Nothing)
                                        DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails Nach Archivierung Dateien schreiben OK", 20012)

                                        mi.Move(m_DefaultFolder)
                                        DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails E-Mail verschoben", 20013)

                                        Ret = True
                                        ' Stops at the first match, since Remove has just changed
                                        ' the collection being indexed.
                                        Exit While
                                    End If
                                    n += 1
                                End While
                            Catch ex As Exception
                                DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails Fehler beim Archivieren: " + ex.Message, 20014)
                            End Try
                        Else
                            ' Unmarked mails are moved as they are; a failure here is logged and
                            ' has no effect on the return value.
                            Try
                                mi.Move(Me.m_DefaultFolder)
                                DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails E-Mail verschoben, die nicht archiviert werden musste", 20016)
                            Catch ex As Exception
                                DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails Fehler beim Verschieben einer E-Mail: " + ex.Message, 20017)
                            End Try
                        End If
                    End If
                End If
            Next i
        End If
        DRARODOR.WriteLog("COASendArchiveFolders.ArchiveEmails Ende: " + Ret.ToString(), 20015)

        Return Ret
    End Function
#End Region

End Class
End Namespace
