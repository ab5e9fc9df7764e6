Imports WelleRexServers

''' <summary>
''' CRM-Aufruf über die Pipe "drarodor.crm.&lt;Benutzer&gt;" gegen den CRM-Stand-in.
''' </summary>
<Collection("DRARODORGlob")>
Public Class CrmPipeTests

    <Fact>
    Public Sub CallCrmByMailAddress_OpensKnownContact_UnknownGivesFalse_NoPipeNotAvailable()
        Using crm As New CrmPipeServer()
            crm.AddContact("anna.berg@kunde.de", "Anna Berg", "Berg GmbH")
            crm.Start()

            Assert.True(DRARODORGlob.DrarodorCrmAvailable)
            Assert.True(DRARODORGlob.CallCrmByMailAddress("Anna.Berg@kunde.de"))
            Assert.Equal("Anna Berg", crm.OpenedContacts.Single().Name)

            Assert.False(DRARODORGlob.CallCrmByMailAddress("niemand@kunde.de"))
            Assert.Single(crm.OpenedContacts)
        End Using

        Assert.False(DRARODORGlob.DrarodorCrmAvailable)
    End Sub

End Class
