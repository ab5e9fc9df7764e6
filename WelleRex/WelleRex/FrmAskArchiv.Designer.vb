Namespace WelleRex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmAskArchiv
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAskArchiv))
        Me.LblAskArchiv = New System.Windows.Forms.Label()
        Me.ChBNeverArchiv = New System.Windows.Forms.CheckBox()
        Me.PbYes = New System.Windows.Forms.Button()
        Me.PbNo = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PbCancel = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblAskArchiv
        '
        Me.LblAskArchiv.Location = New System.Drawing.Point(64, 8)
        Me.LblAskArchiv.Name = "LblAskArchiv"
        Me.LblAskArchiv.Size = New System.Drawing.Size(200, 22)
        Me.LblAskArchiv.TabIndex = 4
        Me.LblAskArchiv.Text = "E-Mail in DRARODOR archivieren?"
        Me.LblAskArchiv.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChBNeverArchiv
        '
        Me.ChBNeverArchiv.Location = New System.Drawing.Point(8, 72)
        Me.ChBNeverArchiv.Name = "ChBNeverArchiv"
        Me.ChBNeverArchiv.Size = New System.Drawing.Size(160, 22)
        Me.ChBNeverArchiv.TabIndex = 3
        Me.ChBNeverArchiv.Text = "E-Mails nie archivieren"
        Me.ChBNeverArchiv.UseVisualStyleBackColor = True
        '
        'PbYes
        '
        Me.PbYes.Location = New System.Drawing.Point(176, 72)
        Me.PbYes.Name = "PbYes"
        Me.PbYes.Size = New System.Drawing.Size(80, 22)
        Me.PbYes.TabIndex = 1
        Me.PbYes.Text = "Ja"
        Me.PbYes.UseVisualStyleBackColor = True
        '
        'PbNo
        '
        Me.PbNo.Location = New System.Drawing.Point(264, 72)
        Me.PbNo.Name = "PbNo"
        Me.PbNo.Size = New System.Drawing.Size(80, 22)
        Me.PbNo.TabIndex = 2
        Me.PbNo.Text = "Nein"
        Me.PbNo.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.In_DRARODOR_archivieren
        Me.PictureBox1.Location = New System.Drawing.Point(8, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'PbCancel
        '
        Me.PbCancel.Location = New System.Drawing.Point(352, 72)
        Me.PbCancel.Name = "PbCancel"
        Me.PbCancel.Size = New System.Drawing.Size(80, 22)
        Me.PbCancel.TabIndex = 6
        Me.PbCancel.Text = "Abbrechen"
        Me.PbCancel.UseVisualStyleBackColor = True
        '
        'FrmAskArchiv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(440, 101)
        Me.Controls.Add(Me.PbCancel)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.PbNo)
        Me.Controls.Add(Me.PbYes)
        Me.Controls.Add(Me.ChBNeverArchiv)
        Me.Controls.Add(Me.LblAskArchiv)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAskArchiv"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DRARODOR Outlook AddIn"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblAskArchiv As Label
    Friend WithEvents ChBNeverArchiv As CheckBox
    Friend WithEvents PbYes As Button
    Friend WithEvents PbNo As Button
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents PbCancel As Button
End Class
End Namespace
