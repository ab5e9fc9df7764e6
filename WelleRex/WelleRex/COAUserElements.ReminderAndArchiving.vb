' Lets the user attach an Outlook mail to an email reminder picked in a selection dialog, and
' archive a list of emails. AddToEmailReminder reads all reminders through the shared settings
' handler and shows the overview form in selection mode only when at least one reminder exists. It
' then passes the chosen reminder and the mail to that same handler. Read failures and exceptions
' end in message boxes. The form lives in the field m_frmEmailReminderOverview, which is replaced
' on each call. DoArchivExistingEmails checks feature availability and the archive tool before
' handing the list to a new archiver.
#Region "Imports"

Imports DRARODOR.UI.Controls.Globals
Imports VelteRix
Imports DevExpress.Mail.Html.Internal
Imports DevExpress.Utils.There
Imports Microsoft.Office.Interop

Imports System.Security.Permissions
Imports Microsoft.VisualBasic.CompilerServices

#End Region

Namespace WelleRex
Partial Public Class COAUserElements

#Region "Private Members"


#End Region

#Region "Handler"

	''' <summary>
	''' Hinzufügen einer Email zu einem E-Mail Reminder
	''' </summary>
	''' <remarks>Sub aus WelleRex.ThisAddIn</remarks>
	Private Sub AddToEmailReminder(ByVal mailItemSet As Microsoft.Office.Interop.Outlook.MailItem)

		DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder Start")

		' A Nothing mail item skips all work, including the closing "Ende" log entry.
		If (mailItemSet IsNot Nothing) Then
			Try

				DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder Lese Reminder")
				' The tuple's success flag decides the branch; on failure its message is shown to
				' the user unchanged.
				Dim result As (success As Boolean, message As String, emailReminders As IEnumerable(Of VelteRix.EmailReminder)) = DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling.ReadAllEmailReminders()
				DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder Reminder gelesen")

				If (result.success = True) Then

					DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder Reminder gelesen OK")

					' A Nothing or empty list shows an informational box instead of the dialog,
					' since there is nothing to select.
					If (result.emailReminders IsNot Nothing AndAlso result.emailReminders.Count > 0) Then

						DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder Reminder vorhanden")

						Dim aktualEmail As COAActualEmail = DRARODORGlob.Outlook_GetActualEmailFromHandling(False)

						'Auswahlmaske anzeigen
						If (m_frmEmailReminderOverview IsNot Nothing) Then
							' The previous form is disposed before a new one takes its place in
							' the field, so only one instance is held.
							m_frmEmailReminderOverview.Dispose()
						End If

						m_frmEmailReminderOverview = New VelteRix.FrmEmailReminderOverview(VelteRix.FrmEmailReminderOverviewShowType.SelectReminder, result.emailReminders.ToList(), DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling, DRARODORGlob.EmailReminderSettings.EmailReminderLanguageHandler, DRARODORGlob.EmailReminderSettings.EmailReminderLogger, DRARODORGlob.GetAccountAddresses(), DRARODORGlob.EmailReminderSettings.EmailReminderLastRecipientAddresses)
						m_frmEmailReminderOverview.ShowDialog()

						DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder Auswahlmaske geschlossen")

						' Both a positive Result and a selected reminder are needed; otherwise the
						' mail is left unchanged and only logged.
						If (m_frmEmailReminderOverview.Result = True And m_frmEmailReminderOverview.SelectedReminder IsNot Nothing) Then

							DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder Reminder ausgewählt")

							DRARODORGlob.EmailReminderSettings.EmailReminderSettingsHandling.AddEmailToReminder(m_frmEmailReminderOverview.SelectedReminder, mailItemSet)

						Else

							DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder kein Reminder ausgewählt")

						End If

					Else

						DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder Reminder nicht vorhanden")

						MsgBox(DRARODORGlob.GetResourceString("ui.userElements.emailReminder.noEmailReminders"), MsgBoxStyle.Information, "DRARODOR E-Mail Reminder")

					End If

				Else

					DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder Reminder gelesen Fehler")

					MsgBox(result.message, MsgBoxStyle.Critical, "DRARODOR E-Mail Reminder")

				End If


			Catch ex As Exception

				'Fehlermeldung
				Dim exInner As Exception = ex
				' Walks the InnerException chain so every nested message is logged, while the box
				' shows only the outer message.
				While (exInner IsNot Nothing)

					DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder Fehler: " & exInner.Message)

					exInner = exInner.InnerException
				End While

				MsgBox(DRARODORGlob.GetResourceString("ui.userElements.emailReminder.errorAddToEmailReminder") & ": " & ex.Message, MsgBoxStyle.OkOnly, "WelleRex")

			End Try

			DRARODORGlob.WriteLog("COAUserElements.AddToEmailReminder Ende")

		End If

	End Sub

	Private Async Sub DoArchivExistingEmails(OutlookApp As Outlook.Application, mailItems As List(Of COAEmailDataForArchiving))

		' When the archive function is unavailable the method returns silently; only a missing
		' tool shows a message.
		If DRARODORGlob.CheckFunctionAvailible(COAAction.COA_FT_Archive, False) Then
			If DRARODORGlob.CheckArchiveToolExists Then

				Dim eMailArchiver As COAMailArchiver = New COAMailArchiver

				' Example: three mails select meatNormal and one mail selects meatNone; the empty
				' string and two False flags are fixed arguments.
				eMailArchiver.DoArchiveFromList(OutlookApp, mailItems, COAArchiveOption.aoNormal, "", False, False, IIf(mailItems.Count > 1, COAMultiEmailArchivingType.meatNormal, COAMultiEmailArchivingType.meatNone))

			Else
				MsgBox(DRARODORGlob.GetResourceString("ui.archive.errorMissingTool"), MsgBoxStyle.Critical, "WelleRex")
			End If
		End If

	End Sub

#End Region

End Class
End Namespace
