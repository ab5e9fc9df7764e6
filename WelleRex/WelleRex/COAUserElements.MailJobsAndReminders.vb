' Ribbon handlers for the mail in the open Outlook inspector and for reminder mails. The three
' folder handlers take the inspector's current item, reduce a MailItem to its first recipient
' address (or pass the whole mail for orders), call the matching DoOpenFolder method and then
' release the COM reference. The two mail-job handlers save the mail as a .msg file and close the
' inspector without saving. One launches DRARODORMailJob.exe and waits for it; the other stores a
' template after a Yes/No question. The reminder handlers resolve a ribbon context to a single
' MailItem and then recognize, create, postpone or list reminders through the shared
' DRARODORGlob.EmailReminderSettings objects.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Xml
Imports DRARODOR.Common.Core
Imports DRARODOR.Common.Core.DRARODORGlobConst
Imports DRARODOR.Common.Core.Classes.GarnoDor
Imports DRARODOR.UI.DevEx.WindowsFormsElements.DRARODORFunctions
Imports DRARODOR.UI.Globals
Imports DRARODOR.WebCommunication.Communicator
Imports DRARODOR.WebCommunication.Data
Imports VelteRix
Imports VelteRix.DRARODOREmailReminderSettingsHandling
Imports VelteRix.DRARODOREmailReminderLanguageHandler
Imports VelteRix.DRARODOREmailReminderLogging.DRARODOREmailReminderLogger

Imports DevExpress.XtraRichEdit.API.Native
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook


Namespace WelleRex
Partial Public Class COAUserElements
    Implements Microsoft.Office.Core.IRibbonExtensibility

#Region "Declarations"


#End Region

#Region "Ribbon Functions"
    ''' <summary>
    ''' Does nothing unless AddInAllowed is set and the active inspector holds a MailItem. The
    ''' recipient list from COAEmailAddressHelper is reduced to one address, which is passed to
    ''' DoOpenFolderCustomer. oDefaultAddress is handed to GetRecipientAddresses but is not read
    ''' again here.
    ''' </summary>
    Private Sub DoOpenFolderCustomerForSend()
        If (DRARODORGlob.DrarodorApp.AddInAllowed) Then
            Dim oTmpObject As Object = Globals.ThisAddIn.Application.ActiveInspector().CurrentItem
            If (Not (oTmpObject) Is Nothing) Then
                If (TypeOf (oTmpObject) Is Outlook.MailItem) Then
                    Dim oMailItem As Outlook.MailItem = CType(oTmpObject, Outlook.MailItem)

                    Dim oDefaultAddress As Long = 0
                    Dim oEmailAddressHelper As COAEmailAddressHelper = New COAEmailAddressHelper()
                    Dim oEmailAddress As List(Of COAMailAddressData) = oEmailAddressHelper.GetRecipientAddresses(oMailItem, oDefaultAddress)


                    ' Die erste eingetragene E-Mail-Adresse (TO) auslesen
                    Dim oMailAddress As String = ""
                    ' Only the first list entry is used. For recipients a@x and b@y the loop
                    ' stores a@x and leaves. An empty list skips the loop, so oMailAddress stays
                    ' the empty string and the check below catches it.
                    For Each oAEmailAddress As COAMailAddressData In oEmailAddress
                        oMailAddress = oAEmailAddress.Address
                        Exit For
                    Next

                    ' An empty or whitespace-only address shows three resource texts joined by
                    ' line breaks and returns before DoOpenFolderCustomer is called.
                    If String.IsNullOrWhiteSpace(oMailAddress) Then
                        MsgBox(DRARODORGlob.GetResourceString("ui.massage.open_folder.message.noMailAddressRecognized") + vbCrLf +
                               DRARODORGlob.GetResourceString("ui.massage.open_folder.message.noSalutationPossible") + vbCrLf +
                               DRARODORGlob.GetResourceString("ui.massage.open_folder.message.setAddressOrWait"))

                        Exit Sub
                    End If

                    DoOpenFolderCustomer(oMailAddress)

                End If
            End If

            ' Runs for any non-null current item, including items that are not mail. The wrapper
            ' obtained from CurrentItem is released once the folder call has returned.
            If (Not (oTmpObject) Is Nothing) Then
                If System.Runtime.InteropServices.Marshal.IsComObject(oTmpObject) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oTmpObject)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the customer handler. Only the target differs: the first recipient address goes
    ''' to DoOpenFolderSupplier.
    ''' </summary>
    Private Sub DoOpenFolderSupplierForSend()
        If (DRARODORGlob.DrarodorApp.AddInAllowed) Then
            Dim oTmpObject As Object = Globals.ThisAddIn.Application.ActiveInspector().CurrentItem
            If (Not (oTmpObject) Is Nothing) Then
                If (TypeOf (oTmpObject) Is Outlook.MailItem) Then
                    Dim oMailItem As Outlook.MailItem = CType(oTmpObject, Outlook.MailItem)

                    Dim oDefaultAddress As Long = 0
                    Dim oEmailAddressHelper As COAEmailAddressHelper = New COAEmailAddressHelper()
                    Dim oEmailAddress As List(Of COAMailAddressData) = oEmailAddressHelper.GetRecipientAddresses(oMailItem, oDefaultAddress)


                    ' Die erste eingetragene E-Mail-Adresse (TO) auslesen
                    Dim oMailAddress As String = ""
                    ' Takes the first recipient only. An empty list leaves the address empty for
                    ' the check below.
                    For Each oAEmailAddress As COAMailAddressData In oEmailAddress
                        oMailAddress = oAEmailAddress.Address
                        Exit For
                    Next

                    ' A missing address shows the same three-part message as the customer handler
                    ' and ends the method before DoOpenFolderSupplier is called.
                    If String.IsNullOrWhiteSpace(oMailAddress) Then
                        MsgBox(DRARODORGlob.GetResourceString("ui.massage.open_folder.message.noMailAddressRecognized") + vbCrLf +
                               DRARODORGlob.GetResourceString("ui.massage.open_folder.message.noSalutationPossible") + vbCrLf +
                               DRARODORGlob.GetResourceString("ui.massage.open_folder.message.setAddressOrWait"))

                        Exit Sub
                    End If

                    DoOpenFolderSupplier(oMailAddress)

                End If
            End If

            If (Not (oTmpObject) Is Nothing) Then
                If System.Runtime.InteropServices.Marshal.IsComObject(oTmpObject) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oTmpObject)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the customer and supplier handlers, no address is extracted here. The whole MailItem
    ''' goes to DoOpenFolderOrder, so no missing-address message can appear in this method.
    ''' </summary>
    Private Sub DoOpenFolderOrderForSend()
        If (DRARODORGlob.DrarodorApp.AddInAllowed) Then
            Dim oTmpObject As Object = Globals.ThisAddIn.Application.ActiveInspector().CurrentItem
            If (Not (oTmpObject) Is Nothing) Then
                If (TypeOf (oTmpObject) Is Outlook.MailItem) Then
                    Dim oMailItem As Outlook.MailItem = CType(oTmpObject, Outlook.MailItem)

                    DoOpenFolderOrder(oMailItem)

                End If
            End If

            If (Not (oTmpObject) Is Nothing) Then
                If System.Runtime.InteropServices.Marshal.IsComObject(oTmpObject) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oTmpObject)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the open mail as a .msg file in the local temp path and hands it to DRARODORMailJob.exe
    ''' in saveDemo mode.
    ''' </summary>
    Private Sub DoCreateMailJobDemo()

        If (DRARODORGlob.DrarodorApp.AddInAllowed) Then

            Dim oTmpObject As Object = Globals.ThisAddIn.Application.ActiveInspector().CurrentItem
            If (Not (oTmpObject) Is Nothing) Then
                If (TypeOf (oTmpObject) Is Outlook.MailItem) Then
                    Dim oMailItem As Outlook.MailItem = CType(oTmpObject, Outlook.MailItem)
                    ' The file name is fixed, so every run writes to the same MailJobDemo.msg in
                    ' the local temp path.
                    Dim oTmpDatei As String = System.IO.Path.Combine(DRARODORGlob.DrarodorApp.DRARODORLocalTempPath, "MailJobDemo.msg")
                    oMailItem.SaveAs(oTmpDatei)

                    ' The doubled quotes in the literal each become one quote character. A temp
                    ' path C:\T gives the arguments --mode=saveDemo --File="C:\T\MailJobDemo.msg",
                    ' so a path containing spaces stays one argument.
                    Dim oProzess As System.Diagnostics.Process = System.Diagnostics.Process.Start(System.IO.Path.Combine(DRARODORGlob.DrarodorApp.DrarodorLocalPath, "DRARODORMailJob.exe"), "--mode=saveDemo --File=""" & oTmpDatei & """")
                    ' Blocks the calling thread until the external program ends. The inspector is
                    ' closed only after that program has finished with the saved file.
                    oProzess.WaitForExit()
                    oProzess.Dispose()

                    ' olDiscard closes the inspector without saving pending changes to the item
                    ' itself; the .msg copy was already written.
                    oMailItem.Close(OlInspectorClose.olDiscard)

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Saves the open mail, after the user confirms, as the fixed template file
    ''' MailJobTemplateWithSignature.msg, then closes the inspector without saving changes.
    ''' </summary>
    Private Sub DoCreateMailJobTemplate()

        If (DRARODORGlob.DrarodorApp.AddInAllowed) Then

            Dim oTmpObject As Object = Globals.ThisAddIn.Application.ActiveInspector().CurrentItem
            If (Not (oTmpObject) Is Nothing) Then
                If (TypeOf (oTmpObject) Is Outlook.MailItem) Then

                    ' Two question texts separated by a blank line form the message. Any answer
                    ' other than Yes leaves the mail open and unsaved.
                    If (MessageBox.Show(DRARODORGlob.GetResourceString("ui.ribbon.mailJob.questiontext1") + vbCrLf + vbCrLf +
                                        DRARODORGlob.GetResourceString("ui.ribbon.mailJob.questiontext2"), DRARODORGlob.GetResourceString("ui.ribbon.mailJob.caption"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes) Then
                        Dim oMailItem As Outlook.MailItem = CType(oTmpObject, Outlook.MailItem)
                        ' Path.Combine joins the local path, the sys_dats folder and the fixed
                        ' file name, so each confirmed run targets the same template file.
                        Dim oTmpDatei As String = System.IO.Path.Combine(DRARODORGlob.DrarodorApp.DrarodorLocalPath, "sys_dats", "MailJobTemplateWithSignature.msg")
                        oMailItem.SaveAs(oTmpDatei)

                        ' The information box is shown after SaveAs has returned, and the
                        ' inspector is closed only once the user dismisses it.
                        MessageBox.Show(DRARODORGlob.GetResourceString("ui.ribbon.mailJob.infotext"), DRARODORGlob.GetResourceString("ui.ribbon.mailJob.caption"), MessageBoxButtons.OK, MessageBoxIcon.Information)

                        oMailItem.Close(OlInspectorClose.olDiscard)
                    End If


                End If
            End If


        End If

    End Sub


#End Region

#Region "Email Reminder"
    ''' <summary>
    ''' Ribbon check that returns True only when the context resolves to exactly one MailItem with a
    ''' reminder attachment. Selection covers the message list, Explorer covers right-click, and
    ''' Inspector covers an open mail. Any other context type returns False.
    ''' </summary>
    Private Function RibbonCheckIsReminderEmail(ByVal control As IRibbonControl) As Boolean
        If TypeOf control.Context Is Outlook.Selection Then ' Nachrichtenliste
            Dim objSel As Outlook.Selection = CType(control.Context, Outlook.Selection)

            ' Zero or several selected items return False without looking at any item.
            If objSel.Count <> 1 Then
                Return False
            End If

            ' Outlook collections start at index 1, so objSel(1) is the single selected item.
            Dim oTmpMessage As Object = objSel(1)
            If TypeOf oTmpMessage Is Outlook.MailItem Then
                Return CheckForReminderEmail(CType(oTmpMessage, Outlook.MailItem))
            End If
        ElseIf TypeOf control.Context Is Outlook.Explorer Then ' Maus rechts click
            ' The explorer's current selection is checked by the same one-item rule as the
            ' Selection context above.
            Dim objSel As Outlook.Selection = CType(control.Context, Outlook.Explorer).Selection

            If objSel.Count <> 1 Then
                Return False
            End If

            Dim oTmpMessage As Object = objSel(1)
            If TypeOf oTmpMessage Is Outlook.MailItem Then
                Return CheckForReminderEmail(CType(oTmpMessage, Outlook.MailItem))
            End If
        ElseIf TypeOf control.Context Is Outlook.Inspector Then

            ' An open inspector supplies its item directly, so no count check is needed.
            Dim oTmpMessage As Object = CType(control.Context, Outlook.Inspector).CurrentItem

            If oTmpMessage IsNot Nothing Then
                If TypeOf oTmpMessage Is Outlook.MailItem Then
                    Return CheckForReminderEmail(CType(oTmpMessage, Outlook.MailItem))
                End If
            Else
                ' A null inspector item shows an information message and then falls through to
                ' return False.
                MsgBox(DRARODORGlob.GetResourceString("ui.message.noEmailSelected"), MsgBoxStyle.Information)
            End If
        End If

        ' Reached for non-mail items, for unknown context types and after the null-item message.
        Return False
    End Function

    ''' <summary>
    ''' Scans the mail's attachments and returns True at the first file name matching the reminder
    ''' pattern. A null mail or no match returns False, and so does any exception, after being
    ''' logged.
    ''' </summary>
    Private Function CheckForReminderEmail(mi As Outlook.MailItem) As Boolean
        Try
            If mi IsNot Nothing Then
                For Each oCurrentAttachment As Outlook.Attachment In mi.Attachments

                    ' VB Like treats each # as exactly one digit, so this needs 8 digits, an
                    ' underscore and 9 digits, followed by anything and then ".xml". For example
                    ' "DRARODOREmailReminder_12345678_123456789_a.xml" matches, but a block of 7
                    ' digits does not.
                    If oCurrentAttachment.FileName Like "DRARODOREmailReminder_########_#########*.xml" Then
                        Return True
                    End If
                Next
            End If
        Catch ex As System.Exception
            ' Walks the InnerException chain and logs every message under id 138. The log text
            ' names CheckForEmailProperty rather than this method's name.
            Dim oEx As System.Exception = ex
            Do Until oEx Is Nothing
                DRARODORGlob.WriteLog("COAUserElements.CheckForEmailProperty: Fehler: " + oEx.Message, 138)
                oEx = oEx.InnerException
            Loop
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Reads all reminders and opens the overview form in OverviewAndChange mode.
    ''' EmailReminderSuppress is set for the duration of the call. Since the catch block does not
    ''' rethrow, the flag is reset at the end on both the success path and the error path.
    ''' </summary>
    Private Sub OpenEmailReminderOverview()
        DRARODORGlob.EmailReminderSettings.EmailReminderSuppress = True
        Try
            ' Lese alle Reminder
            DRARODORGlob.WriteLog("COAUserElements.OpenEmailReminderOverview Lese Reminder", 1074)
            ' The result is a tuple: Item1 is the success flag, Item2 the error text and Item3 the
            ' reminder collection.
            Dim oReadReminderResult = DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling.ReadAllEmailReminders()

            DRARODORGlob.WriteLog("COAUserElements.OpenEmailReminderOverview Reminder gelesen", 1074)
            If oReadReminderResult.Item1 Then
                DRARODORGlob.WriteLog("COAUserElements.OpenEmailReminderOverview Reminder gelesen OK", 1074)
                ' A Nothing or empty collection shows the no-reminders message and opens no form.
                If oReadReminderResult.Item3 IsNot Nothing AndAlso oReadReminderResult.Item3.Count > 0 Then
                    DRARODORGlob.WriteLog("COAUserElements.OpenEmailReminderOverview Reminder vorhanden", 1074)
                    ' Any previous overview form is disposed first, so the field holds at most one
                    ' form created here.
                    If m_frmEmailReminderOverview IsNot Nothing Then
                        m_frmEmailReminderOverview.Dispose()
                    End If

                    ' The form receives the reminder list, the shared settings, language and
                    ' logger objects, the account addresses and the last recipient addresses.
                    m_frmEmailReminderOverview = New FrmEmailReminderOverview(FrmEmailReminderOverviewShowType.OverviewAndChange,
                                                                              oReadReminderResult.Item3,
                                                                              DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling,
                                                                              DRARODORGlob.EmailReminderSettings.EmailReminderLanguageHandler,
                                                                              DRARODORGlob.EmailReminderSettings.EmailReminderLogger,
                                                                              DRARODORGlob.GetAccountAddresses(),
                                                                              DRARODORGlob.EmailReminderSettings.EmailReminderLastRecipientAddresses)
                    ' Show is non-modal and returns at once. The suppress flag is therefore reset
                    ' while the overview may still be open.
                    m_frmEmailReminderOverview.Show()
                    DRARODORGlob.WriteLog("COAUserElements.OpenEmailReminderOverview Auswahlmaske geschlossen", 1074)
                Else
                    DRARODORGlob.WriteLog("COAUserElements.OpenEmailReminderOverview Reminder nicht vorhanden", 1074)
                    MsgBox("Es sind keine DRARODOR E-Mail Reminder vorhanden", MsgBoxStyle.Information, "DRARODOR E-Mail Reminder")
                End If
            Else
                DRARODORGlob.WriteLog("COAUserElements.OpenEmailReminderOverview Reminder gelesen Fehler", 1074)
                ' Item2 carries the error text from ReadAllEmailReminders and is shown as a
                ' critical message.
                MsgBox(oReadReminderResult.Item2, MsgBoxStyle.Critical, "DRARODOR E-Mail Reminder")
            End If

        Catch ex As System.Exception
            Dim oEx As System.Exception = ex
            Do Until oEx Is Nothing
                DRARODORGlob.WriteLog("COAUserElements.OpenEmailReminderOverview Fehler: " & oEx.Message, 1078)
                oEx = oEx.InnerException
            Loop

            ' Only the outer exception's message is shown; inner messages appear only in the log.
            MsgBox("COAUserElements.OpenEmailReminderOverview Fehler: " & ex.Message, MsgBoxStyle.OkOnly, "WelleRex")
        End Try

        DRARODORGlob.WriteLog("COAUserElements.OpenEmailReminderOverview Ende", 1079)

        DRARODORGlob.EmailReminderSettings.EmailReminderSuppress = False
    End Sub

    ''' <summary>
    ''' Passes the mail's attachments and the time span, for example one day, to CreateSetBack. The
    ''' mail is deleted only when that call returns True; on False or on an exception it stays where
    ''' it is and the error is logged.
    ''' </summary>
    Private Sub EmailReminderSetBack(mi As Outlook.MailItem, timeSpanAdd As TimeSpan)
        Try
            If mi IsNot Nothing Then
                If DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling.CreateSetBack(mi.Attachments, timeSpanAdd) Then
                    mi.Delete()
                End If
            End If
        Catch ex As System.Exception
            Dim oEx As System.Exception = ex
            Do Until oEx Is Nothing
                DRARODORGlob.WriteLog("COAUserElements.EmailReminderSetBack: Fehler: " + oEx.Message, 138)
                oEx = oEx.InnerException
            Loop
        End Try
    End Sub
    ''' <summary>
    ''' Resolves an Explorer or Inspector context to one MailItem and passes it to
    ''' StartEmailReminder. A selection count other than 1, or a null inspector item, shows the
    ''' no-email message. A single non-mail item is only logged, and other context types do nothing
    ''' beyond the start and end log lines.
    ''' </summary>
    Private Sub DoEmailReminderFromRibbon(control As IRibbonControl)
        DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon Start", 1050)
        Try
            If TypeOf control.Context Is Outlook.Explorer Then
                DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon Explorer", 1051)
                ' Unlike the check function, a bare Selection context is not handled here, only
                ' Explorer and Inspector.
                Dim objSel As Outlook.Selection = CType(control.Context, Outlook.Explorer).Selection

                If objSel.Count = 1 Then
                    DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon Ein Element", 1052)
                    Dim oTmpElement = objSel(1)
                    If TypeOf oTmpElement Is Outlook.MailItem Then ' E-Mail (Anhänge?)
                        DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon E-Mail", 1053)
                        StartEmailReminder(CType(oTmpElement, Outlook.MailItem))
                        DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon nach StartEmailReminder", 1054)
                    Else
                        DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon keine E-Mail", 1055)
                    End If
                Else
                    DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon nicht genau 1 Element", 1056)
                    MsgBox(DRARODORGlob.GetResourceString("ui.message.noEmailSelected"), MsgBoxStyle.Information)
                End If
            ElseIf TypeOf control.Context Is Outlook.Inspector Then
                DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon Inspector", 1057)
                Dim oTmpElement = CType(control.Context, Outlook.Inspector).CurrentItem

                If oTmpElement IsNot Nothing Then
                    DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon Element vorhanden", 1058)
                    If TypeOf oTmpElement Is Outlook.MailItem Then ' E-Mail (Anhänge?)
                        DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon E-Mail", 1059)
                        StartEmailReminder(CType(oTmpElement, Outlook.MailItem))
                        DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon nach StartEmailReminder", 1060)
                    Else
                        DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon keine E-Mail", 1061)
                    End If
                Else
                    DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon kein Element", 1062)
                    MsgBox(DRARODORGlob.GetResourceString("ui.message.noEmailSelected"), MsgBoxStyle.Information)
                End If
            End If

        Catch ex As System.Exception
            Dim oEx As System.Exception = ex
            Do Until oEx Is Nothing
                DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon Fehler: " + oEx.Message, 1063)
                oEx = oEx.InnerException
            Loop

            ' Errors from StartEmailReminder that escape its own handler also end up here,
            ' combined with a resource text.
            MsgBox(DRARODORGlob.GetResourceString("ui.userElements.emailReminder.errorDoEmailReminderFromRibbon") & ": " & ex.Message, MsgBoxStyle.OkOnly, "WelleRex")
        End Try
        DRARODORGlob.WriteLog("COAUserElements.DoEmailReminderFromRibbon Ende", 1064)
    End Sub
    ''' <summary>
    ''' Mirrors DoEmailReminderFromRibbon but passes the mail to AddToEmailReminder. It reuses the
    ''' same log ids 1050 to 1064, so the two handlers are told apart in the log only by the method
    ''' name in the text.
    ''' </summary>
    Private Sub AddToEmailReminderFromRibbon(control As IRibbonControl)
        DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon Start", 1050)
        Try
            If TypeOf control.Context Is Outlook.Explorer Then
                DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon Explorer", 1051)
                Dim objSel As Outlook.Selection = CType(control.Context, Outlook.Explorer).Selection

                If objSel.Count = 1 Then
                    DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon Ein Element", 1052)
                    Dim oTmpElement = objSel(1)
                    If TypeOf oTmpElement Is Outlook.MailItem Then ' E-Mail
                        DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon E-Mail", 1053)
                        AddToEmailReminder(CType(oTmpElement, Outlook.MailItem))
                        DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon nach AddToEmailReminder", 1054)
                    Else
                        DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon keine E-Mail", 1055)
                    End If
                Else
                    DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon nicht genau 1 Element", 1056)
                    MsgBox(DRARODORGlob.GetResourceString("ui.message.noEmailSelected"), MsgBoxStyle.Information)
                End If
            ElseIf TypeOf control.Context Is Outlook.Inspector Then
                DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon Inspector", 1057)
                Dim oTmpElement = CType(control.Context, Outlook.Inspector).CurrentItem

                If oTmpElement IsNot Nothing Then
                    DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon Element vorhanden", 1058)
                    If TypeOf oTmpElement Is Outlook.MailItem Then ' E-Mail 
                        DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon E-Mail", 1059)
                        AddToEmailReminder(CType(oTmpElement, Outlook.MailItem))
                        DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon nach AddToEmailReminder", 1060)
                    Else
                        DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon keine E-Mail", 1061)
                    End If
                Else
                    DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon kein Element", 1062)
                    MsgBox(DRARODORGlob.GetResourceString("ui.message.noEmailSelected"), MsgBoxStyle.Information)
                End If
            End If

        Catch ex As System.Exception
            Dim oEx As System.Exception = ex
            Do Until oEx Is Nothing
                DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon Fehler: " + oEx.Message, 1063)
                oEx = oEx.InnerException
            Loop

            ' Exceptions are caught and shown here, so a ribbon click never propagates them
            ' further.
            MsgBox(DRARODORGlob.GetResourceString("ui.userElements.emailReminder.errorAddToEmailReminderFromRibbon") & ": " & ex.Message, MsgBoxStyle.OkOnly, "WelleRex")
        End Try
        DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminderFromRibbon Ende", 1064)
    End Sub
    ''' <summary>
    ''' Gets the export path with GetReminderPath(True), then shows the reminder settings form
    ''' modally for the given mail, prefilled with account addresses, last recipients and the mail's
    ''' default address. When the form returns a ResultValue, the recipients are remembered and a
    ''' new reminder is created from the mail and that value.
    ''' </summary>
    Private Sub StartEmailReminder(mi As Outlook.MailItem)

        DRARODORGlob.WriteLog("COAUserElements.StartEmailReminder Start", 1070)

        Try

            Dim oExportPfad = DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling.GetReminderPath(True)
            DRARODORGlob.WriteLog("COAUserElements.StartEmailReminder Export Pfad: " & oExportPfad, 1071)

            ' Using disposes the form after the result has been read, on the normal path and when
            ' an exception leaves the block.
            Using frm As New FrmEmailReminderSettings(DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling,
                                                    DRARODORGlob.EmailReminderSettings.EmailReminderLogger,
                                                    DRARODORGlob.EmailReminderSettings.EmailReminderLanguageHandler,
                                                    oExportPfad, mi,
                                                    DRARODORGlob.GetAccountAddresses(),
                                                    DRARODORGlob.EmailReminderSettings.EmailReminderLastRecipientAddresses,
                                                    COAEmailAddressHelper.GetDefaultAddress(mi))
            DRARODORGlob.WriteLog("COAUserElements.StartEmailReminder Maske initialisiert", 1074)

            ' ShowDialog blocks until the form closes, so ResultValue is final when read below.
            frm.ShowDialog()

            DRARODORGlob.WriteLog("COAUserElements.StartEmailReminder aus Maske zurück", 1075)

            ' A Nothing ResultValue stores nothing and creates no reminder.
            If frm.ResultValue IsNot Nothing Then
                DRARODORGlob.WriteLog("COAUserElements.StartEmailReminder Daten vorhanden", 1076)
                ' The last recipient addresses are saved before CreateNewEmailReminder runs, so
                ' they are kept even if creating the reminder throws.
                DRARODORGlob.SetReminderLastRecipientAddresses(frm.ResultValue.RecipientEmailAddress)
                DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling.CreateNewEmailReminder(mi, frm.ResultValue)
                DRARODORGlob.WriteLog("COAUserElements.StartEmailReminder Daten exportiert", 1077)
            End If
            End Using

        Catch ex As System.Exception
            Dim oEx As System.Exception = ex
            Do Until oEx Is Nothing
                DRARODORGlob.WriteLog("COAUserElements.StartEmailReminder Fehler: " + oEx.Message, 1078)
                oEx = oEx.InnerException
            Loop

            ' The resource text plus the outer message is shown; the full inner chain is only in
            ' the log under id 1078.
            MsgBox(DRARODORGlob.GetResourceString("ui.userElements.emailReminder.errorStartEmailReminder") & ": " & ex.Message, MsgBoxStyle.OkOnly, "WelleRex")
        End Try

        DRARODORGlob.WriteLog("COAUserElements.StartEmailReminder Ende", 1079)


    End Sub
#End Region

End Class

End Namespace
