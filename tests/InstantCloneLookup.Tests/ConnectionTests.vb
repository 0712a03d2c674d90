Imports Instant_Clone_Lookup
Imports Instant_Clone_Lookup.My

''' <summary>Logging in to the Connection Server and the vCenter, and trusting the certificate.</summary>
<Collection("program")>
Public Class ConnectionTests
    Private ReadOnly standins As StandIns

    Public Sub New(standins As StandIns)
        Me.standins = standins
    End Sub

    <Fact>
    Public Sub ConnectionServerLoginKeepsTheSession()
        Using h As New Harness(standins.Thumbprint)
            h.ConnectServer(standins.Server, "LAB\administrator", "Passw0rd!")
            Assert.True(h.Form.bcs)
            Assert.Matches("^[0-9a-f]{32}$", h.Form.csrftoken)
            Assert.Equal(1, h.Form.cookies.Count)
            Assert.True(h.Form.pbvcconn.Visible And Not h.Form.pbvcdc.Visible And Not h.Form.pbvcerror.Visible)
            Assert.True(h.Form.Timer1.Enabled)
            h.Form.getpools()
            ' getpools succeeds only because the cookie and token from the login above are sent
            ' with its query; the order follows the pools in the data file.
            Assert.Equal({"IC-Finance|pool-finance", "IC-HR|pool-hr", "IC-Support|pool-support", "IC-Lab|pool-lab"}, h.Form.apools.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub WrongConnectionServerPasswordShowsTheError()
        Using h As New Harness(standins.Thumbprint)
            h.ConnectServer(standins.Server, "LAB\administrator", "wrong")
            Assert.False(h.Form.bcs)
            Assert.Equal("", h.Form.csrftoken)
            Assert.True(h.Form.pbvcerror.Visible And Not h.Form.pbvcconn.Visible)
            Assert.StartsWith("Login Failed: Unable to log in to " & standins.Server, Assert.Single(h.Messages))
        End Using
    End Sub

    <Fact>
    Public Sub CallsWithoutTheSessionAreRefused()
        Using h As New Harness(standins.Thumbprint)
            ' Only the address is set and no login is made, so the calls below carry no session
            ' cookie.
            h.Form.txtConnServer.Text = standins.Server
            h.Form.getpools()
            h.Form.get_desktops("pool-finance")
            Assert.Empty(h.Form.apools)
            Assert.Empty(h.Form.htmasterandshapshot)
            Assert.Equal({"Error Contacting Connection Server: The remote server returned an error: (401) Unauthorized.",
                          "Error Contacting Connection Server: The remote server returned an error: (401) Unauthorized."}, h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub TrustingTheCertificateStoresItAndTheNextLoginGoesThrough()
        ' No thumbprint is trusted here, so the first login fails with a trust failure and dlgcs
        ' calls getdata, which shows dlgCert.
        Using h As New Harness()
            Dim login = MyProject.Forms.dlgcs, certificate = h.Form.dlgCert
            Dim details As String() = Nothing
            Harness.WhenShown(certificate, Sub()
                                               details = {certificate.lblIssuedBy.Text, certificate.lblIssuedto.Text, certificate.lbl256fp.Text}
                                               certificate.OK_Button.PerformClick()
                                           End Sub)
            Harness.WhenShown(login, Sub()
                                         login.txtuser.Text = "LAB\administrator"
                                         login.txtpw.Text = "Passw0rd!"
                                         ' This first press meets the untrusted certificate; the
                                         ' dlgCert handler above records its labels and presses
                                         ' OK, which stores the thumbprint.
                                         login.OK_Button.PerformClick()
                                         Assert.False(h.Form.bcs)
                                         ' The second press finds the certificate trusted and logs
                                         ' in, which closes the dialog, so the Cancel below runs
                                         ' only if the login failed.
                                         login.OK_Button.PerformClick()
                                         If login.Visible Then login.Cancel_Button.PerformClick()
                                     End Sub)
            h.Form.txtConnServer.Text = standins.Server
            h.Form.cmdRefreshApps.PerformClick()
            Assert.Equal({"Issued By: CN=localhost", "Issued To: CN=localhost", "Thumbprint: " & standins.Thumbprint}, details)
            ' atrustedcerts is read through the class, not the instance, because the harness
            ' clears and fills it that way too.
            Assert.Equal({standins.Thumbprint}, Form1.atrustedcerts.ToArray())
            Assert.Equal(standins.Thumbprint, h.Form.Reg_Read(Harness.Key, "TrustedCerts"))
            Assert.True(h.Form.bcs)
            ' Pump keeps the message loop running until pblock shows and fails the test after 30
            ' seconds.
            h.Pump(Function() h.Form.pblock.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub DecliningTheCertificateStoresNothing()
        Using h As New Harness()
            Dim certificate = h.Form.dlgCert
            ' Pressing Cancel on dlgCert leaves the thumbprint untrusted, so the login keeps
            ' failing and the harness cancels dlgcs.
            Harness.WhenShown(certificate, Sub() certificate.Cancel_Button.PerformClick())
            h.ConnectServer(standins.Server, "LAB\administrator", "Passw0rd!")
            Assert.Empty(Form1.atrustedcerts)
            ' The harness deleted TrustedCerts because no stored value was given, and Reg_Read
            ' reports the missing value as "NO_VALUE".
            Assert.Equal("NO_VALUE", h.Form.Reg_Read(Harness.Key, "TrustedCerts"))
            Assert.False(h.Form.bcs Or h.Form.pblock.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub VirtualCenterLoginConnects()
        Using h As New Harness()
            ' The vCenter stub accepts this address only because it matches the server entry in
            ' the inventory file that StandIns set VIM_INVENTORY to.
            h.ConnectVirtualCenter("vcsa.lab.local", "administrator@vsphere.local", "Passw0rd!")
            Assert.True(h.Form.bvc)
            Assert.NotNull(h.Form.conn)
            Assert.True(h.Form.pbvgood.Visible And Not h.Form.pbvdis.Visible And Not h.Form.pbverror.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedVirtualCenterLoginShowsTheError()
        Using h As New Harness()
            h.ConnectVirtualCenter("vcsa.lab.local", "administrator@vsphere.local", "wrong")
            Assert.False(h.Form.bvc)
            Assert.True(h.Form.pbverror.Visible And Not h.Form.pbvgood.Visible And Not h.Form.pbvdis.Visible)
            ' The stub's Login throws with this message for a wrong password, and dlgvc puts it
            ' after "Unable to connect to" and the server name.
            Assert.Equal("Login Failed: Unable to connect to vcsa.lab.local: Cannot complete login due to an incorrect user name or password.", Assert.Single(h.Messages))
        End Using
    End Sub

    <Fact>
    Public Sub VirtualCenterHelpersReadTheInventory()
        Using h As New Harness()
            h.ConnectVirtualCenter("vcsa.lab.local", "administrator@vsphere.local", "Passw0rd!")
            Dim master = "42001a2b-1c3d-4e5f-8a9b-000000000001"
            Assert.Equal({"DC-East", "DC-West"}, h.Form.get_datacenters().ToArray())
            Assert.Equal({"Cluster-A", "Cluster-C"}, h.Form.get_clusters_by_dc("DC-East").ToArray())
            Assert.Equal({"esx01.lab.local", "esx02.lab.local"}, h.Form.get_hosts_by_cluster("Cluster-A").ToArray())
            ' The host table's values are sorted first because the test cannot rely on the order a
            ' hashtable returns them in.
            Assert.Equal({"esx01.lab.local", "esx02.lab.local"}, h.Form.hthosts.Values.Cast(Of String).OrderBy(Function(n) n))
            Assert.Equal({"cp-parent-9f3b5c7d"}, h.Form.get_parent_byhost("esx02.lab.local").ToArray())
            ' This call and get_templates_byhost are checked only through the tables they fill,
            ' which the next asserts read.
            h.Form.get_replica_byhost("esx01.lab.local")
            Assert.Equal("cp-replica-5d1f0c3a", h.Form.htreplicatoname("42001a2b-1c3d-4e5f-8a9b-000000000021"))
            h.Form.get_templates_byhost("esx01.lab.local", master)
            Assert.Equal("cp-template-2b7c9a1e", h.Form.httemplatemapping(master))
            Assert.Equal("it-1a0b2c3d", h.Form.httemplates("cp-template-1a0b2c3d"))
            ' get_UUID maps a VM name to the instance UUID that the stub copied from the
            ' inventory's instanceUuid.
            Assert.Equal(master, h.Form.get_UUID("Win10-Gold"))
        End Using
    End Sub

End Class
