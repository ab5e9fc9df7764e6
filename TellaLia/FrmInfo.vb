''' <summary>
''' Shows an information dialog whose grid lists the application version, the last write time of the
''' assembly's DLL in the application folder, the instance name and three DRARODOR paths as
''' label/value rows. Once DRARODOR reports a completed installation, the labels and the form texts
''' come from resource strings; otherwise fixed German labels are used in the same row order. OK
''' only hides the form, so the instance and its filled grid are kept.
''' </summary>
Public Class FrmInfo
    Private Sub CmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        ' Hide the form:
        Me.Hide()
    End Sub

    Private Sub FrmInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If DRARODOR.InstallationComplete Then
            ' Set the texts:
            Me.Text = DRARODOR.GetResourceString("ui.frmInfo.header")
            Me.CmdOk.Text = DRARODOR.GetResourceString("ui.action.ok")

            ' Set the data:
            DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.version"), My.Application.Info.Version.ToString)
            ' The date shown is the last write time of AppPath\AssemblyName.dll on disk, not a
            ' value taken from the assembly itself.
            DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.date"), System.IO.File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString)
            DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.instance"), DRARODOR.InstanceName)
            DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.appPath"), DRARODOR.AppPath)
            DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.drarodorPath"), DRARODOR.LocalPath)
            DgInfo.Rows.Add(DRARODOR.GetResourceString("ui.frmInfo.detail.configurationPath"), DRARODOR.AppDataPath)
        Else
            ' Set the data:
            DgInfo.Rows.Add("Version", My.Application.Info.Version.ToString)
            ' Without a completed installation no resource lookups are made, and the form title
            ' and OK caption keep their designer texts.
            DgInfo.Rows.Add("Datum", System.IO.File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString)
            DgInfo.Rows.Add("Instanz", DRARODOR.InstanceName)
            DgInfo.Rows.Add("Anwendungs-Pfad", DRARODOR.AppPath)
            DgInfo.Rows.Add("DRARODOR-Pfad", DRARODOR.LocalPath)
            DgInfo.Rows.Add("Konfigurations-Pfad", DRARODOR.AppDataPath)
        End If
    End Sub
End Class
