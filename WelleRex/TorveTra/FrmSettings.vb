' Settings dialog for the add-in. On load it shows the stored archive flag only when installation
' is complete and the archive function is available, hides the archive group otherwise, sets all
' texts from resource strings, and shows the local path and add-in version. OK writes the checkbox
' back and rewrites the config file. Reset asks for confirmation, deletes the config file and
' quits the host application.
Imports System.IO
Imports TorveTra.DRARODORGlobals


Namespace TorveTra
Public Class FrmSettings

    Private Sub FrmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ChbArchiv.Checked = False

        ' The checkbox takes the stored flag only when both conditions hold; otherwise it keeps
        ' the False set just above.
        If DRARODOR.InstallationComplete And DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_Archive, True) Then
            ChbArchiv.Checked = DRARODOR.ArchivFromOutlook
        End If

        If Not DRARODOR.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_Archive, True) Then
            GbArchive.Visible = False
            ' Moves the reset group up into the space the hidden archive group leaves.
            GbReset.Top = 8
        End If

        'Set Language
        Me.Text = DRARODOR.GetResourceString("ui.frmSettings.header")

        GbArchive.Text = DRARODOR.GetResourceString("ui.frmSettings.archive.header")
        LblArchiveInfo.Text = DRARODOR.GetResourceString("ui.frmSettings.archive.info")
        ChbArchiv.Text = DRARODOR.GetResourceString("ui.frmSettings.archive.sendcheck")
        CmdArchiveSettings.Text = DRARODOR.GetResourceString("ui.frmSettings.archive.settings")

        GbReset.Text = DRARODOR.GetResourceString("ui.frmSettings.reset.header")
        LblResetInfo.Text = DRARODOR.GetResourceString("ui.frmSettings.reset.info")
        CmdReset.Text = DRARODOR.GetResourceString("ui.frmSettings.reset.button")

        CmdOk.Text = DRARODOR.GetResourceString("ui.action.ok")
        CmdCancel.Text = DRARODOR.GetResourceString("ui.action.cancel")

        'Show settings path and version in the statusstrip
        TsslPath.Text = DRARODOR.LocalPath
        ' The date in brackets is the last write time of the add-in DLL in AppPath, named after
        ' the assembly.
        TsslVersion.Text = DRARODOR.GetResourceString("ui.ribbon.group.info.label.version") & ": " & My.Application.Info.Version.ToString & " (" & File.GetLastWriteTime(DRARODOR.AppPath & "\" & My.Application.Info.AssemblyName & ".dll").ToString & ")"

    End Sub

    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click

        ' The flag is only assigned when it changed, but the config file is rewritten on every OK.
        If DRARODOR.ArchivFromOutlook <> ChbArchiv.Checked Then
            DRARODOR.ArchivFromOutlook = ChbArchiv.Checked
        End If

        DRARODOR.CreateConfigFile()
        Me.Close()

    End Sub

    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub

    Private Sub CmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdReset.Click
        ' DefaultButton2 makes No the default, so pressing Enter does not reset.
        If MsgBox(DRARODOR.GetResourceString("ui.frmSettings.reset.request"), MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo, DRARODOR.GetResourceString("ui.msg.header")) = MsgBoxResult.Yes Then
            DRARODOR.DeleteConfigFile()
            Globals.ThisAddIn.Application.Quit()
            Me.Close()
        End If
    End Sub

    Private Sub CmdArchiveSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdArchiveSettings.Click
        Dim newFrmArchiveSettings As New FrmArchiveSettings
        newFrmArchiveSettings.ShowDialog()
    End Sub
End Class
End Namespace
