Imports System.Reflection

''' <summary>
''' Das Einstellungsformular auf einem vorhandenen Reminder, wie es die Übersicht zum Ändern öffnet.
''' </summary>
Public Class ReminderSettingsFormTests

    <Fact>
    Public Sub ChangeRepeatingReminder_ShowsUnitAndEndDate()
        ' Every two weeks on Monday, ending in a year, so that both the repeat unit and the end
        ' date apply.
        Dim weekly As New EmailReminderRepeatSettingsWeekly With {.RepeatWeeks = 2, .Monday = 1}
        Dim settings As New EmailReminderSettings("ich@firma.de", "ich@firma.de", Date.Now.AddDays(1), New EmailReminderRepeatSettings(Date.Today.AddYears(1), weekly), "")
        ' Der Logger wird erst beim OK gebraucht.
        Using form As New FrmEmailReminderSettings(New EmailReminder("", settings, "", 0), TestData.CreateHandling(TestData.NewServerPath()), Nothing,
                                                   New LanguageHelper(Nothing), New List(Of String) From {"ich@firma.de"}, New List(Of String))
            ' Visible reports True only once the form and its parents are shown, so the form is
            ' shown first.
            form.Show()
            For Each name In {"m_lblRepeatUnit", "m_deRepeatEndDate"}
                ' Private fields are read by name; a misspelt name makes GetField return Nothing
                ' and the cast fails.
                Dim field = GetType(FrmEmailReminderSettings).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
                Assert.True(CType(field.GetValue(form), Control).Visible, name)
            Next
        End Using
    End Sub

End Class
