Imports Microsoft.Office.Tools.Ribbon

<Collection("TorveTra")>
Public Class StartTests
    Private ReadOnly m_Fx As TorveTraFixture

    Public Sub New(fx As TorveTraFixture)
        m_Fx = fx
    End Sub

    <Fact>
    Public Sub Start_InitializesFromCheckFile_AndShowsTabsPerRights()
        ' The shared instance that the fixture's constructor waited on, so initialization has
        ' already run.
        Dim d = DRARODORGlobalsHelper.DRARODOR
        ' All four rights come from the rights.txt that the fixture wrote with each key set to 1.
        Assert.True(d.InstallationComplete And d.AddInAllowed And d.InquiryAllowed And d.NewsletterAllowed And d.ArchiveAllowed)
        Assert.Equal(m_Fx.DrarodorPath, d.LocalPath)
        Dim config = XDocument.Load(Path.Combine(d.AppDataPath, "WelleRex.xml"))
        Assert.Equal("2.2", config.Root.@version)
        ' The fixture wrote only a version 2.2 file with state 1, so the inst_complete attribute
        ' must have been added during startup.
        Assert.Equal("True", config.Root.<drarodor_version>.@inst_complete)
        Assert.True(File.Exists(Path.Combine(d.LocalPath, "Resources", "WelleRexLanguage.xml")))
        Assert.NotNull(m_Fx.App.Session.Categories("in DRARODOR archiviert"))
        Assert.NotNull(m_Fx.App.Session.Categories("für DRARODOR ignoriert"))
        ' Firmenadresse: als Domänenmuster in beide Dateien
        Assert.Equal("*@beispiel-werke.*", File.ReadAllText(Path.Combine(d.LocalPath, "DRARODORArchiv_EmailAddrOwn.ini")))
        ' The pattern comes from OwnAddress: the domain beispiel-werke.test keeps its first label,
        ' which gives "*@beispiel-werke.*".
        Assert.Equal("*@beispiel-werke.*", File.ReadAllText(Path.Combine(d.LocalPath, "DRARODORArchiv_EmailAddrNoAutoDetect.ini")))
        ' Der Prüfaufruf hat seine Datei geschrieben; TorveTra hat sie gelesen und gelöscht.
        Assert.Contains("Textdatei", m_Fx.StandInLog)
        Assert.False(File.Exists(Path.Combine(d.LocalTempPath, "DRARODOROutlookPlugInDRARODORCheck.txt")))
        ' Every designer ribbon is checked: with all rights granted, its first tab and all of its
        ' groups must be visible; the ribbon name labels a failure.
        For Each ribbon In m_Fx.Session.DesignerRibbons
            Assert.True(ribbon.Tabs(0).Visible, ribbon.Name)
            Assert.True(ribbon.AllControls().OfType(Of RibbonGroup)().All(Function(g) g.Visible), ribbon.Name)
        Next
    End Sub
End Class
