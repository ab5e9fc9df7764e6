Imports DRARODORGlobalsHelper

Namespace TorveTra
Public Class FrmNewsletterInfo

#Region "Private Variables: ReturnValue"
    ''' <summary>
    ''' Result of the dialog for the caller. It is 1 after OK, -1 after Cancel, and 0 when the form
    ''' is closed any other way, such as the title bar, because Load resets it.
    ''' </summary>
    Private m_ReturnValue As Long
#End Region

#Region "Property: ReturnValue"
    Public ReadOnly Property ReturnValue() As Long
        Get
            Return m_ReturnValue
        End Get
    End Property
#End Region


    ''' <summary>
    ''' The value is set before Close so that a caller reading ReturnValue after the dialog returns
    ''' sees acceptance.
    ''' </summary>
    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        m_ReturnValue = 1
        Me.Close()

    End Sub

    Private Sub FrmNewsletterInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strInfotext As String

        ' Reset on each load so a reused instance does not report an earlier choice.
        m_ReturnValue = 0

        Me.Text = DRARODOR.GetResourceString("ui.message.newsletter.info.header")

        ' The text is assembled from resource keys in a fixed order that differs from numeric
        ' order: 01, a blank line, 02 to 04, 15 to 18, a blank line, 05 to 08, a blank line, then
        ' 30 to 33. Every line gets a trailing NewLine, so the label text ends with a line break.
        ' Reordering these keys changes the paragraph layout.
        strInfotext = DRARODOR.GetResourceString("ui.message.newsletter.info.01") & ControlChars.NewLine
        strInfotext &= ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.02") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.03") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.04") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.15") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.16") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.17") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.18") & ControlChars.NewLine
        strInfotext &= ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.05") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.06") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.07") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.08") & ControlChars.NewLine
        strInfotext &= ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.30") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.31") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.32") & ControlChars.NewLine
        strInfotext &= DRARODOR.GetResourceString("ui.message.newsletter.info.33") & ControlChars.NewLine

        Me.LblInfo.Text = strInfotext
        Me.CmdOk.Text = DRARODOR.GetResourceString("ui.action.ok")
        Me.CmdCancel.Text = DRARODOR.GetResourceString("ui.action.cancel")
        Me.TsslPath.Text = DRARODOR.LocalPath
        Me.TsslVersion.Text = DRARODOR.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString & " (" & System.IO.File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString & ")"

    End Sub

    ''' <summary>
    ''' Cancel reports -1, which lets the caller tell an explicit refusal apart from a plain close
    ''' (0).
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        m_ReturnValue = -1
        Me.Close()
    End Sub
End Class
End Namespace
