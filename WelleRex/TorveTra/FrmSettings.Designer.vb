Namespace TorveTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSettings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSettings))
        Me.GbArchive = New System.Windows.Forms.GroupBox()
        Me.CmdArchiveSettings = New System.Windows.Forms.Button()
        Me.LblArchiveInfo = New System.Windows.Forms.Label()
        Me.ChbArchiv = New System.Windows.Forms.CheckBox()
        Me.GbReset = New System.Windows.Forms.GroupBox()
        Me.LblResetInfo = New System.Windows.Forms.Label()
        Me.CmdReset = New System.Windows.Forms.Button()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TsslPath = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TsslVersion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.GbArchive.SuspendLayout()
        Me.GbReset.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GbArchive
        '
        Me.GbArchive.Controls.Add(Me.CmdArchiveSettings)
        Me.GbArchive.Controls.Add(Me.LblArchiveInfo)
        Me.GbArchive.Controls.Add(Me.ChbArchiv)
        Me.GbArchive.Location = New System.Drawing.Point(8, 8)
        Me.GbArchive.Name = "GbArchive"
        Me.GbArchive.Size = New System.Drawing.Size(384, 152)
        Me.GbArchive.TabIndex = 0
        Me.GbArchive.TabStop = False
        Me.GbArchive.Text = "Archivierung"
        '
        'CmdArchiveSettings
        '
        Me.CmdArchiveSettings.Location = New System.Drawing.Point(216, 104)
        Me.CmdArchiveSettings.Name = "CmdArchiveSettings"
        Me.CmdArchiveSettings.Size = New System.Drawing.Size(160, 40)
        Me.CmdArchiveSettings.TabIndex = 4
        Me.CmdArchiveSettings.Text = "Einstellungen Absender E-Mail Adresse"
        Me.CmdArchiveSettings.UseVisualStyleBackColor = True
        '
        'LblArchiveInfo
        '
        Me.LblArchiveInfo.Location = New System.Drawing.Point(8, 24)
        Me.LblArchiveInfo.Name = "LblArchiveInfo"
        Me.LblArchiveInfo.Size = New System.Drawing.Size(368, 72)
        Me.LblArchiveInfo.TabIndex = 1
        Me.LblArchiveInfo.Text = resources.GetString("LblArchiveInfo.Text")
        '
        'ChbArchiv
        '
        Me.ChbArchiv.Location = New System.Drawing.Point(8, 104)
        Me.ChbArchiv.Name = "ChbArchiv"
        Me.ChbArchiv.Size = New System.Drawing.Size(200, 40)
        Me.ChbArchiv.TabIndex = 0
        Me.ChbArchiv.Text = "Einfache E-Mail-Archivierung aktivieren"
        Me.ChbArchiv.UseVisualStyleBackColor = True
        '
        'GbReset
        '
        Me.GbReset.Controls.Add(Me.LblResetInfo)
        Me.GbReset.Controls.Add(Me.CmdReset)
        Me.GbReset.Location = New System.Drawing.Point(8, 168)
        Me.GbReset.Name = "GbReset"
        Me.GbReset.Size = New System.Drawing.Size(384, 120)
        Me.GbReset.TabIndex = 1
        Me.GbReset.TabStop = False
        Me.GbReset.Text = "Einstellungen zurücksetzen"
        '
        'LblResetInfo
        '
        Me.LblResetInfo.Location = New System.Drawing.Point(8, 24)
        Me.LblResetInfo.Name = "LblResetInfo"
        Me.LblResetInfo.Size = New System.Drawing.Size(368, 40)
        Me.LblResetInfo.TabIndex = 1
        Me.LblResetInfo.Text = "Mit dem Zurücksetzen werden alle Einstellungen gelöscht und die Verbindung zum CD" & _
            "H-Verzeichnis wird getrennt. Outlook wird nach dem Zurücksetzen beendet."
        '
        'CmdReset
        '
        Me.CmdReset.Location = New System.Drawing.Point(8, 72)
        Me.CmdReset.Name = "CmdReset"
        Me.CmdReset.Size = New System.Drawing.Size(200, 40)
        Me.CmdReset.TabIndex = 0
        Me.CmdReset.Text = "Einstellungen zurücksetzen und DRARODOR-Verzeichnis trennen"
        Me.CmdReset.UseVisualStyleBackColor = True
        '
        'CmdOk
        '
        Me.CmdOk.Location = New System.Drawing.Point(224, 296)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(80, 24)
        Me.CmdOk.TabIndex = 2
        Me.CmdOk.Text = "Ok"
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'CmdCancel
        '
        Me.CmdCancel.Location = New System.Drawing.Point(312, 296)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(80, 24)
        Me.CmdCancel.TabIndex = 3
        Me.CmdCancel.Text = "Abbrechen"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsslPath, Me.TsslVersion})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 327)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StatusStrip1.Size = New System.Drawing.Size(400, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 8
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TsslPath
        '
        Me.TsslPath.AutoSize = False
        Me.TsslPath.Name = "TsslPath"
        Me.TsslPath.Size = New System.Drawing.Size(145, 17)
        Me.TsslPath.Spring = True
        Me.TsslPath.Text = "ToolStripStatusLabel1"
        Me.TsslPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TsslVersion
        '
        Me.TsslVersion.AutoSize = False
        Me.TsslVersion.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.TsslVersion.Name = "TsslVersion"
        Me.TsslVersion.Size = New System.Drawing.Size(240, 17)
        Me.TsslVersion.Text = "ToolStripStatusLabel1"
        Me.TsslVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FrmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 349)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.CmdOk)
        Me.Controls.Add(Me.GbReset)
        Me.Controls.Add(Me.GbArchive)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSettings"
        Me.ShowInTaskbar = False
        Me.Text = "Newsletter-Versandt"
        Me.GbArchive.ResumeLayout(False)
        Me.GbReset.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GbArchive As System.Windows.Forms.GroupBox
    Friend WithEvents LblArchiveInfo As System.Windows.Forms.Label
    Friend WithEvents ChbArchiv As System.Windows.Forms.CheckBox
    Friend WithEvents GbReset As System.Windows.Forms.GroupBox
    Friend WithEvents LblResetInfo As System.Windows.Forms.Label
    Friend WithEvents CmdReset As System.Windows.Forms.Button
    Friend WithEvents CmdOk As System.Windows.Forms.Button
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents CmdArchiveSettings As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TsslPath As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TsslVersion As System.Windows.Forms.ToolStripStatusLabel
End Class
End Namespace
