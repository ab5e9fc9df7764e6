Namespace WelleRex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAskSalutationInsert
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAskSalutationInsert))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TsslPath = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TsslVersion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LbHeader = New System.Windows.Forms.Label()
        Me.GbSalutationTypes = New System.Windows.Forms.GroupBox()
        Me.RbSalutationGoodDay = New System.Windows.Forms.RadioButton()
        Me.RbSalutationHelloLastName = New System.Windows.Forms.RadioButton()
        Me.RbSalutationHelloFirstName = New System.Windows.Forms.RadioButton()
        Me.RbSalutationDefault = New System.Windows.Forms.RadioButton()
        Me.BuInserNever = New System.Windows.Forms.Button()
        Me.BuInsertAllways = New System.Windows.Forms.Button()
        Me.BuInsert = New System.Windows.Forms.Button()
        Me.BuCancel = New System.Windows.Forms.Button()
        Me.StatusStrip1.SuspendLayout()
        Me.GbSalutationTypes.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsslPath, Me.TsslVersion})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 183)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StatusStrip1.Size = New System.Drawing.Size(384, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 12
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
        'LbHeader
        '
        Me.LbHeader.Location = New System.Drawing.Point(8, 8)
        Me.LbHeader.Name = "LbHeader"
        Me.LbHeader.Size = New System.Drawing.Size(368, 22)
        Me.LbHeader.TabIndex = 13
        Me.LbHeader.Text = "Soll eine der folgenden Anreden eingefügt werden?"
        Me.LbHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GbSalutationTypes
        '
        Me.GbSalutationTypes.Controls.Add(Me.RbSalutationGoodDay)
        Me.GbSalutationTypes.Controls.Add(Me.RbSalutationHelloLastName)
        Me.GbSalutationTypes.Controls.Add(Me.RbSalutationHelloFirstName)
        Me.GbSalutationTypes.Controls.Add(Me.RbSalutationDefault)
        Me.GbSalutationTypes.Location = New System.Drawing.Point(8, 32)
        Me.GbSalutationTypes.Name = "GbSalutationTypes"
        Me.GbSalutationTypes.Size = New System.Drawing.Size(368, 108)
        Me.GbSalutationTypes.TabIndex = 14
        Me.GbSalutationTypes.TabStop = False
        '
        'RbSalutationGoodDay
        '
        Me.RbSalutationGoodDay.Location = New System.Drawing.Point(8, 84)
        Me.RbSalutationGoodDay.Name = "RbSalutationGoodDay"
        Me.RbSalutationGoodDay.Size = New System.Drawing.Size(352, 22)
        Me.RbSalutationGoodDay.TabIndex = 3
        Me.RbSalutationGoodDay.Text = "Guten Tag + Nachnahme"
        Me.RbSalutationGoodDay.UseVisualStyleBackColor = True
        '
        'RbSalutationHelloLastName
        '
        Me.RbSalutationHelloLastName.Location = New System.Drawing.Point(8, 60)
        Me.RbSalutationHelloLastName.Name = "RbSalutationHelloLastName"
        Me.RbSalutationHelloLastName.Size = New System.Drawing.Size(352, 22)
        Me.RbSalutationHelloLastName.TabIndex = 2
        Me.RbSalutationHelloLastName.Text = "Hallo + Nachname"
        Me.RbSalutationHelloLastName.UseVisualStyleBackColor = True
        '
        'RbSalutationHelloFirstName
        '
        Me.RbSalutationHelloFirstName.Location = New System.Drawing.Point(8, 36)
        Me.RbSalutationHelloFirstName.Name = "RbSalutationHelloFirstName"
        Me.RbSalutationHelloFirstName.Size = New System.Drawing.Size(352, 22)
        Me.RbSalutationHelloFirstName.TabIndex = 1
        Me.RbSalutationHelloFirstName.Text = "Hallo + Vorname"
        Me.RbSalutationHelloFirstName.UseVisualStyleBackColor = True
        '
        'RbSalutationDefault
        '
        Me.RbSalutationDefault.Checked = True
        Me.RbSalutationDefault.Location = New System.Drawing.Point(8, 12)
        Me.RbSalutationDefault.Name = "RbSalutationDefault"
        Me.RbSalutationDefault.Size = New System.Drawing.Size(352, 22)
        Me.RbSalutationDefault.TabIndex = 0
        Me.RbSalutationDefault.TabStop = True
        Me.RbSalutationDefault.Text = "Standard"
        Me.RbSalutationDefault.UseVisualStyleBackColor = True
        '
        'BuInserNever
        '
        Me.BuInserNever.Location = New System.Drawing.Point(8, 152)
        Me.BuInserNever.Name = "BuInserNever"
        Me.BuInserNever.Size = New System.Drawing.Size(80, 22)
        Me.BuInserNever.TabIndex = 15
        Me.BuInserNever.Text = "Nie einfügen"
        Me.BuInserNever.UseVisualStyleBackColor = True
        '
        'BuInsertAllways
        '
        Me.BuInsertAllways.Location = New System.Drawing.Point(96, 152)
        Me.BuInsertAllways.Name = "BuInsertAllways"
        Me.BuInsertAllways.Size = New System.Drawing.Size(104, 22)
        Me.BuInsertAllways.TabIndex = 16
        Me.BuInsertAllways.Text = "Immer einfügen"
        Me.BuInsertAllways.UseVisualStyleBackColor = True
        '
        'BuInsert
        '
        Me.BuInsert.Location = New System.Drawing.Point(208, 152)
        Me.BuInsert.Name = "BuInsert"
        Me.BuInsert.Size = New System.Drawing.Size(80, 22)
        Me.BuInsert.TabIndex = 17
        Me.BuInsert.Text = "Einfügen"
        Me.BuInsert.UseVisualStyleBackColor = True
        '
        'BuCancel
        '
        Me.BuCancel.Location = New System.Drawing.Point(296, 152)
        Me.BuCancel.Name = "BuCancel"
        Me.BuCancel.Size = New System.Drawing.Size(80, 22)
        Me.BuCancel.TabIndex = 18
        Me.BuCancel.Text = "Abbrechen"
        Me.BuCancel.UseVisualStyleBackColor = True
        '
        'FrmAskSalutationInsert
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 205)
        Me.Controls.Add(Me.BuCancel)
        Me.Controls.Add(Me.BuInsert)
        Me.Controls.Add(Me.BuInsertAllways)
        Me.Controls.Add(Me.BuInserNever)
        Me.Controls.Add(Me.GbSalutationTypes)
        Me.Controls.Add(Me.LbHeader)
        Me.Controls.Add(Me.StatusStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAskSalutationInsert"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Anrede"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GbSalutationTypes.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents TsslPath As ToolStripStatusLabel
    Friend WithEvents TsslVersion As ToolStripStatusLabel
    Friend WithEvents LbHeader As Label
    Friend WithEvents GbSalutationTypes As GroupBox
    Friend WithEvents RbSalutationGoodDay As RadioButton
    Friend WithEvents RbSalutationHelloLastName As RadioButton
    Friend WithEvents RbSalutationHelloFirstName As RadioButton
    Friend WithEvents RbSalutationDefault As RadioButton
    Friend WithEvents BuInserNever As Button
    Friend WithEvents BuInsertAllways As Button
    Friend WithEvents BuInsert As Button
    Friend WithEvents BuCancel As Button
End Class
End Namespace
