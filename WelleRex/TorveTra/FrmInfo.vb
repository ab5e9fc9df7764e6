Imports DRARODORGlobalsHelper

Namespace TorveTra
Public Class FrmInfo

    ''' <summary>
    ''' Hides instead of closing, so the form instance survives and can be shown again. In WinForms,
    ''' Load runs only on the first show, so the rows are not added a second time.
    ''' </summary>
    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        Me.Hide()
    End Sub

    Private Sub FrmInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Both branches add the same six rows in the same order. Only a completed installation
        ' pulls the labels, form title and button text from resource strings. Otherwise fixed
        ' German labels are used, and the title and button keep their designer text.
        If DRARODOR.InstallationComplete = True Then
            Me.Text = DRARODOR.GetResourceString("ui.frmInfo.header")
            Me.CmdOk.Text = DRARODOR.GetResourceString("ui.action.ok")

            Me.DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.version"), My.Application.Info.Version.ToString)
            ' The date shown is the last write time of this assembly's .dll file inside AppPath,
            ' not a build stamp. Renaming or moving the file changes what appears here.
            Me.DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.date"), System.IO.File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString)
            Me.DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.instance"), DRARODOR.InstanceName)
            Me.DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.appPath"), DRARODOR.AppPath)
            Me.DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.drarodorPath"), DRARODOR.LocalPath)
            Me.DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.configurationPath"), DRARODOR.AppDataPath)

        Else
            Me.DgInfo.Rows.Add("Version", My.Application.Info.Version.ToString)
            Me.DgInfo.Rows.Add("Datum", System.IO.File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString)
            Me.DgInfo.Rows.Add("Instanz", DRARODOR.InstanceName)
            Me.DgInfo.Rows.Add("Anwendungs-Pfad", DRARODOR.AppPath)
            Me.DgInfo.Rows.Add("DRARODOR-Pfad", DRARODOR.LocalPath)
            Me.DgInfo.Rows.Add("Konfigurations-Pfad", DRARODOR.AppDataPath)

        End If

    End Sub

End Class
End Namespace
