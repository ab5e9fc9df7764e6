' Shows an information dialog whose grid lists the add-in's version, the DLL build time, the
' instance name and three paths. The grid is filled once, when the form loads. If installation is
' flagged complete, the labels and window texts come from resource strings. Otherwise fixed German
' labels are used and the window texts are left as designed. OK only hides the form.
Imports DRARODORGlobalsHelper

Namespace WelleRex
Public Class FrmInfo

    ''' <summary>
    ''' beendet das Formular bei Click auf OK
    ''' </summary>
    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        ' Hiding keeps the instance alive. Load runs only on the first show, so showing the form
        ' again does not add the rows a second time.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' setzt die Formular-Inhalte
    ''' </summary>
    Private Sub FrmInfo_Load(ByVal sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = Color.White
        ' Both branches add the same six rows in the same order. Only the source of the labels
        ' differs.
        If DRARODORGlob.DrarodorApp.InstallationComplete Then
            Me.Text = DRARODORGlob.GetResourceString("ui.frmInfo.header")
            Me.CmdOk.Text = DRARODORGlob.GetResourceString("ui.action.ok")
            Me.DgInfo.Rows.Add(DRARODORGlob.GetResourceString("ui.frmInfo.detail.version"), My.Application.Info.Version.ToString)
            ' The date is the last write time of the DLL named after the assembly inside AppPath.
            ' For example, AppPath "C:\A" with assembly "X" reads "C:\A\X.dll".
            Me.DgInfo.Rows.Add(DRARODORGlob.GetResourceString("ui.frmInfo.detail.date"), System.IO.File.GetLastWriteTime(DRARODORGlob.AddInData.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString)
            Me.DgInfo.Rows.Add(DRARODORGlob.GetResourceString("ui.frmInfo.detail.instance"), DRARODORGlob.AddInData.InstanceName)
            Me.DgInfo.Rows.Add(DRARODORGlob.GetResourceString("ui.frmInfo.detail.appPath"), DRARODORGlob.AddInData.AppPath)
            Me.DgInfo.Rows.Add(DRARODORGlob.GetResourceString("ui.frmInfo.detail.drarodorPath"), DRARODORGlob.DrarodorApp.DrarodorLocalPath)
            Me.DgInfo.Rows.Add(DRARODORGlob.GetResourceString("ui.frmInfo.detail.configurationPath"), DRARODORGlob.AddInData.AppDataPath)
        Else
            ' Hard-coded labels. The header and button keep their designer text in this branch.
            Me.DgInfo.Rows.Add("Version", My.Application.Info.Version.ToString)
            Me.DgInfo.Rows.Add("Datum", System.IO.File.GetLastWriteTime(DRARODORGlob.AddInData.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString)
            Me.DgInfo.Rows.Add("Instanz", DRARODORGlob.AddInData.InstanceName)
            Me.DgInfo.Rows.Add("Anwendungs-Pfad", DRARODORGlob.AddInData.AppPath)
            Me.DgInfo.Rows.Add("DRARODOR-Pfad", DRARODORGlob.DrarodorApp.DrarodorLocalPath)
            Me.DgInfo.Rows.Add("Konfigurations-Pfad", DRARODORGlob.AddInData.AppDataPath)
        End If
    End Sub
End Class
End Namespace
