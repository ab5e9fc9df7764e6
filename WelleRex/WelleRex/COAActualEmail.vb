Namespace WelleRex
''' <summary>
''' Die E-Mail, die gerade bearbeitet wird: die geöffnete im Inspector oder die erste markierte im
''' Explorer.
''' </summary>
Public Class COAActualEmail
    Public Property MailItem As Outlook.MailItem
    Public Property FromInspector As Boolean
End Class

Partial Public Class DRARODORGlobals
    Public Enum LogIDs
        CritError = 90
    End Enum

    ''' <summary>
    ''' Mit fromInspector die E-Mail des aktiven Inspectors, sonst die erste Markierung des aktiven
    ''' Explorers. MailItem bleibt Nothing, wenn dort keine E-Mail ist.
    ''' </summary>
    Function Outlook_GetActualEmailFromHandling(ByVal fromInspector As Boolean) As COAActualEmail
        Outlook_GetActualEmailFromHandling = New COAActualEmail With {.FromInspector = fromInspector}
        Try
            Dim item As Object = Nothing
            If fromInspector Then
                If Application.ActiveInspector() IsNot Nothing Then item = Application.ActiveInspector().CurrentItem
            ElseIf Application.ActiveExplorer IsNot Nothing AndAlso Application.ActiveExplorer.Selection.Count > 0 Then
                item = Application.ActiveExplorer.Selection(1)
            End If
            If TypeOf item Is Outlook.MailItem Then Outlook_GetActualEmailFromHandling.MailItem = CType(item, Outlook.MailItem)
        Catch ex As Exception
            WriteLog("DRARODORGlobals.Outlook_GetActualEmailFromHandling, Fehler: " & ex.Message, 43)
        End Try
    End Function
End Class
End Namespace
