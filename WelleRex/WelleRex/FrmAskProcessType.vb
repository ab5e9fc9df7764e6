' Dialog that asks the user to pick one of three process types and reports the choice through
' ResultValue. Loading the form resets the result, fills every caption from resource keys and
' preselects the offer option. Create turns the checked option into a fixed key and closes the
' form. Cancel clears the result and closes. The caller reads ResultValue after the form closes,
' where an empty string means no choice was made.
Imports DRARODORGlobalsHelper

Namespace WelleRex
Public Class FrmAskProcessType

    ''' <summary>
    ''' result value
    ''' </summary>
    Public ResultValue As String = ""

    Private Sub FrmAskProcessType_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Cleared on every load so a reused instance never reports an earlier choice, even when
        ' the window is closed without either button.
        ResultValue = ""

        Me.Text = DRARODORGlob.GetResourceString("ui.frmAskProcessType.header")
        lblInfo.Text = DRARODORGlob.GetResourceString("ui.frmAskProcessType.info")
        gbSelectProcess.Text = DRARODORGlob.GetResourceString("ui.frmAskProcessType.gbSelect.header")
        rbOffer.Text = DRARODORGlob.GetResourceString("ui.frmAskProcessType.rbOffer")
        rbCalendarOffer.Text = DRARODORGlob.GetResourceString("ui.frmAskProcessType.rbCalendarOffer")
        rbInquiry.Text = DRARODORGlob.GetResourceString("ui.frmAskProcessType.rbInquiry")
        buCreate.Text = DRARODORGlob.GetResourceString("ui.action.create")
        buCancel.Text = DRARODORGlob.GetResourceString("ui.action.cancel")

        rbOffer.Checked = True
        rbCalendarOffer.Checked = False
        rbInquiry.Checked = False

    End Sub

    ''' <summary>
    ''' Maps the checked option to "offer", "calendar_offer" or "inquiry", and closes the form only
    ''' when a key was set.
    ''' </summary>
    Private Sub buCreate_Click(sender As Object, e As EventArgs) Handles buCreate.Click
        If rbOffer.Checked Then
            ResultValue = "offer"
            Me.Close()
        ElseIf rbCalendarOffer.Checked Then
            ResultValue = "calendar_offer"
            Me.Close()
        ElseIf rbInquiry.Checked Then
            ResultValue = "inquiry"
            Me.Close()
        Else
            ResultValue = ""
            MsgBox("Bitte Vorgang auswählen.", MsgBoxStyle.Information, "WelleRex")
        End If
    End Sub

    Private Sub buCancel_Click(sender As Object, e As EventArgs) Handles buCancel.Click
        ' The empty string is what tells the caller the dialog was cancelled.
        ResultValue = ""
        Me.Close()
    End Sub
End Class
End Namespace
