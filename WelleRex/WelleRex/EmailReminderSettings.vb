' Holds the email reminder options: the last recipient addresses, on/off flags, three helper
' objects, and the timing of the automatic overview display.
Namespace WelleRex
    Public Class EmailReminderSettings

        Public Property EmailReminderLastRecipientAddresses As List(Of String) = New List(Of String)
        Public Property EmailReminderSuppress As Boolean = False
        Public Property EmailReminderIsActive As Boolean = False
        Public Property EmailReminderLogger As VelteRix.LoggingHelper
        Public Property EmailReminderLanguageHandler As VelteRix.LanguageHelper
        Public Property EmailReminderSettingsHandling As VelteRix.EmailReminderSettingsHandling
        Public Property EmailReminderOverviewAutoShow As Boolean = True
        Public Property EmailReminderOverviewAutoShowInterval As Integer = 4
        ''' <summary>
        ''' Initializers run in order, so both times use the default interval of 4. If it is 10:00
        ''' now, the last show is 06:00 and the next is 10:00, which makes the overview due at once.
        ''' </summary>
        Public Property EmailReminderOverviewLastShowDateTime As DateTime = DateTime.Now.AddHours(EmailReminderOverviewAutoShowInterval * -1)
        Public Property EmailReminderOverviewNextShowDateTime As DateTime = EmailReminderOverviewLastShowDateTime.AddHours(EmailReminderOverviewAutoShowInterval)

    End Class

End Namespace
