Namespace TorveTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmInfo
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmInfo))
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.DgInfo = New System.Windows.Forms.DataGridView()
        Me.ColName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DgInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CmdOk
        '
        Me.CmdOk.Location = New System.Drawing.Point(408, 176)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(80, 22)
        Me.CmdOk.TabIndex = 1
        Me.CmdOk.Text = "Ok"
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'DgInfo
        '
        Me.DgInfo.AllowUserToAddRows = False
        Me.DgInfo.AllowUserToDeleteRows = False
        Me.DgInfo.AllowUserToResizeColumns = False
        Me.DgInfo.AllowUserToResizeRows = False
        Me.DgInfo.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DgInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DgInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgInfo.ColumnHeadersVisible = False
        Me.DgInfo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColName, Me.ColValue})
        Me.DgInfo.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgInfo.Location = New System.Drawing.Point(8, 8)
        Me.DgInfo.MultiSelect = False
        Me.DgInfo.Name = "DgInfo"
        Me.DgInfo.ReadOnly = True
        Me.DgInfo.RowHeadersVisible = False
        Me.DgInfo.Size = New System.Drawing.Size(480, 160)
        Me.DgInfo.TabIndex = 6
        '
        'ColName
        '
        Me.ColName.HeaderText = "Name"
        Me.ColName.MinimumWidth = 100
        Me.ColName.Name = "ColName"
        Me.ColName.ReadOnly = True
        '
        'ColValue
        '
        Me.ColValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColValue.HeaderText = "Value"
        Me.ColValue.MinimumWidth = 376
        Me.ColValue.Name = "ColValue"
        Me.ColValue.ReadOnly = True
        Me.ColValue.Width = 376
        '
        'FrmInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(496, 205)
        Me.Controls.Add(Me.DgInfo)
        Me.Controls.Add(Me.CmdOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmInfo"
        Me.Text = "Über WelleRex"
        CType(Me.DgInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CmdOk As System.Windows.Forms.Button
    Friend WithEvents DgInfo As System.Windows.Forms.DataGridView
    Friend WithEvents ColName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColValue As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
