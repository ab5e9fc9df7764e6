Partial Class RibbonMain
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Erforderlich für die Unterstützung des Windows Forms-Designers
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'This call is required by the designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabDRARODOR = Me.Factory.CreateRibbonTab
        Me.GroupBoilerPlateTexts = Me.Factory.CreateRibbonGroup
        Me.CmdInsertTextBlock = Me.Factory.CreateRibbonButton
        Me.CmdInsertCustomerAddress = Me.Factory.CreateRibbonButton
        Me.CmdInsertSupplierAddress = Me.Factory.CreateRibbonButton
        Me.Button3 = Me.Factory.CreateRibbonButton
        Me.Button4 = Me.Factory.CreateRibbonButton
        Me.CmdImportTextBlocks = Me.Factory.CreateRibbonButton
        Me.GroupHelp = Me.Factory.CreateRibbonGroup
        Me.CmdAbout = Me.Factory.CreateRibbonButton
        Me.GroupInfo = Me.Factory.CreateRibbonGroup
        Me.LblVersion = Me.Factory.CreateRibbonLabel
        Me.TmInitialize = New System.Windows.Forms.Timer(Me.components)
        Me.TabDRARODOR.SuspendLayout()
        Me.GroupBoilerPlateTexts.SuspendLayout()
        Me.GroupHelp.SuspendLayout()
        Me.GroupInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabDRARODOR
        '
        Me.TabDRARODOR.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.TabDRARODOR.Groups.Add(Me.GroupBoilerPlateTexts)
        Me.TabDRARODOR.Groups.Add(Me.GroupHelp)
        Me.TabDRARODOR.Groups.Add(Me.GroupInfo)
        Me.TabDRARODOR.Label = "DRARODOR"
        Me.TabDRARODOR.Name = "TabDRARODOR"
        '
        'GroupBoilerPlateTexts
        '
        Me.GroupBoilerPlateTexts.Items.Add(Me.CmdInsertTextBlock)
        Me.GroupBoilerPlateTexts.Items.Add(Me.CmdInsertCustomerAddress)
        Me.GroupBoilerPlateTexts.Items.Add(Me.CmdInsertSupplierAddress)
        Me.GroupBoilerPlateTexts.Items.Add(Me.Button3)
        Me.GroupBoilerPlateTexts.Items.Add(Me.Button4)
        Me.GroupBoilerPlateTexts.Items.Add(Me.CmdImportTextBlocks)
        Me.GroupBoilerPlateTexts.Label = "Textbausteine"
        Me.GroupBoilerPlateTexts.Name = "GroupBoilerPlateTexts"
        '
        'CmdInsertTextBlock
        '
        Me.CmdInsertTextBlock.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdInsertTextBlock.Image = My.Resources.Resources.tb_add1
        Me.CmdInsertTextBlock.Label = "Textbaustein einfügen"
        Me.CmdInsertTextBlock.Name = "CmdInsertTextBlock"
        Me.CmdInsertTextBlock.ShowImage = True
        '
        'CmdInsertCustomerAddress
        '
        Me.CmdInsertCustomerAddress.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdInsertCustomerAddress.Image = My.Resources.Resources.doc_users_32
        Me.CmdInsertCustomerAddress.Label = "Kunden- Adresse"
        Me.CmdInsertCustomerAddress.Name = "CmdInsertCustomerAddress"
        Me.CmdInsertCustomerAddress.ShowImage = True
        '
        'CmdInsertSupplierAddress
        '
        Me.CmdInsertSupplierAddress.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdInsertSupplierAddress.Image = My.Resources.Resources.doc_supplier_32
        Me.CmdInsertSupplierAddress.Label = "Lieferanten- Adresse"
        Me.CmdInsertSupplierAddress.Name = "CmdInsertSupplierAddress"
        Me.CmdInsertSupplierAddress.ShowImage = True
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
        Me.CmdImportTextBlocks.Image = My.Resources.Resources.tb_import_32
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
        Me.CmdAbout.Label = "Über TellaLia"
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
        'RibbonMain
        '
        Me.Name = "RibbonMain"
        Me.RibbonType = "Microsoft.Word.Document"
        Me.Tabs.Add(Me.TabDRARODOR)
        Me.TabDRARODOR.ResumeLayout(False)
        Me.TabDRARODOR.PerformLayout()
        Me.GroupBoilerPlateTexts.ResumeLayout(False)
        Me.GroupBoilerPlateTexts.PerformLayout()
        Me.GroupHelp.ResumeLayout(False)
        Me.GroupHelp.PerformLayout()
        Me.GroupInfo.ResumeLayout(False)
        Me.GroupInfo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TabDRARODOR As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents GroupBoilerPlateTexts As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdInsertTextBlock As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupHelp As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdInsertCustomerAddress As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button3 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button4 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdAbout As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents TmInitialize As System.Windows.Forms.Timer
    Friend WithEvents CmdInsertSupplierAddress As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdImportTextBlocks As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupInfo As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents LblVersion As Microsoft.Office.Tools.Ribbon.RibbonLabel
End Class
