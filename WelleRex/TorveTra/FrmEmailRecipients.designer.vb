Imports System.Windows.Forms

Namespace TorveTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEmailRecipients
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEmailRecipients))
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.ChkAddSalutation = New System.Windows.Forms.CheckBox()
        Me.LblSalutation = New System.Windows.Forms.Label()
        Me.LblHeader = New System.Windows.Forms.Label()
        Me.DgRecipients = New System.Windows.Forms.DataGridView()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TsslPath = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TsslVersion = New System.Windows.Forms.ToolStripStatusLabel()
        CType(Me.DgRecipients, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CmdOk
        '
        Me.CmdOk.Location = New System.Drawing.Point(558, 371)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(84, 22)
        Me.CmdOk.TabIndex = 0
        Me.CmdOk.Text = "Ok"
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'CmdCancel
        '
        Me.CmdCancel.Location = New System.Drawing.Point(648, 371)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(84, 22)
        Me.CmdCancel.TabIndex = 1
        Me.CmdCancel.Text = "Abbrechen"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'ChkAddSalutation
        '
        Me.ChkAddSalutation.Checked = True
        Me.ChkAddSalutation.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkAddSalutation.Location = New System.Drawing.Point(12, 348)
        Me.ChkAddSalutation.Name = "ChkAddSalutation"
        Me.ChkAddSalutation.Size = New System.Drawing.Size(360, 18)
        Me.ChkAddSalutation.TabIndex = 2
        Me.ChkAddSalutation.Text = "Anrede einfügen"
        Me.ChkAddSalutation.UseVisualStyleBackColor = True
        '
        'LblSalutation
        '
        Me.LblSalutation.Location = New System.Drawing.Point(12, 288)
        Me.LblSalutation.Name = "LblSalutation"
        Me.LblSalutation.Size = New System.Drawing.Size(360, 60)
        Me.LblSalutation.TabIndex = 3
        Me.LblSalutation.Text = "Die Anrede wird am Textanfang automatisch eingfügt. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Falls sie an einer anderen Stelle " & _
    "stehen soll, dann bitte folgenden Platzhalter für die Anrede einfügen: " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "$Anrede$"
        '
        'LblHeader
        '
        Me.LblHeader.Location = New System.Drawing.Point(12, 12)
        Me.LblHeader.Name = "LblHeader"
        Me.LblHeader.Size = New System.Drawing.Size(720, 18)
        Me.LblHeader.TabIndex = 4
        Me.LblHeader.Text = "Anfrage wird an folgende Empfänger versendet"
        '
        'DgRecipients
        '
        Me.DgRecipients.AllowUserToAddRows = False
        Me.DgRecipients.AllowUserToDeleteRows = False
        Me.DgRecipients.AllowUserToResizeColumns = False
        Me.DgRecipients.AllowUserToResizeRows = False
        Me.DgRecipients.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgRecipients.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgRecipients.Location = New System.Drawing.Point(12, 36)
        Me.DgRecipients.MultiSelect = False
        Me.DgRecipients.Name = "DgRecipients"
        Me.DgRecipients.ReadOnly = True
        Me.DgRecipients.RowHeadersVisible = False
        Me.DgRecipients.Size = New System.Drawing.Size(720, 240)
        Me.DgRecipients.TabIndex = 5
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsslPath, Me.TsslVersion})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 419)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StatusStrip1.Size = New System.Drawing.Size(744, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 8
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TsslPath
        '
        Me.TsslPath.AutoSize = False
        Me.TsslPath.Name = "TsslPath"
        Me.TsslPath.Size = New System.Drawing.Size(489, 17)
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
        'FrmEmailRecipients
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(744, 441)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.DgRecipients)
        Me.Controls.Add(Me.LblHeader)
        Me.Controls.Add(Me.LblSalutation)
        Me.Controls.Add(Me.ChkAddSalutation)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.CmdOk)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "FrmEmailRecipients"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Anfragen versenden"
        CType(Me.DgRecipients, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdOk As System.Windows.Forms.Button
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents ChkAddSalutation As System.Windows.Forms.CheckBox
    Friend WithEvents LblSalutation As System.Windows.Forms.Label
    Friend WithEvents LblHeader As System.Windows.Forms.Label
    Friend WithEvents DgRecipients As System.Windows.Forms.DataGridView
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents TsslPath As ToolStripStatusLabel
    Friend WithEvents TsslVersion As ToolStripStatusLabel
End Class
End Namespace
