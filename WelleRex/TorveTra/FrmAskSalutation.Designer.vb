Namespace TorveTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAskSalutation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAskSalutation))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TsslPath = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TsslVersion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.DgSalutations = New System.Windows.Forms.DataGridView()
        Me.LblHeader = New System.Windows.Forms.Label()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.DgSalutations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsslPath, Me.TsslVersion})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 239)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StatusStrip1.Size = New System.Drawing.Size(384, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 16
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TsslPath
        '
        Me.TsslPath.AutoSize = False
        Me.TsslPath.Name = "TsslPath"
        Me.TsslPath.Size = New System.Drawing.Size(129, 17)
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
        'CmdCancel
        '
        Me.CmdCancel.Location = New System.Drawing.Point(288, 208)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(88, 22)
        Me.CmdCancel.TabIndex = 15
        Me.CmdCancel.Text = "Abbrechen"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'CmdOk
        '
        Me.CmdOk.Location = New System.Drawing.Point(192, 208)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(88, 22)
        Me.CmdOk.TabIndex = 14
        Me.CmdOk.Text = "Ok"
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'DgSalutations
        '
        Me.DgSalutations.AllowUserToAddRows = False
        Me.DgSalutations.AllowUserToDeleteRows = False
        Me.DgSalutations.AllowUserToResizeColumns = False
        Me.DgSalutations.AllowUserToResizeRows = False
        Me.DgSalutations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgSalutations.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgSalutations.Location = New System.Drawing.Point(8, 32)
        Me.DgSalutations.MultiSelect = False
        Me.DgSalutations.Name = "DgSalutations"
        Me.DgSalutations.ReadOnly = True
        Me.DgSalutations.RowHeadersVisible = False
        Me.DgSalutations.Size = New System.Drawing.Size(368, 168)
        Me.DgSalutations.TabIndex = 13
        '
        'LblHeader
        '
        Me.LblHeader.Location = New System.Drawing.Point(8, 8)
        Me.LblHeader.Name = "LblHeader"
        Me.LblHeader.Size = New System.Drawing.Size(368, 20)
        Me.LblHeader.TabIndex = 12
        Me.LblHeader.Text = "Bitte Anrede auswählen"
        '
        'FrmAskSalutation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 261)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.CmdOk)
        Me.Controls.Add(Me.DgSalutations)
        Me.Controls.Add(Me.LblHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAskSalutation"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Anrede"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.DgSalutations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TsslPath As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TsslVersion As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents CmdOk As System.Windows.Forms.Button
    Friend WithEvents DgSalutations As System.Windows.Forms.DataGridView
    Friend WithEvents LblHeader As System.Windows.Forms.Label
End Class
End Namespace
