Namespace TorveTra
Partial Class RibbonEdit
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Erforderlich für die Unterstützung des Windows.Forms-Klassenkompositions-Designers.
        If (Not container Is Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'Dieser Aufruf ist für den Komponenten-Designer erforderlich.
        Me.InitializeComponent()

    End Sub

    'Die Components-Komponente überschreibt den Löschvorgang.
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

    'Wird vom Komponenten-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Komponenten-Designer erforderlich.
    'Das Bearbeiten ist mit dem Komponenten-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RibbonEdit))
        Me.TabDRARODOR = Me.Factory.CreateRibbonTab
        Me.GroupInquiry = Me.Factory.CreateRibbonGroup
        Me.CmdSelectSupplier = Me.Factory.CreateRibbonButton
        Me.CmdSendInquiry = Me.Factory.CreateRibbonButton
        Me.GroupNewsletter = Me.Factory.CreateRibbonGroup
        Me.CmdSendNewsletter = Me.Factory.CreateRibbonButton
        Me.GroupInsert = Me.Factory.CreateRibbonGroup
        Me.CmdInsertSalutation = Me.Factory.CreateRibbonButton
        Me.GroupBoilerPlateTexts = Me.Factory.CreateRibbonGroup
        Me.CmdInsertTextBlock = Me.Factory.CreateRibbonButton
        Me.Button2 = Me.Factory.CreateRibbonButton
        Me.Button3 = Me.Factory.CreateRibbonButton
        Me.Button4 = Me.Factory.CreateRibbonButton
        Me.CmdImportTextBlocks = Me.Factory.CreateRibbonButton
        Me.GroupHelp = Me.Factory.CreateRibbonGroup
        Me.CmdAbout = Me.Factory.CreateRibbonButton
        Me.GroupInfo = Me.Factory.CreateRibbonGroup
        Me.LblVersion = Me.Factory.CreateRibbonLabel
        Me.TmInitialize = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFileDlg = New System.Windows.Forms.OpenFileDialog
        Me.GroupOpen = Me.Factory.CreateRibbonGroup
        Me.CmdFolderOpenCustomer = Me.Factory.CreateRibbonButton
        Me.CmdFolderOpenSupplier = Me.Factory.CreateRibbonButton
        Me.CmdFolderOpenOrder = Me.Factory.CreateRibbonButton
        Me.TabDRARODOR.SuspendLayout()
        Me.GroupInquiry.SuspendLayout()
        Me.GroupNewsletter.SuspendLayout()
        Me.GroupInsert.SuspendLayout()
        Me.GroupBoilerPlateTexts.SuspendLayout()
        Me.GroupHelp.SuspendLayout()
        Me.GroupInfo.SuspendLayout()
        Me.GroupOpen.SuspendLayout()
        '
        'TabDRARODOR
        '
        Me.TabDRARODOR.Groups.Add(Me.GroupInquiry)
        Me.TabDRARODOR.Groups.Add(Me.GroupNewsletter)
        Me.TabDRARODOR.Groups.Add(Me.GroupInsert)
        Me.TabDRARODOR.Groups.Add(Me.GroupBoilerPlateTexts)
        Me.TabDRARODOR.Groups.Add(Me.GroupOpen)
        Me.TabDRARODOR.Groups.Add(Me.GroupHelp)
        Me.TabDRARODOR.Groups.Add(Me.GroupInfo)
        Me.TabDRARODOR.Label = "DRARODOR"
        Me.TabDRARODOR.Name = "TabDRARODOR"
        '
        'GroupInquiry
        '
        Me.GroupInquiry.Items.Add(Me.CmdSelectSupplier)
        Me.GroupInquiry.Items.Add(Me.CmdSendInquiry)
        Me.GroupInquiry.Label = "Anfrage"
        Me.GroupInquiry.Name = "GroupInquiry"
        '
        'CmdSelectSupplier
        '
        Me.CmdSelectSupplier.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdSelectSupplier.Image = My.Resources.Resources.favorite_32
        Me.CmdSelectSupplier.Label = "Lieferanten auswählen"
        Me.CmdSelectSupplier.Name = "CmdSelectSupplier"
        Me.CmdSelectSupplier.ShowImage = True
        '
        'CmdSendInquiry
        '
        Me.CmdSendInquiry.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdSendInquiry.Image = My.Resources.Resources.letter_32
        Me.CmdSendInquiry.Label = "Senden"
        Me.CmdSendInquiry.Name = "CmdSendInquiry"
        Me.CmdSendInquiry.ShowImage = True
        '
        'GroupNewsletter
        '
        Me.GroupNewsletter.Items.Add(Me.CmdSendNewsletter)
        Me.GroupNewsletter.Label = "Kunden Newsletter"
        Me.GroupNewsletter.Name = "GroupNewsletter"
        '
        'CmdSendNewsletter
        '
        Me.CmdSendNewsletter.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdSendNewsletter.Image = My.Resources.Resources.letter_user_32
        Me.CmdSendNewsletter.Label = "Kunden-Newsletter Senden"
        Me.CmdSendNewsletter.Name = "CmdSendNewsletter"
        Me.CmdSendNewsletter.ShowImage = True
        '
        'GroupInsert
        '
        Me.GroupInsert.Items.Add(Me.CmdInsertSalutation)
        Me.GroupInsert.Label = "Einfügen"
        Me.GroupInsert.Name = "GroupInsert"
        '
        'CmdInsertSalutation
        '
        Me.CmdInsertSalutation.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdInsertSalutation.Image = CType(resources.GetObject("CmdInsertSalutation.Image"), System.Drawing.Image)
        Me.CmdInsertSalutation.Label = "Anrede einfügen"
        Me.CmdInsertSalutation.Name = "CmdInsertSalutation"
        Me.CmdInsertSalutation.ShowImage = True
        '
        'GroupBoilerPlateTexts
        '
        Me.GroupBoilerPlateTexts.Items.Add(Me.CmdInsertTextBlock)
        Me.GroupBoilerPlateTexts.Items.Add(Me.Button2)
        Me.GroupBoilerPlateTexts.Items.Add(Me.Button3)
        Me.GroupBoilerPlateTexts.Items.Add(Me.Button4)
        Me.GroupBoilerPlateTexts.Items.Add(Me.CmdImportTextBlocks)
        Me.GroupBoilerPlateTexts.Label = "Textbausteine"
        Me.GroupBoilerPlateTexts.Name = "GroupBoilerPlateTexts"
        '
        'CmdInsertTextBlock
        '
        Me.CmdInsertTextBlock.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdInsertTextBlock.Image = My.Resources.Resources.tb_add_32
        Me.CmdInsertTextBlock.Label = "Textbaustein einfügen"
        Me.CmdInsertTextBlock.Name = "CmdInsertTextBlock"
        Me.CmdInsertTextBlock.ShowImage = True
        '
        'Button2
        '
        Me.Button2.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button2.Image = My.Resources.Resources.doc_users_32
        Me.Button2.Label = "Kunden- Adresse"
        Me.Button2.Name = "Button2"
        Me.Button2.ShowImage = True
        Me.Button2.Visible = False
        '
        'Button3
        '
        Me.Button3.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button3.Image = My.Resources.Resources.doc_user_a_32
        Me.Button3.Label = "Kontak- Person"
        Me.Button3.Name = "Button3"
        Me.Button3.ShowImage = True
        Me.Button3.Visible = False
        '
        'Button4
        '
        Me.Button4.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button4.Image = My.Resources.Resources.doc_tools_32
        Me.Button4.Label = "Textbausteine Bearbeiten"
        Me.Button4.Name = "Button4"
        Me.Button4.ShowImage = True
        Me.Button4.Visible = False
        '
        'CmdImportTextBlocks
        '
        Me.CmdImportTextBlocks.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdImportTextBlocks.Image = My.Resources.Resources.tb_import_321
        Me.CmdImportTextBlocks.Label = "Textbausteine Importieren"
        Me.CmdImportTextBlocks.Name = "CmdImportTextBlocks"
        Me.CmdImportTextBlocks.ShowImage = True
        '
        'GroupHelp
        '
        Me.GroupHelp.Items.Add(Me.CmdAbout)
        Me.GroupHelp.Label = "Hilfe"
        Me.GroupHelp.Name = "GroupHelp"
        '
        'CmdAbout
        '
        Me.CmdAbout.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdAbout.Image = My.Resources.Resources.help_32
        Me.CmdAbout.Label = "Über WelleRex"
        Me.CmdAbout.Name = "CmdAbout"
        Me.CmdAbout.ScreenTip = "Informationen zu WelleRex"
        Me.CmdAbout.ShowImage = True
        '
        'GroupInfo
        '
        Me.GroupInfo.Items.Add(Me.LblVersion)
        Me.GroupInfo.Label = "Info"
        Me.GroupInfo.Name = "GroupInfo"
        '
        'LblVersion
        '
        Me.LblVersion.Label = "Verion 1.054 (22.12.017)"
        Me.LblVersion.Name = "LblVersion"
        '
        'OpenFileDlg
        '
        Me.OpenFileDlg.Filter = "Excel-Dateien (*.xls)|*.xls"
        '
        'GroupOpen
        '
        Me.GroupOpen.Items.Add(Me.CmdFolderOpenCustomer)
        Me.GroupOpen.Items.Add(Me.CmdFolderOpenSupplier)
        Me.GroupOpen.Items.Add(Me.CmdFolderOpenOrder)
        Me.GroupOpen.Label = "Öffnen"
        Me.GroupOpen.Name = "GroupOpen"
        '
        'CmdFolderOpenCustomer
        '
        Me.CmdFolderOpenCustomer.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdFolderOpenCustomer.Image = My.Resources.Resources.folder_users_32
        Me.CmdFolderOpenCustomer.Label = "Kundenordner"
        Me.CmdFolderOpenCustomer.Name = "CmdFolderOpenCustomer"
        Me.CmdFolderOpenCustomer.ShowImage = True
        '
        'CmdFolderOpenSupplier
        '
        Me.CmdFolderOpenSupplier.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdFolderOpenSupplier.Image = My.Resources.Resources.folder_supplier_32
        Me.CmdFolderOpenSupplier.Label = "Lieferantenordner"
        Me.CmdFolderOpenSupplier.Name = "CmdFolderOpenSupplier"
        Me.CmdFolderOpenSupplier.ShowImage = True
        '
        'CmdFolderOpenOrder
        '
        Me.CmdFolderOpenOrder.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdFolderOpenOrder.Image = My.Resources.Resources.folder_order_32
        Me.CmdFolderOpenOrder.Label = "Auftragsordner"
        Me.CmdFolderOpenOrder.Name = "CmdFolderOpenOrder"
        Me.CmdFolderOpenOrder.ShowImage = True
        '
        'RibbonEdit
        '
        Me.Name = "RibbonEdit"
        Me.RibbonType = "Microsoft.Outlook.Mail.Compose"
        Me.Tabs.Add(Me.TabDRARODOR)
        Me.TabDRARODOR.ResumeLayout(False)
        Me.TabDRARODOR.PerformLayout()
        Me.GroupInquiry.ResumeLayout(False)
        Me.GroupInquiry.PerformLayout()
        Me.GroupNewsletter.ResumeLayout(False)
        Me.GroupNewsletter.PerformLayout()
        Me.GroupInsert.ResumeLayout(False)
        Me.GroupInsert.PerformLayout()
        Me.GroupBoilerPlateTexts.ResumeLayout(False)
        Me.GroupBoilerPlateTexts.PerformLayout()
        Me.GroupHelp.ResumeLayout(False)
        Me.GroupHelp.PerformLayout()
        Me.GroupInfo.ResumeLayout(False)
        Me.GroupInfo.PerformLayout()
        Me.GroupOpen.ResumeLayout(False)
        Me.GroupOpen.PerformLayout()

    End Sub

    Friend WithEvents TabDRARODOR As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents GroupInquiry As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdSelectSupplier As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdSendInquiry As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupBoilerPlateTexts As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents Button3 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button2 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdInsertTextBlock As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button4 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupHelp As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdAbout As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents TmInitialize As System.Windows.Forms.Timer
    Friend WithEvents GroupNewsletter As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdSendNewsletter As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents OpenFileDlg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CmdImportTextBlocks As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupInfo As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents LblVersion As Microsoft.Office.Tools.Ribbon.RibbonLabel
    Friend WithEvents GroupInsert As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdInsertSalutation As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupOpen As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdFolderOpenCustomer As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdFolderOpenSupplier As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdFolderOpenOrder As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class
End Namespace
