' Answers the Outlook ribbon's visibility and enabled queries for the write tab, its groups and
' the explorer and mail buttons. Most callbacks return one permission flag from
' DRARODORGlob.DrarodorApp. The write tab callback also runs initialization that a timer-driven
' refresh has left pending. For an unsent mail it resets the class's recipient state. The
' per-button callbacks branch on control.Id.
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Office = Microsoft.Office.Core
Imports DRARODOR.Common.IO.Folder

Namespace WelleRex
Partial Public Class COAUserElements
    Implements Office.IRibbonExtensibility

    Public Function COIWriteTabDRARODOR_GetVisible(
        control As Office.IRibbonControl) As Boolean

        ' The flag is cleared before initializing, so one timer refresh triggers at most one
        ' Initialize call. Initialize runs only if the globals are not yet set up.
        If DRARODORGlob.refreshFromTimer Then
            DRARODORGlob.refreshFromTimer = False
            If Not DRARODORGlob.IsInitalized Then
                Call DRARODORGlob.Initialize()
            End If
        End If

        Dim isVisible As Boolean = False
        ' The tab shows only when the add-in is allowed, installation is complete and the ribbon
        ' belongs to an Inspector window. Explorer contexts always get False.
        If DRARODORGlob.DrarodorApp.AddInAllowed And
            DRARODORGlob.DrarodorApp.InstallationComplete AndAlso
            TypeOf control.Context Is Outlook.Inspector Then
            Dim item As Object = CType(control.Context, Outlook.Inspector).CurrentItem
            ' A mail that has already been sent keeps the tab hidden. For an unsent one, the
            ' recipient file path and supplier recipient collection start empty again each time
            ' the tab's visibility is queried.
            If TypeOf item Is Outlook.MailItem AndAlso Not CType(item, Outlook.MailItem).Sent Then
                m_RecipientsFilePath = ""
                m_SupplierRecipients = New Collection
                isVisible = True
            End If
            ' CurrentItem hands back a fresh COM reference on every call. Releasing it here means
            ' this callback does not keep the Outlook item alive.
            If item IsNot Nothing Then
                If Marshal.IsComObject(item) Then Marshal.ReleaseComObject(item)
            End If
        End If
        Return isVisible
    End Function


    Public Function COIWriteInquiry_GetVisible(
        control As Office.IRibbonControl) As Boolean

        Return DRARODORGlob.DrarodorApp.InquiryAllowed
    End Function

    Public Function COIWriteGroupNewsletter_GetVisible(
        control As Office.IRibbonControl) As Boolean

        Return DRARODORGlob.DrarodorApp.NewsletterAllowed
    End Function

    Public Function COIWriteGroupInsert_GetVisible(
        control As Office.IRibbonControl) As Boolean

        Return DRARODORGlob.DrarodorApp.AddInAllowed
    End Function

    ''' <summary>
    ''' This group ignores every permission flag and is always shown.
    ''' </summary>
    Public Function COIWriteGroupBoilerPlateTexts_GetVisible(
        control As Office.IRibbonControl) As Boolean

        Return True
    End Function

    Public Function COIWriteGroupInfo_GetVisible(
        control As Office.IRibbonControl) As Boolean

        Return DRARODORGlob.DrarodorApp.ArchiveAllowed
    End Function

    Public Function COIExplorerButtonNewPhonecall_GetVisible(
        control As Office.IRibbonControl) As Boolean

        Return True
    End Function

    Public Function COIExplorerButtonShowArchive_GetVisible(
        control As Office.IRibbonControl) As Boolean

        Return DRARODORGlob.DrarodorApp.ArchiveAllowed
    End Function


    Public Function COIExplorerButtonNewPhonecall_GetEnabled(
        control As Office.IRibbonControl) As Boolean

        ' 18.09.2025 created
        ' return True so that the button is enabled
        Return True
    End Function


    ''' <summary>
    ''' Any control id not matched below keeps the default True. Text block and info buttons show
    ''' regardless of permissions.
    ''' </summary>
    Public Function COIWriteButton_GetVisible(
                control As Office.IRibbonControl) As Boolean

        Dim isVisible As Boolean = True

        Select Case control.Id

            Case "COIWriteButtonInquirySelectSupplier", "COIWriteButtonInquirySend"
                isVisible = DRARODORGlob.DrarodorApp.InquiryAllowed

            Case "COIWriteButtonSendNewsletter"
                isVisible = DRARODORGlob.DrarodorApp.NewsletterAllowed


            Case "COIWriteButtonInsertSalutation"
                isVisible = DRARODORGlob.DrarodorApp.AddInAllowed

            Case "COIWriteButtonInsertTextBlock",
                "COIWriteButtonImportTextBlocks"
                isVisible = True

            Case "COIWriteButtonInfo"
                isVisible = True

        End Select

        Return isVisible

    End Function

    Public Function MICButton_GetVisible(
        control As Office.IRibbonControl) As Boolean

        Select Case control.Id
            Case "MICDoArchive", "MICDoArchiveMulti"
                Return DRARODORGlob.DrarodorApp.ArchiveAllowed

            ' Set-back is shown only when exactly one item is selected, that item is a MailItem,
            ' and CheckForReminderEmail accepts it.
            Case "MICEmailReminderSetBack"
                Dim IsReminderEmail As Boolean = False
                If (TypeOf control.Context Is Outlook.Selection) Then
                    With CType(control.Context, Outlook.Selection)
                        If .Count = 1 Then
                            ' Outlook collections are 1-based, so Item(1) is the single selected
                            ' item.
                            Dim objects As Object = .Item(1)
                            If TypeOf objects Is Outlook.MailItem Then IsReminderEmail = CheckForReminderEmail(CType(objects, Outlook.MailItem))
                        End If
                    End With

                End If
                ' Plain And evaluates both operands, but IsReminderEmail has already been computed
                ' by this point anyway.
                Return DRARODORGlob.DrarodorApp.AddInAllowed _
                    And IsReminderEmail

            ' The timed set-back variants skip the reminder-mail check. They depend only on
            ' AddInAllowed.
            Case "MICEmailReminderSetBack15Min"
                Return DRARODORGlob.DrarodorApp.AddInAllowed

            Case "MICEmailReminderSetBack30Min"
                Return DRARODORGlob.DrarodorApp.AddInAllowed

            Case "MICEmailReminderSetBack45Min"
                Return DRARODORGlob.DrarodorApp.AddInAllowed

            Case "MICEmailReminderSetBack1Day"
                Return DRARODORGlob.DrarodorApp.AddInAllowed
            Case "MICEmailReminderSetBack7Days"
                Return DRARODORGlob.DrarodorApp.AddInAllowed
            Case "MICEmailReminderSetBack14Days"
                Return DRARODORGlob.DrarodorApp.AddInAllowed

                ' norm Email - Buttons
            Case "MICEmailToProjectManagement", "MICEmailToProjectManagementByMask",
                "MICEmailToProjectManagementByClipboard"
                Return DRARODORGlob.DrarodorApp.AddInAllowed

            Case "MICCrmByMailAddress"
                Return DRARODORGlob.DrarodorApp.AddInAllowed

            ' Ids not listed above also follow AddInAllowed, so the listed AddInAllowed cases
            ' behave the same as this default.
            Case Else
                Return DRARODORGlob.DrarodorApp.AddInAllowed

        End Select

    End Function
End Class
End Namespace
