Namespace WelleRex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmArchiveSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmArchiveSettings))
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.GbAddresses = New System.Windows.Forms.GroupBox()
        Me.CmdLoadFromServer = New System.Windows.Forms.Button()
        Me.CmdSaveToServer = New System.Windows.Forms.Button()
        Me.LblInfo = New System.Windows.Forms.Label()
        Me.TbNotAutoAddresses = New System.Windows.Forms.TextBox()
        Me.LblNotAutoAddresses = New System.Windows.Forms.Label()
        Me.TbOwnEmailAddresses = New System.Windows.Forms.TextBox()
        Me.LblOwnEmailAddresses = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TsslPath = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TsslVersion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.GbAddresses.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CmdCancel
        '
        Me.CmdCancel.Location = New System.Drawing.Point(328, 368)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(80, 24)
        Me.CmdCancel.TabIndex = 5
        Me.CmdCancel.Text = "Abbrechen"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'CmdOk
        '
        Me.CmdOk.Location = New System.Drawing.Point(240, 368)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(80, 24)
        Me.CmdOk.TabIndex = 4
        Me.CmdOk.Text = "Ok"
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'GbAddresses
        '
        Me.GbAddresses.Controls.Add(Me.CmdLoadFromServer)
        Me.GbAddresses.Controls.Add(Me.CmdSaveToServer)
        Me.GbAddresses.Controls.Add(Me.LblInfo)
        Me.GbAddresses.Controls.Add(Me.TbNotAutoAddresses)
        Me.GbAddresses.Controls.Add(Me.LblNotAutoAddresses)
        Me.GbAddresses.Controls.Add(Me.TbOwnEmailAddresses)
        Me.GbAddresses.Controls.Add(Me.LblOwnEmailAddresses)
        Me.GbAddresses.Location = New System.Drawing.Point(8, 8)
        Me.GbAddresses.Name = "GbAddresses"
        Me.GbAddresses.Size = New System.Drawing.Size(400, 352)
        Me.GbAddresses.TabIndex = 6
        Me.GbAddresses.TabStop = False
        Me.GbAddresses.Text = "E-Mail-Adressen"
        '
        'CmdLoadFromServer
        '
        Me.CmdLoadFromServer.Location = New System.Drawing.Point(136, 320)
        Me.CmdLoadFromServer.Name = "CmdLoadFromServer"
        Me.CmdLoadFromServer.Size = New System.Drawing.Size(120, 24)
        Me.CmdLoadFromServer.TabIndex = 6
        Me.CmdLoadFromServer.Text = "Vom Server laden"
        Me.CmdLoadFromServer.UseVisualStyleBackColor = True
        '
        'CmdSaveToServer
        '
        Me.CmdSaveToServer.Location = New System.Drawing.Point(8, 320)
        Me.CmdSaveToServer.Name = "CmdSaveToServer"
        Me.CmdSaveToServer.Size = New System.Drawing.Size(120, 24)
        Me.CmdSaveToServer.TabIndex = 5
        Me.CmdSaveToServer.Text = "Auf Server speichern"
        Me.CmdSaveToServer.UseVisualStyleBackColor = True
        '
        'LblInfo
        '
        Me.LblInfo.Location = New System.Drawing.Point(8, 296)
        Me.LblInfo.Name = "LblInfo"
        Me.LblInfo.Size = New System.Drawing.Size(384, 16)
        Me.LblInfo.TabIndex = 4
        Me.LblInfo.Text = "Möglich sind in allen Feldern z. B.: info@firma.example, *@firma.example, *@*.firma.*"
        '
        'TbNotAutoAddresses
        '
        Me.TbNotAutoAddresses.Location = New System.Drawing.Point(8, 184)
        Me.TbNotAutoAddresses.Multiline = True
        Me.TbNotAutoAddresses.Name = "TbNotAutoAddresses"
        Me.TbNotAutoAddresses.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TbNotAutoAddresses.Size = New System.Drawing.Size(384, 104)
        Me.TbNotAutoAddresses.TabIndex = 3
        '
        'LblNotAutoAddresses
        '
        Me.LblNotAutoAddresses.Location = New System.Drawing.Point(8, 168)
        Me.LblNotAutoAddresses.Name = "LblNotAutoAddresses"
        Me.LblNotAutoAddresses.Size = New System.Drawing.Size(384, 16)
        Me.LblNotAutoAddresses.TabIndex = 2
        Me.LblNotAutoAddresses.Text = "Keine automatische Erkennung für folgende E-Mail-Adressen"
        '
        'TbOwnEmailAddresses
        '
        Me.TbOwnEmailAddresses.Location = New System.Drawing.Point(8, 40)
        Me.TbOwnEmailAddresses.Multiline = True
        Me.TbOwnEmailAddresses.Name = "TbOwnEmailAddresses"
        Me.TbOwnEmailAddresses.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TbOwnEmailAddresses.Size = New System.Drawing.Size(384, 104)
        Me.TbOwnEmailAddresses.TabIndex = 1
        '
        'LblOwnEmailAddresses
        '
        Me.LblOwnEmailAddresses.Location = New System.Drawing.Point(8, 24)
        Me.LblOwnEmailAddresses.Name = "LblOwnEmailAddresses"
        Me.LblOwnEmailAddresses.Size = New System.Drawing.Size(384, 16)
        Me.LblOwnEmailAddresses.TabIndex = 0
        Me.LblOwnEmailAddresses.Text = "Eigene E-Mail-Adressen"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsslPath, Me.TsslVersion})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 398)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StatusStrip1.Size = New System.Drawing.Size(416, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 7
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TsslPath
        '
        Me.TsslPath.AutoSize = False
        Me.TsslPath.Name = "TsslPath"
        Me.TsslPath.Size = New System.Drawing.Size(161, 17)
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
        'FrmArchiveSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(416, 420)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.GbAddresses)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.CmdOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmArchiveSettings"
        Me.ShowInTaskbar = False
        Me.Text = "Archiv Einstellungen"
        Me.GbAddresses.ResumeLayout(False)
        Me.GbAddresses.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdCancel As Button
    Friend WithEvents CmdOk As Button
    Friend WithEvents GbAddresses As GroupBox
    Friend WithEvents TbNotAutoAddresses As TextBox
    Friend WithEvents LblNotAutoAddresses As Label
    Friend WithEvents TbOwnEmailAddresses As TextBox
    Friend WithEvents LblOwnEmailAddresses As Label
    Friend WithEvents LblInfo As Label
    Friend WithEvents CmdLoadFromServer As Button
    Friend WithEvents CmdSaveToServer As Button
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents TsslPath As ToolStripStatusLabel
    Friend WithEvents TsslVersion As ToolStripStatusLabel
End Class
End Namespace
