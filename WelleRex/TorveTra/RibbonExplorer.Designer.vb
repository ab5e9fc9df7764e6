Namespace TorveTra
Partial Class RibbonExplorer
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        '
        'Erforderlich für die Unterstützung des Windows.Forms-Klassen-Designers
        '
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'Für DRARODORAddin Notwendig
        Dim BDummy As Boolean
        BDummy = DRARODOR.InstallationComplete

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    'Die RibbonBase-Klasse überschreibt den Löschvorgang.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Erforderlich für den Windows.Forms-Klassen-Designer
    Private components As System.ComponentModel.IContainer

    'HINWEIS: Die folgende Prozedur ist für den Windows.Forms-Klassen-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows.Forms-Klassen-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TabDRARODOR = Me.Factory.CreateRibbonTab
        Me.GroupMail = Me.Factory.CreateRibbonGroup
        Me.CmdNewEmail = Me.Factory.CreateRibbonButton
        Me.GroupActions = Me.Factory.CreateRibbonGroup
        Me.CmdInfo = Me.Factory.CreateRibbonButton
        Me.CmdShowArchive = Me.Factory.CreateRibbonButton
        Me.CmdOrder = Me.Factory.CreateRibbonButton
        Me.CmdOffer = Me.Factory.CreateRibbonButton
        Me.CmdLetter = Me.Factory.CreateRibbonButton
        Me.GroupArchive = Me.Factory.CreateRibbonGroup
        Me.CmdDoArchive = Me.Factory.CreateRibbonButton
        Me.GroupSettings = Me.Factory.CreateRibbonGroup
        Me.CmdSettings = Me.Factory.CreateRibbonButton
        Me.GroupHelp = Me.Factory.CreateRibbonGroup
        Me.CmdAbout = Me.Factory.CreateRibbonButton
        Me.GroupInfo = Me.Factory.CreateRibbonGroup
        Me.LblVersion = Me.Factory.CreateRibbonLabel
        Me.TmInitialize = New System.Windows.Forms.Timer(Me.components)
        Me.GroupOpen = Me.Factory.CreateRibbonGroup
        Me.CmdFolderOpenCustomer = Me.Factory.CreateRibbonButton
        Me.CmdFolderOpenSupplier = Me.Factory.CreateRibbonButton
        Me.CmdFolderOpenOrder = Me.Factory.CreateRibbonButton
        Me.TabDRARODOR.SuspendLayout()
        Me.GroupMail.SuspendLayout()
        Me.GroupActions.SuspendLayout()
        Me.GroupArchive.SuspendLayout()
        Me.GroupSettings.SuspendLayout()
        Me.GroupHelp.SuspendLayout()
        Me.GroupInfo.SuspendLayout()
        Me.GroupOpen.SuspendLayout()
        '
        'TabDRARODOR
        '
        Me.TabDRARODOR.Groups.Add(Me.GroupMail)
        Me.TabDRARODOR.Groups.Add(Me.GroupActions)
        Me.TabDRARODOR.Groups.Add(Me.GroupOpen)
        Me.TabDRARODOR.Groups.Add(Me.GroupArchive)
        Me.TabDRARODOR.Groups.Add(Me.GroupSettings)
        Me.TabDRARODOR.Groups.Add(Me.GroupHelp)
        Me.TabDRARODOR.Groups.Add(Me.GroupInfo)
        Me.TabDRARODOR.Label = "DRARODOR"
        Me.TabDRARODOR.Name = "TabDRARODOR"
        '
        'GroupMail
        '
        Me.GroupMail.Items.Add(Me.CmdNewEmail)
        Me.GroupMail.Label = "E-Mail"
        Me.GroupMail.Name = "GroupMail"
        '
        'CmdNewEmail
        '
        Me.CmdNewEmail.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdNewEmail.Image = My.Resources.Resources.mail_new32
        Me.CmdNewEmail.Label = "Neue E-Mail-Nachricht"
        Me.CmdNewEmail.Name = "CmdNewEmail"
        Me.CmdNewEmail.ShowImage = True
        '
        'GroupActions
        '
        Me.GroupActions.Items.Add(Me.CmdInfo)
        Me.GroupActions.Items.Add(Me.CmdShowArchive)
        Me.GroupActions.Items.Add(Me.CmdOrder)
        Me.GroupActions.Items.Add(Me.CmdOffer)
        Me.GroupActions.Items.Add(Me.CmdLetter)
        Me.GroupActions.Label = "Aktionen"
        Me.GroupActions.Name = "GroupActions"
        '
        'CmdInfo
        '
        Me.CmdInfo.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdInfo.Image = My.Resources.Resources.info_blue_32
        Me.CmdInfo.Label = "Info"
        Me.CmdInfo.Name = "CmdInfo"
        Me.CmdInfo.ScreenTip = "Öffnet DRARODOR Info-System"
        Me.CmdInfo.ShowImage = True
        '
        'CmdShowArchive
        '
        Me.CmdShowArchive.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdShowArchive.Image = My.Resources.Resources.info_green_32
        Me.CmdShowArchive.Label = "Archiv"
        Me.CmdShowArchive.Name = "CmdShowArchive"
        Me.CmdShowArchive.ShowImage = True
        '
        'CmdOrder
        '
        Me.CmdOrder.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdOrder.Image = My.Resources.Resources.order_32
        Me.CmdOrder.Label = "Auftrag"
        Me.CmdOrder.Name = "CmdOrder"
        Me.CmdOrder.ShowImage = True
        '
        'CmdOffer
        '
        Me.CmdOffer.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdOffer.Image = My.Resources.Resources.offer_32
        Me.CmdOffer.Label = "Angebot"
        Me.CmdOffer.Name = "CmdOffer"
        Me.CmdOffer.ShowImage = True
        '
        'CmdLetter
        '
        Me.CmdLetter.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdLetter.Image = My.Resources.Resources.letter_32
        Me.CmdLetter.Label = "Brief"
        Me.CmdLetter.Name = "CmdLetter"
        Me.CmdLetter.ShowImage = True
        '
        'GroupArchive
        '
        Me.GroupArchive.Items.Add(Me.CmdDoArchive)
        Me.GroupArchive.Label = "Archivierung"
        Me.GroupArchive.Name = "GroupArchive"
        '
        'CmdDoArchive
        '
        Me.CmdDoArchive.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdDoArchive.Image = My.Resources.Resources.Archiv
        Me.CmdDoArchive.Label = "In DRARODOR archivieren"
        Me.CmdDoArchive.Name = "CmdDoArchive"
        Me.CmdDoArchive.ShowImage = True
        '
        'GroupSettings
        '
        Me.GroupSettings.Items.Add(Me.CmdSettings)
        Me.GroupSettings.Label = "Einstellungen"
        Me.GroupSettings.Name = "GroupSettings"
        '
        'CmdSettings
        '
        Me.CmdSettings.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.CmdSettings.Image = My.Resources.Resources.Icon_FlareSeries_Tools_Normal_32x32
        Me.CmdSettings.Label = "Einstellungen"
        Me.CmdSettings.Name = "CmdSettings"
        Me.CmdSettings.ShowImage = True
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
        'TmInitialize
        '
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
        'RibbonExplorer
        '
        Me.Name = "RibbonExplorer"
        Me.RibbonType = "Microsoft.Outlook.Explorer"
        Me.Tabs.Add(Me.TabDRARODOR)
        Me.TabDRARODOR.ResumeLayout(False)
        Me.TabDRARODOR.PerformLayout()
        Me.GroupMail.ResumeLayout(False)
        Me.GroupMail.PerformLayout()
        Me.GroupActions.ResumeLayout(False)
        Me.GroupActions.PerformLayout()
        Me.GroupArchive.ResumeLayout(False)
        Me.GroupArchive.PerformLayout()
        Me.GroupSettings.ResumeLayout(False)
        Me.GroupSettings.PerformLayout()
        Me.GroupHelp.ResumeLayout(False)
        Me.GroupHelp.PerformLayout()
        Me.GroupInfo.ResumeLayout(False)
        Me.GroupInfo.PerformLayout()
        Me.GroupOpen.ResumeLayout(False)
        Me.GroupOpen.PerformLayout()

    End Sub

    Friend WithEvents TabDRARODOR As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents GroupActions As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdInfo As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdShowArchive As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdOrder As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdOffer As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdLetter As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupHelp As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdAbout As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents TmInitialize As System.Windows.Forms.Timer
    Friend WithEvents GroupArchive As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdDoArchive As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupSettings As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdSettings As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupMail As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdNewEmail As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents LblVersion As Microsoft.Office.Tools.Ribbon.RibbonLabel
    Friend WithEvents GroupInfo As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents GroupOpen As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CmdFolderOpenCustomer As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdFolderOpenSupplier As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CmdFolderOpenOrder As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class
End Namespace
