' Stand-in for the vCenter client library (VMware.Vim), which is not to be had here. It holds only
' the members that the program calls. The inventory (server name, user, password, datacenters >
' clusters > hosts > VMs) is read from the JSON file named by the VIM_INVENTORY environment variable.
Imports System.Collections.Specialized
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

Namespace VMware.Vim

    Public Interface VimClient
    End Interface

    Public Class VimClientImpl
        Implements VimClient

        Private inventory As Dictionary(Of String, Object)
        Private ReadOnly views As New List(Of EntityViewBase)
        ' Maps each view's MoRef value to the view it stands under.
        Private ReadOnly parents As New Dictionary(Of String, EntityViewBase)
        Private loggedin As Boolean

        ''' <summary>
        ''' Unlike VMware.Vim, whose Connect reaches the server at serviceUrl, this stub reads the
        ''' inventory file named by VIM_INVENTORY and only compares the URL's host and port with the
        ''' inventory's server entry, throwing WebException when they differ; each call also
        ''' rebuilds every view and drops any earlier login.
        ''' </summary>
        Public Function Connect(serviceUrl As String) As ServiceContent
            inventory = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(File.ReadAllText(Environment.GetEnvironmentVariable("VIM_INVENTORY")))
            If New Uri(serviceUrl).Authority <> inventory("server") Then Throw New Net.WebException("Unable to connect to the remote server " & serviceUrl)
            views.Clear()
            parents.Clear()
            loggedin = False
            Load(inventory, Nothing)
            Return New ServiceContent
        End Function

        Public Function Login(username As String, password As String) As UserSession
            If inventory Is Nothing Then Throw New InvalidOperationException("Not connected")
            ' The pair is checked against the user and password in the inventory file, where
            ' VMware.Vim sends them to the server to authenticate.
            If username <> inventory("user") Or password <> inventory("password") Then Throw New UnauthorizedAccessException("Cannot complete login due to an incorrect user name or password.")
            loggedin = True
            Return New UserSession
        End Function

        ''' <summary>
        ''' Every view of viewType below beginEntity (all of them when Nothing) whose properties match
        ''' each filter entry: the property name in any case, the value a regular expression, "*" all.
        ''' </summary>
        Public Function FindEntityViews(viewType As Type, beginEntity As ManagedObjectReference, filter As NameValueCollection, properties As String()) As List(Of EntityViewBase)
            ' The properties argument is ignored here: every view comes back with all its
            ' properties set, where VMware.Vim fills in only the properties named.
            If Not loggedin Then Throw New UnauthorizedAccessException("The session is not authenticated.")
            Dim found As New List(Of EntityViewBase)
            For Each view In views
                If viewType.IsInstanceOfType(view) AndAlso IsBelow(view, beginEntity) AndAlso Matches(view, filter) Then found.Add(view)
            Next
            Return found
        End Function

        Public Function FindEntityView(viewType As Type, beginEntity As ManagedObjectReference, filter As NameValueCollection, properties As String()) As EntityViewBase
            Return FindEntityViews(viewType, beginEntity, filter, properties).FirstOrDefault()
        End Function

        Private Function IsBelow(view As EntityViewBase, beginEntity As ManagedObjectReference) As Boolean
            If beginEntity Is Nothing Then Return True
            While parents.ContainsKey(view.MoRef.Value)
                view = parents(view.MoRef.Value)
                If view.MoRef.Value = beginEntity.Value Then Return True
            End While
            Return False
        End Function

        Private Shared Function Matches(view As EntityViewBase, filter As NameValueCollection) As Boolean
            If filter Is Nothing Then Return True
            For Each key As String In filter
                Dim value = view.GetType().GetProperty(key, BindingFlags.IgnoreCase Or BindingFlags.Public Or BindingFlags.Instance).GetValue(view)
                If filter(key) <> "*" AndAlso Not Regex.IsMatch(CStr(value), filter(key)) Then Return False
            Next
            Return True
        End Function

        ' Adds the datacenters, clusters, hosts and VMs that the node holds, depth first.
        Private Sub Load(node As Dictionary(Of String, Object), parent As EntityViewBase)
            For Each level In {"datacenters", "clusters", "hosts", "vms"}
                If Not node.ContainsKey(level) Then Continue For
                For Each child As Dictionary(Of String, Object) In node(level)
                    Dim view As EntityViewBase
                    Select Case level
                        Case "datacenters" : view = New Datacenter
                        Case "clusters" : view = New ClusterComputeResource
                        Case "hosts" : view = New HostSystem
                        Case Else : view = NewVirtualMachine(child, parent)
                    End Select
                    view.Name = child("name")
                    view.MoRef = New ManagedObjectReference With {.Type = view.GetType().Name, .Value = level.TrimEnd("s"c) & "-" & (views.Count + 1)}
                    views.Add(view)
                    If parent IsNot Nothing Then parents.Add(view.MoRef.Value, parent)
                    Load(child, view)
                Next
            Next
        End Sub

        Private Shared Function NewVirtualMachine(node As Dictionary(Of String, Object), host As EntityViewBase) As VirtualMachine
            Dim vm As New VirtualMachine
            vm.Runtime.Host = host.MoRef
            vm.Config.InstanceUuid = node("instanceUuid")
            Dim extra As New List(Of OptionValue)
            If node.ContainsKey("extraConfig") Then
                For Each pair As KeyValuePair(Of String, Object) In node("extraConfig")
                    extra.Add(New OptionValue With {.Key = pair.Key, .Value = pair.Value})
                Next
            End If
            vm.Config.ExtraConfig = extra.ToArray()
            Dim datastores As New List(Of VirtualMachineConfigInfoDatastoreUrlPair)
            For Each datastore In node("datastores")
                datastores.Add(New VirtualMachineConfigInfoDatastoreUrlPair With {.Name = datastore})
            Next
            vm.Config.DatastoreUrl = datastores.ToArray()
            Return vm
        End Function
    End Class

    Public Class ServiceContent
    End Class

    Public Class UserSession
    End Class

    Public Class ManagedObjectReference
        Public Property Type As String
        Public Property Value As String

        Public Overrides Function ToString() As String
            Return Type & "-" & Value
        End Function
    End Class

    Public Class EntityViewBase
        Public Property MoRef As ManagedObjectReference
        Public Property Name As String
    End Class

    Public Class Datacenter
        Inherits EntityViewBase
    End Class

    Public Class ClusterComputeResource
        Inherits EntityViewBase
    End Class

    Public Class HostSystem
        Inherits EntityViewBase
    End Class

    Public Class VirtualMachine
        Inherits EntityViewBase
        Public Property Config As New VirtualMachineConfigInfo
        Public Property Runtime As New VirtualMachineRuntimeInfo
    End Class

    Public Class VirtualMachineConfigInfo
        Public Property InstanceUuid As String
        Public Property ExtraConfig As OptionValue()
        Public Property DatastoreUrl As VirtualMachineConfigInfoDatastoreUrlPair()
    End Class

    Public Class VirtualMachineConfigInfoDatastoreUrlPair
        Public Property Name As String
    End Class

    Public Class VirtualMachineRuntimeInfo
        Public Property Host As ManagedObjectReference
    End Class

    Public Class OptionValue
        Public Property Key As String
        Public Property Value As Object
    End Class

End Namespace
