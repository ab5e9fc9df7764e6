Imports System.IO
Imports WelleRexServers

''' <summary>
''' Regeln von ProjectManagamentDataHandler gegen den Stand-in der Projektmanagement-API auf 127.0.0.1
''' (der Ablauf über die Maske steht in ProjectManagementJobTests).
''' </summary>
<Collection("DRARODORGlob")>
Public Class ProjectManagementTests
    Implements IDisposable

    ''' <summary>
    ''' A GUID makes the folder unique per test instance; Dispose deletes it again.
    ''' </summary>
    Private ReadOnly m_folder As String = Path.Combine(Path.GetTempPath(), "WelleRexPmTests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_server As ProjectManagementServer

    Public Sub New()
        m_server = New ProjectManagementServer(Path.Combine(m_folder, "server"))
        m_server.State.Users.Add(New PmUser With {.UserName = "mmuster", .Password = "geheim123"})
        ' "offen" has Index 2 and "erledigt" Index 1, so sorting by index lists erledigt first
        ' despite the order of insertion.
        m_server.State.RowGroups.Add(New PmRowGroup With {.Name = "offen", .Title = "Offen", .Index = 2, .ColorId = "C3"})
        m_server.State.RowGroups.Add(New PmRowGroup With {.Name = "erledigt", .Title = "Erledigt", .Index = 1, .ColorId = "C5"})
        m_server.State.Rows.Add(New PmRow With {.Id = 1, .Values = New Dictionary(Of String, String) From {{"groupId", "offen"}, {"subject", "Angebot Meier"}, {"user", "MM"}}})
        m_server.State.NextRowId = 2
        m_server.Start()
    End Sub

    ''' <summary>
    ''' Builds a new handler on each call, logging into the test folder; the password can be
    ''' overridden to test a failed login.
    ''' </summary>
    Private Function Handler(Optional password As String = "geheim123") As ProjectManagamentDataHandler
        Return New ProjectManagamentDataHandler(m_server.BaseUrl, "mmuster", password, Path.Combine(m_folder, "pm.log"))
    End Function

    <Fact>
    Public Sub ExpiredToken_ReadsAgainAfterOneNewLogin()
        ' With a 300 ms token lifetime and a 500 ms sleep, the token from the first read has
        ' expired before ReadRows.
        m_server.TokenLifetime = TimeSpan.FromMilliseconds(300)
        Dim pm = Handler()
        ' Gruppen nach Index sortiert.
        Assert.Equal({"erledigt", "offen"}, pm.ReadRowGroups().rowGroups.Select(Function(g) g.Name))
        Threading.Thread.Sleep(500)

        Dim rows = pm.ReadRows()

        Assert.True(rows.success, rows.errorMsg)
        ' Two logins: one for the group read and exactly one more after expiry, with no repeated
        ' retries.
        Assert.Equal(2, m_server.LoginCount)
    End Sub

    <Fact>
    Public Sub WrongPassword_GivesLoginError_ServerDown_GivesNoText()
        Dim wrong = Handler("falsch123").ReadRowGroups()
        Assert.False(wrong.success)
        ' A refused login gives the login error text followed by a period.
        Assert.Equal(DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorLogin") & ".", wrong.errorMsg)

        ' Binding to port 0 gets a free port from the system; stopping the listener leaves nothing
        ' there, so the connection is refused.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim freePort = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim down = New ProjectManagamentDataHandler($"http://127.0.0.1:{freePort}/", "mmuster", "geheim123", Path.Combine(m_folder, "pm.log")).ReadRowGroups()
        ' Ohne Fehlertext zeigt FrmConnectToProjectManagement FrmFunctionMissing.
        Assert.False(down.success)
        ' A connection failure gives success False with an empty error text, unlike the login
        ' error above.
        Assert.Equal("", down.errorMsg)
    End Sub

    <Fact>
    Public Sub CreateNewRow_SendsValuesAsKeyValueList_UnknownGroupGivesCreateError()
        Dim pm = Handler()
        ' SharedWith holds two user codes, which the handler has to send as one value.
        Dim row As New ProjectManagementRow With {.GroupId = "offen", .Subject = "Lieferung", .User = "MM", .SharedWith = {"AB", "CD"}}

        Assert.True(pm.CreateNewRow(row).success)

        Dim stored = m_server.State.Rows.Last().Values
        Assert.Equal("offen", stored("groupId"))
        Assert.Equal("Lieferung", stored("subject"))
        Assert.Equal("MM", stored("user"))
        ' The server stores the list as a JSON array string.
        Assert.Equal("[""AB"",""CD""]", stored("sharedWith"))

        ' A group id the server does not know makes creation fail with the create error text plus
        ' a period.
        Dim unknown = pm.CreateNewRow(New ProjectManagementRow With {.GroupId = "gibtsnicht", .Subject = "x"})
        Assert.False(unknown.success)
        Assert.Equal(DRARODORGlob.GetResourceString("ui.projectManagementDataHandler.errorCreateRow") & ".", unknown.errorMsg)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is disposed before the folder delete so its files are released; an
        ' IOException is ignored so a locked file does not fail teardown.
        m_server.Dispose()
        Try
            Directory.Delete(m_folder, True)
        Catch ex As IOException
        End Try
    End Sub

End Class
