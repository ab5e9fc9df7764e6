Imports System.Reflection

''' <summary>Regeln, in denen TorveTra von WelleRex abweicht.</summary>
<Collection("TorveTra")>
Public Class RuleTests
    ''' <summary>
    ''' The one fixture shared by every class in the "TorveTra" collection; files changed under its
    ''' DrarodorPath are seen by later tests, so each test puts them back.
    ''' </summary>
    Private ReadOnly m_Fx As TorveTraFixture

    ''' <summary>
    ''' xUnit passes the collection fixture in here; the class never creates one itself.
    ''' </summary>
    Public Sub New(fx As TorveTraFixture)
        m_Fx = fx
    End Sub

    <Fact>
    Public Sub CheckFile_KeyValueLines_GiveOnlyTheGrantedRights_AndNothingWithoutBothPrograms()
        Dim rights = Path.Combine(m_Fx.DrarodorPath, "StandInData", "rights.txt")
        ' The current rights are kept so that the Finally block can restore them whatever an
        ' assertion does.
        Dim granted = File.ReadAllLines(rights)
        ' The flags, language and serverPath are passed by reference; the preset "xx" and the
        ' empty path show that the call itself fills them.
        Dim inst, addIn, inquiry, newsletter, archive As Boolean
        Dim language = "xx"
        Dim serverPath = ""
        Try
            ' Only two keys are granted; the expected {True, True, False, False, True} shows that
            ' a missing key counts as not granted while the installation flag stays set.
            File.WriteAllLines(rights, {"AddInAllowed=1", "ArchiveAllowed=1"})
            Call New DRARODORInstallationChecker().CheckInstallation(inst, addIn, inquiry, newsletter, archive, language, serverPath, "/outlook_layout")
            Assert.Equal({True, True, False, False, True}, {inst, addIn, inquiry, newsletter, archive})
            Assert.Equal("de", language)
            Assert.Equal(Path.Combine(m_Fx.DrarodorPath, "StandInData", "Server"), serverPath)

            File.WriteAllLines(rights, granted)
            ' With all rights restored, moving this executable aside is enough to turn every flag
            ' off and clear serverPath.
            File.Move(Path.Combine(m_Fx.DrarodorPath, "DRARODORAnfrageEmail.exe"), Path.Combine(m_Fx.DrarodorPath, "DRARODORAnfrageEmail.bak"))
            Call New DRARODORInstallationChecker().CheckInstallation(inst, addIn, inquiry, newsletter, archive, language, serverPath, "/outlook_layout")
            Assert.Equal({False, False, False, False, False}, {inst, addIn, inquiry, newsletter, archive})
            Assert.Equal("", serverPath)
        Finally
            File.WriteAllLines(rights, granted)
            ' The move back runs only when the .bak exists, so a failure before the rename leaves
            ' nothing to move.
            If File.Exists(Path.Combine(m_Fx.DrarodorPath, "DRARODORAnfrageEmail.bak")) Then
                File.Move(Path.Combine(m_Fx.DrarodorPath, "DRARODORAnfrageEmail.bak"), Path.Combine(m_Fx.DrarodorPath, "DRARODORAnfrageEmail.exe"))
            End If
        End Try
    End Sub

    <Fact>
    Public Sub CheckFunctionAvailible_BasicActionsNeedTheInstallation_OthersTheirRight()
        ' A fresh instance rather than the shared one, so the private fields set here cannot leak
        ' into the fixture's state.
        Dim g As New DRARODORGlobals()
        ' Writes a private instance field by name through reflection; a misspelt name makes
        ' GetField return Nothing, and SetValue then throws.
        Dim setField = Sub(name As String, value As Boolean) GetType(DRARODORGlobals).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(g, value)
        setField("m_InstallationComplete", True)
        setField("m_NewsletterAllowed", True)
        Assert.True(g.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_CallInfo, True))
        Assert.True(g.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_AddBoilerPlateText, True))
        Assert.True(g.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_SendNewsletter, True))
        Assert.False(g.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_SendInquiry, True))
        Assert.False(g.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_Archive, True))
        ' With the installation flag cleared, even a granted archive right gives False.
        setField("m_InstallationComplete", False)
        setField("m_ArchiveAllowed", True)
        Assert.False(g.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_CallInfo, True))
        Assert.False(g.CheckFunctionAvailible(DRARODORGlobals.COAAction.COA_FT_Archive, True))
    End Sub

    <Fact>
    Public Sub OwnAddressIni_PublicProviderAddressIsKeptAsEntered()
        Dim ini = Path.Combine(m_Fx.DrarodorPath, "DRARODORArchiv_EmailAddrOwn.ini")
        Dim noAuto = Path.Combine(m_Fx.DrarodorPath, "DRARODORArchiv_EmailAddrNoAutoDetect.ini")
        Dim before = {File.ReadAllText(ini), File.ReadAllText(noAuto)}
        ' A private method reached through reflection and invoked on the shared instance, so it
        ' writes the fixture's real ini files; both are saved above and restored below.
        Dim write = GetType(DRARODORGlobals).GetMethod("WriteEmailAddressSettings", BindingFlags.NonPublic Or BindingFlags.Instance)
        Try
            write.Invoke(DRARODORGlobalsHelper.DRARODOR, {"k.weber@gmx.de"})
            Assert.Equal("k.weber@gmx.de", File.ReadAllText(ini))
            ' A company address is cut down to its first domain label between wildcards:
            ' "werk.co.uk" becomes "*@werk.*", while the provider address above is written
            ' unchanged.
            write.Invoke(DRARODORGlobalsHelper.DRARODOR, {"vertrieb@werk.co.uk"})
            Assert.Equal("*@werk.*", File.ReadAllText(ini))
        Finally
            File.WriteAllText(ini, before(0))
            File.WriteAllText(noAuto, before(1))
        End Try
    End Sub
End Class
