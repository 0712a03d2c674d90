Imports System.IO
Imports Instant_Clone_Lookup

''' <summary>Populate Data with both sample stand-ins, its options and the tree's controls.</summary>
<Collection("program")>
Public Class TreeTests
    ''' <summary>
    ''' Supplied through the constructor by the test framework; it gives the Server, the Thumbprint
    ''' and the path of the Data file that these tests read and temporarily rewrite.
    ''' </summary>
    Private ReadOnly standins As StandIns

    Public Sub New(standins As StandIns)
        Me.standins = standins
    End Sub

    ''' <summary>
    ''' The five expected lines of one pool whose replica has two parents; each tree level adds two
    ''' spaces (pool at 6, parent at 12), and the spacing must match what Tree returns exactly.
    ''' </summary>
    Private Function Pool(name As String) As String()
        Return {"      IC Pool: " & name & " (Master VM: Win10-Gold)(Snapshot Name: Dec-Patch)",
                "        Template:(Hostname: cp-template-2b7c9a1e) Machine:(it-2b7c9a1e)",
                "          Replica: cp-replica-5d1f0c3a (Datastore: DS-SSD-02)",
                "            Parent: cp-parent-8e2a4b6c (Datastore: DS-SSD-01) (Host: esx01.lab.local)",
                "            Parent: cp-parent-9f3b5c7d (Datastore: DS-SSD-01) (Host: esx02.lab.local)"}
    End Function

    ''' <summary>The virtual center and DC-East, whose Cluster-C holds no pool. IC-Support's replica has
    ''' no parents left and IC-Lab's master has no template yet.</summary>
    Private Function East() As IEnumerable(Of String)
        ' IC-Finance and IC-HR share a master, a snapshot and identical child lines; Cluster-C
        ' ends with the no-pool line that names the server.
        Return {"Virtual Center: vcsa.lab.local", "  Data Center: DC-East", "    Cluster: Cluster-A"}.Concat(Pool("IC-Finance")).Concat(Pool("IC-HR")).Concat(
            {"      IC Pool: IC-Support (Master VM: Win7-Gold)(Snapshot Name: Legacy)",
             "        Template:(Hostname: cp-template-1a0b2c3d) Machine:(it-1a0b2c3d)",
             "          Replica: cp-replica-3c4d5e6f (Datastore: DS-SSD-02)",
             "      IC Pool: IC-Lab (Master VM: Win11-Gold)(Snapshot Name: Pilot)", "        Template:(Hostname: ) Machine:()",
             "    Cluster: Cluster-C", "      No Instant Clone Pools from " & standins.Server & " Found in this Cluster"})
    End Function

    <Fact>
    Public Sub PopulateDrawsEachPoolWithItsTemplateReplicaAndParents()
        ' The fixture's Thumbprint is passed as the stored thumbprint, so the connection to the
        ' sample server is accepted.
        Using h As New Harness(standins.Thumbprint)
            h.Populate(standins.Server)
            ' DC-West has only an empty Cluster-B; it still appears because showing all data
            ' centers is on by default.
            Dim expected = East().Concat(
                {"  Data Center: DC-West", "    Cluster: Cluster-B", "      No Instant Clone Pools from " & standins.Server & " Found in this Cluster"})
            Assert.Equal(expected, h.Tree())
            Assert.Equal({"Finished: Finished Searching"}, h.Messages)
            ' A finished run shows exactly one message and hides PictureBox1.
            Assert.False(h.Form.PictureBox1.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ViewByMasterGroupsPoolsWithTheSameMasterAndSnapshot()
        Using h As New Harness(standins.Thumbprint)
            ' Turning on the master view also clears the show-data-centers option.
            h.Form.ViewByMasterVMSnapshotToolStripMenuItem.PerformClick()
            Assert.False(h.Form.ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.Checked)
            h.Populate(standins.Server)
            ' The pools come in Hashtable order, IC-Finance, IC-Support, IC-HR, IC-Lab, so the pairs interleave.
            Dim expected = Function(snapshot As String) {"Horizon Connection Server: " & standins.Server, "  Master VM: Win10-Gold Snapshot: Dec-Patch",
                                                          "    Instant Clone Pool: IC-Finance", "    Instant Clone Pool: IC-HR",
                                                          "  Master VM: Win7-Gold Snapshot: " & snapshot, "    Instant Clone Pool: IC-Support",
                                                          "  Master VM: Win11-Gold Snapshot: Pilot", "    Instant Clone Pool: IC-Lab"}
            ' In this view each master and snapshot pair becomes a group under the server, with
            ' one line for each pool that uses it.
            Assert.Equal(expected("Legacy"), h.Tree())
            ' IC-Support moves to another snapshot on the server, and Populate shows the new one.
            Dim sample = File.ReadAllText(standins.Data)
            ' The Data file is shared by the whole collection, so Finally restores the original
            ' text even when an assertion fails.
            Try
                File.WriteAllText(standins.Data, sample.Replace("/Base/Legacy", "/Base/Spring"))
                h.Form.cmdPopTree.PerformClick()
                ' cmdPopTree does its work on poptreethread; Pump keeps the test waiting until
                ' that thread has ended, so the tree is read only once it is complete.
                h.Pump(Function() Not h.Form.poptreethread.IsAlive)
                ' Only IC-Support's group changes, to "Win7-Gold Snapshot: Spring".
                Assert.Equal(expected("Spring"), h.Tree())
            Finally
                File.WriteAllText(standins.Data, sample)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub UncheckingShowDatacentersLeavesOutThoseWithoutPools()
        Using h As New Harness(standins.Thumbprint)
            ' This click turns the option off; with it off, DC-West, which has no pools, is
            ' dropped, while Cluster-C's no-pool line stays under DC-East.
            h.Form.ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.PerformClick()
            Assert.True(h.Form.ViewByMasterVMSnapshotToolStripMenuItem.Checked)
            h.Populate(standins.Server)
            Assert.Equal(East(), h.Tree())
            Assert.Equal("Only Showing Datacenters that contain Instant Clone Pools - Go to Options to Change", h.Form.lblstatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExpandAllExpandsAndCollapsesEveryNode()
        Using h As New Harness(standins.Thumbprint)
            h.Populate(standins.Server)
            ' This is a function, so each assertion reads the nodes again after the checkbox
            ' changes; only nodes with children are included, since leaves cannot expand.
            Dim parents = Function() h.Form.TV_IC.Nodes.Cast(Of TreeNode).SelectMany(AddressOf Descendants).Where(Function(n) n.Nodes.Count > 0).ToList()
            ' Setting Checked directly, without a click, is enough to expand the tree.
            h.Form.chkExpandAll.Checked = True
            Assert.All(parents(), Sub(n) Assert.True(n.IsExpanded, n.Text))
            h.Form.chkExpandAll.Checked = False
            Assert.All(parents(), Sub(n) Assert.False(n.IsExpanded, n.Text))
        End Using
    End Sub

    ''' <summary>
    ''' Returns the node first and then all of its descendants, depth first, by recursion.
    ''' </summary>
    Private Shared Function Descendants(node As TreeNode) As IEnumerable(Of TreeNode)
        Return {node}.Concat(node.Nodes.Cast(Of TreeNode).SelectMany(AddressOf Descendants))
    End Function

    <Fact>
    Public Sub CopyValueCopiesTheSelectedNode()
        Using h As New Harness(standins.Thumbprint)
            h.Populate(standins.Server)
            ' The clipboard is seeded first so the test can show that clicking with no node
            ' selected leaves it unchanged.
            Clipboard.SetText("before")
            h.Form.CopyValueToolStripMenuItem.PerformClick()
            Assert.Equal("before", Clipboard.GetText())
            ' This is the first child of the Virtual Center root, which is DC-East; the node's
            ' text is copied without the tree's indentation.
            h.Form.TV_IC.SelectedNode = h.Form.TV_IC.Nodes(0).Nodes(0)
            h.Form.CopyValueToolStripMenuItem.PerformClick()
            Assert.Equal("Data Center: DC-East", Clipboard.GetText())
        End Using
    End Sub

End Class
