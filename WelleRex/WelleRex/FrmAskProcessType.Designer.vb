Imports System.ComponentModel

Namespace WelleRex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAskProcessType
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAskProcessType))
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.gbSelectProcess = New System.Windows.Forms.GroupBox()
        Me.rbOffer = New System.Windows.Forms.RadioButton()
        Me.rbCalendarOffer = New System.Windows.Forms.RadioButton()
        Me.rbInquiry = New System.Windows.Forms.RadioButton()
        Me.buCreate = New System.Windows.Forms.Button()
        Me.buCancel = New System.Windows.Forms.Button()
        Me.gbSelectProcess.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(8, 8)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(280, 16)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "Bitte Vorgang auswählen, der erstellt werden soll"
        '
        'gbSelectProcess
        '
        Me.gbSelectProcess.Controls.Add(Me.rbInquiry)
        Me.gbSelectProcess.Controls.Add(Me.rbCalendarOffer)
        Me.gbSelectProcess.Controls.Add(Me.rbOffer)
        Me.gbSelectProcess.Location = New System.Drawing.Point(8, 32)
        Me.gbSelectProcess.Name = "gbSelectProcess"
        Me.gbSelectProcess.Size = New System.Drawing.Size(280, 96)
        Me.gbSelectProcess.TabIndex = 1
        Me.gbSelectProcess.TabStop = False
        Me.gbSelectProcess.Text = "Vorgang"
        '
        'rbOffer
        '
        Me.rbOffer.Checked = True
        Me.rbOffer.Location = New System.Drawing.Point(8, 16)
        Me.rbOffer.Name = "rbOffer"
        Me.rbOffer.Size = New System.Drawing.Size(240, 24)
        Me.rbOffer.TabIndex = 0
        Me.rbOffer.TabStop = True
        Me.rbOffer.Text = "Angebot"
        Me.rbOffer.UseVisualStyleBackColor = True
        '
        'rbCalendarOffer
        '
        Me.rbCalendarOffer.Location = New System.Drawing.Point(8, 40)
        Me.rbCalendarOffer.Name = "rbCalendarOffer"
        Me.rbCalendarOffer.Size = New System.Drawing.Size(240, 24)
        Me.rbCalendarOffer.TabIndex = 1
        Me.rbCalendarOffer.Text = "Kalender-Angebot"
        Me.rbCalendarOffer.UseVisualStyleBackColor = True
        '
        'rbInquiry
        '
        Me.rbInquiry.Location = New System.Drawing.Point(8, 64)
        Me.rbInquiry.Name = "rbInquiry"
        Me.rbInquiry.Size = New System.Drawing.Size(240, 24)
        Me.rbInquiry.TabIndex = 2
        Me.rbInquiry.Text = "Anfrage"
        Me.rbInquiry.UseVisualStyleBackColor = True
        '
        'buCreate
        '
        Me.buCreate.Location = New System.Drawing.Point(120, 136)
        Me.buCreate.Name = "buCreate"
        Me.buCreate.Size = New System.Drawing.Size(80, 24)
        Me.buCreate.TabIndex = 2
        Me.buCreate.Text = "Erstellen"
        Me.buCreate.UseVisualStyleBackColor = True
        '
        'buCancel
        '
        Me.buCancel.Location = New System.Drawing.Point(208, 136)
        Me.buCancel.Name = "buCancel"
        Me.buCancel.Size = New System.Drawing.Size(80, 24)
        Me.buCancel.TabIndex = 3
        Me.buCancel.Text = "Abbrechen"
        Me.buCancel.UseVisualStyleBackColor = True
        '
        'FrmAskProcessType
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(296, 167)
        Me.Controls.Add(Me.buCancel)
        Me.Controls.Add(Me.buCreate)
        Me.Controls.Add(Me.gbSelectProcess)
        Me.Controls.Add(Me.lblInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmAskProcessType"
        Me.Text = "Vorgang erstellen"
        Me.gbSelectProcess.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblInfo As Label
    Friend WithEvents gbSelectProcess As GroupBox
    Friend WithEvents rbInquiry As RadioButton
    Friend WithEvents rbCalendarOffer As RadioButton
    Friend WithEvents rbOffer As RadioButton
    Friend WithEvents buCreate As Button
    Friend WithEvents buCancel As Button
End Class
End Namespace
