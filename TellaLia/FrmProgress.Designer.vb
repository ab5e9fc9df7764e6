<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmProgress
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmProgress))
        Me.m_lblSubHeader = New System.Windows.Forms.Label()
        Me.m_pbMain = New System.Windows.Forms.ProgressBar()
        Me.m_lblCount = New System.Windows.Forms.Label()
        Me.m_lblSpeed = New System.Windows.Forms.Label()
        Me.BuCancel = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TsslPath = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TsslVersion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_lblSubHeader
        '
        Me.m_lblSubHeader.Location = New System.Drawing.Point(8, 8)
        Me.m_lblSubHeader.Name = "m_lblSubHeader"
        Me.m_lblSubHeader.Size = New System.Drawing.Size(640, 20)
        Me.m_lblSubHeader.TabIndex = 0
        Me.m_lblSubHeader.Text = "Label1"
        Me.m_lblSubHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'm_pbMain
        '
        Me.m_pbMain.Location = New System.Drawing.Point(8, 40)
        Me.m_pbMain.Name = "m_pbMain"
        Me.m_pbMain.Size = New System.Drawing.Size(640, 20)
        Me.m_pbMain.TabIndex = 1
        '
        'm_lblCount
        '
        Me.m_lblCount.Location = New System.Drawing.Point(8, 72)
        Me.m_lblCount.Name = "m_lblCount"
        Me.m_lblCount.Size = New System.Drawing.Size(280, 20)
        Me.m_lblCount.TabIndex = 2
        Me.m_lblCount.Text = "Label2"
        Me.m_lblCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'm_lblSpeed
        '
        Me.m_lblSpeed.Location = New System.Drawing.Point(368, 72)
        Me.m_lblSpeed.Name = "m_lblSpeed"
        Me.m_lblSpeed.Size = New System.Drawing.Size(280, 20)
        Me.m_lblSpeed.TabIndex = 3
        Me.m_lblSpeed.Text = "Label3"
        Me.m_lblSpeed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BuCancel
        '
        Me.BuCancel.Location = New System.Drawing.Point(288, 72)
        Me.BuCancel.Name = "BuCancel"
        Me.BuCancel.Size = New System.Drawing.Size(80, 20)
        Me.BuCancel.TabIndex = 4
        Me.BuCancel.Text = "Abbrechen"
        Me.BuCancel.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsslPath, Me.TsslVersion})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 97)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StatusStrip1.Size = New System.Drawing.Size(656, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 8
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TsslPath
        '
        Me.TsslPath.AutoSize = False
        Me.TsslPath.Name = "TsslPath"
        Me.TsslPath.Size = New System.Drawing.Size(401, 17)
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
        'FrmProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(656, 119)
        Me.ControlBox = False
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.BuCancel)
        Me.Controls.Add(Me.m_lblSpeed)
        Me.Controls.Add(Me.m_lblCount)
        Me.Controls.Add(Me.m_pbMain)
        Me.Controls.Add(Me.m_lblSubHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmProgress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fortschritt"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents m_lblSubHeader As System.Windows.Forms.Label
    Friend WithEvents m_pbMain As System.Windows.Forms.ProgressBar
    Friend WithEvents m_lblCount As System.Windows.Forms.Label
    Friend WithEvents m_lblSpeed As System.Windows.Forms.Label
    Friend WithEvents BuCancel As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TsslPath As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TsslVersion As System.Windows.Forms.ToolStripStatusLabel
End Class
