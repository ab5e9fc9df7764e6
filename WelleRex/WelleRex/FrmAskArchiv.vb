' Shows a yes/no/cancel question about archiving, worded for single or multiple sending, and hands
' the choice back through ResultValue. Each button stores a code and hides the form instead of
' closing it, so the caller can read ResultValue after the dialog returns. The codes are 1 for
' yes, -1 for no, -3 for cancel and -2 when "never" is ticked. ResultValue stays 0 if the form is
' closed another way. CenterX and CenterY must be set before Load to take effect.
Imports DRARODORGlobalsHelper

Namespace WelleRex
Public Class FrmAskArchiv

    Private m_ResultValue As Long
    Private m_CenterX As Long
    Private m_CenterY As Long

    Public WriteOnly Property CenterX As Long
        Set(value As Long)
            m_CenterX = value
        End Set
    End Property

    Public WriteOnly Property CenterY As Long
        Set(value As Long)
            m_CenterY = value
        End Set
    End Property

    Public ReadOnly Property ResultValue As Long
        Get
            Return m_ResultValue
        End Get
    End Property

    Public Sub New()
        m_ResultValue = 0
        m_CenterX = 0
        m_CenterY = 0

        InitializeComponent()

    End Sub

    Private Sub PbYes_Click(sender As Object, e As EventArgs) Handles PbYes.Click
        ' A ticked "never" box overrides Yes: archiving from Outlook is switched off, the setting
        ' is saved and the result is -2, the same as No with the box ticked.
        If ChBNeverArchiv.Checked Then
            DRARODORGlob.AddInData.ArchivFromOutlook = False
            DRARODORGlob.CreateConfigFile()
            m_ResultValue = -2
        Else
            m_ResultValue = 1
        End If
        Hide()
    End Sub

    Private Sub PbNo_Click(sender As Object, e As EventArgs) Handles PbNo.Click
        If ChBNeverArchiv.Checked Then
            DRARODORGlob.AddInData.ArchivFromOutlook = False
            DRARODORGlob.CreateConfigFile()
            m_ResultValue = -2
        Else
            m_ResultValue = -1
        End If
        Hide()
    End Sub

    Private Sub FrmAskArchiv_Load(sender As Object, e As EventArgs) Handles Me.Load
        BackColor = Color.White

        Me.Text = DRARODORGlob.GetResourceString("ui.msg.header")

        If DRARODORGlob.ArchivHandlingData.MultiSendOn Then
            LblAskArchiv.Text = String.Format(DRARODORGlob.GetResourceString("ui.frmAskArchiv.askMultiReplace"), DRARODORGlob.AddInData.ShowName)
        Else
            LblAskArchiv.Text = String.Format(DRARODORGlob.GetResourceString("ui.frmAskArchiv.askReplace"), DRARODORGlob.AddInData.ShowName)
        End If
        ChBNeverArchiv.Checked = False
        ChBNeverArchiv.Text = DRARODORGlob.GetResourceString("ui.frmAskArchiv.never")

        PbYes.Text = DRARODORGlob.GetResourceString("ui.frmAskArchiv.yes")
        PbNo.Text = DRARODORGlob.GetResourceString("ui.frmAskArchiv.no")
        PbCancel.Text = DRARODORGlob.GetResourceString("ui.action.cancel")


        ' Centering happens only when both coordinates are non-zero. For example, center (800,600)
        ' with a 400x200 form gives Left 600 and Top 500. If that rectangle sticks out of the
        ' working area of the screen holding the point, the form is centered on that working area
        ' instead.
        If m_CenterX <> 0 And m_CenterY <> 0 Then
            Left = CInt(m_CenterX - Width / 2)
            Top = CInt(m_CenterY - Height / 2)
            Dim area As Rectangle = Screen.GetWorkingArea(New Point(CInt(m_CenterX), CInt(m_CenterY)))
            If Left < area.Left Or Left + Width > area.Right Or
                Top < area.Top Or Top + Height > area.Bottom Then
                Left = CInt(area.Left + (area.Right - area.Left) / 2 - Width / 2)
                Top = CInt(area.Top + (area.Bottom - area.Top) / 2 - Height / 2)
            End If
        End If


    End Sub

    Private Sub PbCancel_Click(sender As Object, e As EventArgs) Handles PbCancel.Click
        ' -3 keeps Cancel apart from No (-1), so the caller can tell them apart.
        m_ResultValue = -3
        Hide()
    End Sub
End Class
End Namespace
