' Shows a newsletter notice built from resource strings and records the user's answer for the
' caller. Load resets the outcome to 0 and fills the labels. The OK and Cancel handlers set 1 or
' -1 before closing. The caller reads ReturnValue after the form closes. A status strip shows the
' local path and the version with the DLL's timestamp.
Imports DRARODORGlobalsHelper

Namespace WelleRex
Public Class FrmNewsletterInfo
    ''' <summary>
    ''' contains the outcome after showing the message
    ''' </summary>
    Private m_ReturnValue As Long
    ''' <summary>
    ''' Read-only, so only the form's own handlers can set the outcome.
    ''' </summary>
    Public ReadOnly Property ReturnValue() As Long
        Get
            Return m_ReturnValue
        End Get
    End Property

    ''' <summary>
    ''' confirms and closes form
    ''' </summary>
    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        ' Set before Close so the value is in place when the caller resumes.
        m_ReturnValue = 1
        Me.Close()
    End Sub

    ''' <summary>
    ''' initializes all ui elements
    ''' </summary>
    Private Sub FrmNewsletterInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim msg As String

        ' Reset on every load, so a stale 1 or -1 from an earlier showing is not reported when the
        ' user closes the window without a button.
        m_ReturnValue = 0

        Me.Text = DRARODORGlob.GetResourceString("ui.message.newsletter.info.header")
        ' Keys are joined in a fixed order, not numeric order: 01, then 02–04 and 15–18, then
        ' 05–08, then 30–33. An empty line separates each group. Every key ends with a newline, so
        ' the text has a trailing line break.
        msg = DRARODORGlob.GetResourceString("ui.message.newsletter.info.01") & vbNewLine
        msg = msg & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.02") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.03") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.04") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.15") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.16") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.17") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.18") & vbNewLine
        msg = msg & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.05") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.06") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.07") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.08") & vbNewLine
        msg = msg & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.30") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.31") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.32") & vbNewLine
        msg = msg & DRARODORGlob.GetResourceString("ui.message.newsletter.info.33") & vbNewLine
        Me.LblInfo.Text = msg
        Me.CmdOk.Text = DRARODORGlob.GetResourceString("ui.action.ok")
        Me.CmdCancel.Text = DRARODORGlob.GetResourceString("ui.action.cancel")

        Me.TsslPath.Text = DRARODORGlob.DrarodorApp.DrarodorLocalPath
        Me.TsslVersion.Text = DRARODORGlob.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString & " (" & System.IO.File.GetLastWriteTime(DRARODORGlob.AddInData.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString & ")"
    End Sub

    ''' <summary>
    ''' cancels and closes form
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        ' -1 tells the caller the user declined, as distinct from the 0 set on load.
        m_ReturnValue = -1
        Me.Close()
    End Sub

End Class
End Namespace
