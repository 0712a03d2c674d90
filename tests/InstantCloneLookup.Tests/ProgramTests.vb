Imports Instant_Clone_Lookup
Imports Instant_Clone_Lookup.My

''' <summary>Start, About, Exit and the messages for empty addresses.</summary>
<Collection("program")>
Public Class ProgramTests

    ''' <summary>
    ''' The Collection("program") attribute makes these tests run one at a time, which matters
    ''' because they change process-wide state such as ServicePointManager. The Harness is given the
    ''' stored value, and atrustedcerts is expected to hold it split at each "|": "AB12|CD34" gives
    ''' two entries and "AB12" gives one.
    ''' </summary>
    <Theory>
    <InlineData("AB12|CD34", New String() {"AB12", "CD34"})>
    <InlineData("AB12", New String() {"AB12"})>
    Public Sub StartShowsTheWindowAndLoadsTheStoredThumbprints(stored As String, expected As String())
        Using h As New Harness(stored:=stored)
            Assert.Equal(expected, Form1.atrustedcerts.ToArray())
            ' Start is expected to leave both TLS 1.1 and TLS 1.2 enabled as combined flags.
            Assert.Equal(Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12, Net.ServicePointManager.SecurityProtocol)
            Assert.Equal({"File", "Options"}, h.Form.MenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
            Assert.Equal(10, h.Form.ICImageList.Images.Count)
            ' And does not short-circuit, so both the menu check and bshowalldcs are read; showing
            ' every data center is on by default.
            Assert.True(h.Form.ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.Checked And h.Form.bshowalldcs)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyAddressesAreRefusedWithAMessage()
        Using h As New Harness()
            ' Both buttons are clicked with their address boxes empty, so each one only adds a
            ' message.
            h.Form.cmdRefreshApps.PerformClick()
            h.Form.cmdconnectvc.PerformClick()
            Assert.Equal({"No Server Specified: Please enter the address to a Connection Server", "No VC Entered: Please enter the Virtual Center you want to connect to"}, h.Messages)
            ' Timer1 staying off shows that the empty address stopped the refresh from starting.
            Assert.False(h.Form.Timer1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndExitAsksFirst()
        Using h As New Harness()
            h.Form.AboutToolStripMenuItem.PerformClick()
            ' The answer is set before Exit is clicked so that it becomes the reply to the
            ' confirmation box; the form is still visible afterwards, so this answer does not
            ' close it.
            h.Answer = 1
            h.Form.ExitToolStripMenuItem.PerformClick()
            Assert.Equal("About: VMware Horizon Instant Clone Lookup Utility" & vbCrLf & "Sam Placeholder - @samplaceholder" & vbCrLf & "Version: " & h.Form.ProductVersion, h.Messages(0))
            Assert.NotEmpty(h.Form.ProductVersion)
            Assert.Equal("Exit?: Are you sure you want to exit?", h.Messages(1))
            Assert.True(h.Form.Visible)
        End Using
    End Sub

End Class
