Imports System.IO
Imports System.Xml.Serialization

Namespace WelleRex
''' <summary>
''' Zustand der Mehrfach-Sendung (Anfrage, Newsletter) und die Liste der noch offenen Flag- und
''' Kategorieänderungen archivierter E-Mails. Die Liste wird in AppDataPath gespeichert, damit sie
''' beim nächsten Start (ThisAddIn.ChangeArchivedEmails) nachgeholt wird.
''' </summary>
Public Class ArchivHandlingData
    Public Const ChangingsFileName As String = "WelleRexArchivChangings.xml"

    Public Property MultiSendOn As Boolean = False
    Public Property MultiSendFirstEMail As Boolean = False
    Public Property MultiSendArchiv As Boolean = False
    Public Property MultiSendAutoArchiv As Boolean = False
    Public Property MultiSendAutoSchedule As Boolean = False
    Public Property MultiEmailType As MultiEmailTypes = MultiEmailTypes.metUnknown
    Public Property FirstEmailDataForArchiving As COAEmailDataForArchiving = Nothing
    Public Property UseDataOfFirstEmail As Boolean = False
    Public Property UseUserTaskOfFirstEmail As Boolean = False
    Public Property EmailArchivingNeededChangings As New List(Of COAArchiveEmailChangeData)

    Private ReadOnly Property ChangingsFilePath As String
        Get
            Return Path.Combine(DRARODORGlob.AddInData.AppDataPath, ChangingsFileName)
        End Get
    End Property

    Public Sub SaveEmailArchivingNeededChangings()
        Try
            Dim serializer As New XmlSerializer(GetType(List(Of COAArchiveEmailChangeData)))
            Using stream As New FileStream(ChangingsFilePath, FileMode.Create, FileAccess.Write)
                serializer.Serialize(stream, EmailArchivingNeededChangings)
            End Using
        Catch ex As Exception
            DRARODORGlob.WriteLog("ArchivHandlingData.SaveEmailArchivingNeededChangings, Fehler: " & ex.Message, 527)
        End Try
    End Sub

    ''' <summary>
    ''' Ohne Datei bleibt die Liste leer; eine unlesbare Datei wird geloggt und ebenfalls als leer
    ''' genommen.
    ''' </summary>
    Public Sub ReadEmailArchivingNeededChangings()
        EmailArchivingNeededChangings = New List(Of COAArchiveEmailChangeData)
        If Not File.Exists(ChangingsFilePath) Then Return
        Try
            Dim serializer As New XmlSerializer(GetType(List(Of COAArchiveEmailChangeData)))
            Using stream As New FileStream(ChangingsFilePath, FileMode.Open, FileAccess.Read)
                EmailArchivingNeededChangings = CType(serializer.Deserialize(stream), List(Of COAArchiveEmailChangeData))
            End Using
        Catch ex As Exception
            DRARODORGlob.WriteLog("ArchivHandlingData.ReadEmailArchivingNeededChangings, Fehler: " & ex.Message, 528)
        End Try
    End Sub
End Class

''' <summary>
''' Eine offene Änderung an einer archivierten E-Mail: Kategorie setzen oder zur Nachverfolgung
''' kennzeichnen.
''' </summary>
Public Class COAArchiveEmailChangeData
    Public Property EmailIdOutlook As String
    Public Property Category As COAArchiveCategory
    Public Property Flagged As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal emailId As String, ByVal category As COAArchiveCategory, ByVal flagged As Boolean)
        Me.EmailIdOutlook = emailId
        Me.Category = category
        Me.Flagged = flagged
    End Sub
End Class

Public Enum MultiEmailTypes
    metUnknown
    metSupplierInquiry
    metCustomerNewsletter
End Enum
End Namespace
