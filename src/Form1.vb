' Builds a tree that links Horizon instant-clone desktop pools to vCenter objects: each pool's
' master VM and snapshot, and the template, replica and parent VMs found on that pool's cluster
' hosts. Pool data comes from Connection Server REST calls made through getdata, which parses the
' JSON into shared form fields such as apools, htuuid, hticclustername, htmasterandshapshot and
' adesktops. vCenter data comes from vimclient FindEntityView and FindEntityViews searches by
' name, datacenter, cluster and host. cmdPopTree_Click fills the pool tables on the UI thread and
' then starts poptree on a worker thread, which adds tree nodes through Invoke. Trusted server
' certificates are a list of thumbprints, stored in the current user's registry as one pipe-joined
' string, read at load and checked by the TLS callback.
Imports VMware.Vim
Imports System.Security.Cryptography.X509Certificates
Imports System.Net
Imports System.Web.Script.Serialization
Imports System.IO


''' <summary>
''' VMWare Horizon View Cloned VM to Master VM and Snapshot Tool
''' </summary>
Partial Public Class Form1
    ''' <summary>
    ''' vSphere client behind every FindEntityView and FindEntityViews call in this form; poptree
    ''' and the lookup helpers need it connected before they run.
    ''' </summary>
    Public vimclient As New VimClientImpl
    Public cclient As VimClient
    Public conn As ServiceContent
    Public us As New UserSession
    Public htparent As New Hashtable
    ''' <summary>
    ''' Shared so that every Form1 reads the same list. It holds hex thumbprints in the form
    ''' GetCertHashString returns.
    ''' </summary>
    Public Shared atrustedcerts As New ArrayList
    ''' <summary>
    ''' Entries have the form "poolname|poolid", one for each instant-clone pool that getdata's
    ''' "Pools" branch finds; callers split on the pipe and read index 0 and index 1.
    ''' </summary>
    Public apools As New ArrayList
    ''' <summary>
    ''' Machine names of a single pool, cleared and refilled by each "DesktopByPool" response, so it
    ''' only ever holds the pool that was queried last.
    ''' </summary>
    Public adesktops As New ArrayList
    Private nitem As New ListViewItem
    ''' <summary>
    ''' vCenter address copied from txtvc just before dlgvc is shown.
    ''' </summary>
    Public svc As String = ""
    Public sparentvm As String = ""
    ''' <summary>
    ''' Pool name to the instance UUID of that pool's master VM, as returned by get_UUID; the value
    ''' is Nothing when no VM of that name is found.
    ''' </summary>
    Public htuuid As New Hashtable
    Public sparentsnapshot As String = ""
    Public stemplate As String = ""
    ''' <summary>
    ''' "replicaUUID|datastore" strings for the replicas that the current pool's desktops point to,
    ''' filled by return_desktop and cleared for each pool.
    ''' </summary>
    Public areplica As New ArrayList
    Public aparents As New ArrayList
    ''' <summary>
    ''' Names of the parent VMs on the current cluster's hosts; poptree uses it both to look up
    ''' parents for each pool and to list orphans.
    ''' </summary>
    Public alistofparents As New ArrayList
    ''' <summary>
    ''' Replica VMs found on the cluster's hosts; entries matched to a pool are removed, so whatever
    ''' remains is listed as an orphan.
    ''' </summary>
    Public alistofreplicas As New ArrayList
    ''' <summary>
    ''' Template VM names seen for the cluster; a template mapped to a pool is removed, so the
    ''' remaining names are listed as orphans.
    ''' </summary>
    Public alistoftemplates As New ArrayList
    ''' <summary>
    ''' Template UUIDs read from the current pool's desktops.
    ''' </summary>
    Public atemplate As New ArrayList
    ''' <summary>
    ''' Host MoRef string to host name, filled by get_hosts_by_cluster and used to print parent host
    ''' names.
    ''' </summary>
    Public hthosts As New Hashtable
    Public htparents As New Hashtable
    ''' <summary>
    ''' Replica UUID to a list of "parentname|hostref|datastore" strings, built by
    ''' get_parent_VM_Details and read when parent nodes are drawn.
    ''' </summary>
    Public dicparents As New Dictionary(Of String, ArrayList)
    Public htclusters As New Hashtable
    Public htdcs As New Hashtable
    Public dichosts As New Dictionary(Of String, ArrayList)
    Public htclustername As New Hashtable
    ''' <summary>
    ''' Pool name to the last segment of the pool's hostOrClusterPath. poptree compares this with
    ''' cluster names to decide which cluster a pool belongs to.
    ''' </summary>
    Public hticclustername As New Hashtable
    Public htlistofparents As New Hashtable
    Public adcs As New ArrayList
    ''' <summary>
    ''' Template VM name to the value of its guestinfo.hostName setting, or an empty string when the
    ''' VM has no such key.
    ''' </summary>
    Public httemplates As New Hashtable
    ''' <summary>
    ''' Worker thread that runs poptree, so that the vCenter walk does not block the UI thread.
    ''' </summary>
    Public poptreethread As Threading.Thread
    ''' <summary>
    ''' bcs and bvc both have to be True before Timer1_Tick enables cmdPopTree.
    ''' </summary>
    Public bcs As Boolean = False
    Public bvc As Boolean = False
    ''' <summary>
    ''' When False, a datacenter with no matched pool is removed from the tree.
    ''' </summary>
    Public bshowalldcs As Boolean = False
    ''' <summary>
    ''' Master VM UUID to the name of the first template whose metadata names that master; it is
    ''' cleared for each pool.
    ''' </summary>
    Public httemplatemapping As New Hashtable
    ''' <summary>
    ''' Switches poptree into the master VM and snapshot view, which builds its tree and returns
    ''' early.
    ''' </summary>
    Public bviewbymastersnap As Boolean = False
    ''' <summary>
    ''' Pool name to "mastervm|snapshot", where each part is the last segment of its REST path.
    ''' </summary>
    Public htmasterandshapshot As New Hashtable
    Public sthevcs As String = ""
    Public bcurrentuser As Boolean = False
    Public scsuser As String = ""
    Public scspw As String = ""
    ''' <summary>
    ''' Replica instance UUID to replica VM name, cleared at the start of each poptree run and
    ''' refilled by get_replica_byhost.
    ''' </summary>
    Public htreplicatoname As New Hashtable
    ''' <summary>
    ''' Thumbprint of the last certificate the TLS callback saw; getdata appends it to the trusted
    ''' list when the user accepts the dialog.
    ''' </summary>
    Public scerthash As String = ""
    ''' <summary>
    ''' The certificate dialog that getdata shows. The callback fills this form's own instance, as
    ''' the default instance is made anew on the thread that the callback runs on.
    ''' </summary>
    Public dlgCert As New dlgCert
    Public ssession As String = ""
    ''' <summary>
    ''' One container is shared by every request, so cookies the server sets on one getdata call are
    ''' sent again on the next.
    ''' </summary>
    Public cookies As New CookieContainer
    ''' <summary>
    ''' Sent as the CSRFToken header on every getdata request.
    ''' </summary>
    Public csrftoken As String = ""
    Public horizonserver As String = ""
    Public theuri As Uri
    ''' <summary>
    ''' Pool id that getdata puts into the "DesktopByPool" filter body; it must be set before that
    ''' call.
    ''' </summary>
    Public spoolid As String = ""


    ''' <summary>
    ''' Loads form.  Checks registry for previously stored certs.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        lblstatus.Text = ""
        ' ServicePointManager is process-wide, so this limits every later HTTPS connection in the
        ' process to TLS 1.1 or 1.2.
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls11 _
            Or Net.SecurityProtocolType.Tls12
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Font

        ' Creates the tool's key under the current user if it is missing, because Reg_Read and
        ' Reg_Write only open it and would fail without it.
        If reg_key_exists("Software\VMware Flings\Horizon Instant Clone Lookup") = False Then
            Try
                Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\VMware Flings\Horizon Instant Clone Lookup")
            Catch ex As Exception
                MessageBox.Show("Error: " & ex.Message)
            End Try

        End If
        '
        '  Check trusted certs
        '
        If Reg_Read("Software\VMware Flings\Horizon Instant Clone Lookup", "TrustedCerts") <> "NO_VALUE" Then
            ' Reg_Read returns "NO_VALUE" for a missing value and "ERROR" on failure. Any other
            ' text is one or more thumbprints joined by "|", so a value holding two thumbprints
            ' separated by one pipe yields two entries.
            Dim scerts As String = Reg_Read("Software\VMware Flings\Horizon Instant Clone Lookup", "TrustedCerts")
            If InStr(scerts, "|") > 0 Then
                Dim acerts() = Split(scerts, "|")
                For Each scert In acerts
                    atrustedcerts.Add(scert)
                Next
            Else
                ' Without a pipe, the whole stored string is a single thumbprint.
                atrustedcerts.Add(scerts)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Return registry string value
    ''' </summary>
    ''' <param name="spath"></param>
    ''' <param name="sname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Reg_Read(spath As String, sname As String) As String
        ' Opens the key with write access. If the key is missing, OpenSubKey gives Nothing,
        ' GetValue throws, and the catch shows the message and returns "ERROR".
        Try
            Dim regmykey As Microsoft.Win32.RegistryKey
            regmykey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(spath, True)
            Dim sa As String = CStr(regmykey.GetValue(sname))
            ' VB treats Nothing and an empty string as equal here, so a missing value and an empty
            ' stored value both give "NO_VALUE".
            If sa = Nothing Then
                Return "NO_VALUE"
            End If
            Return sa
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
            Return "ERROR"
        End Try

    End Function
    ''' <summary>
    ''' Perform an HTTP/S request and process the returned JSON
    ''' </summary>
    ''' <param name="uri"></param>
    ''' <param name="contentType"></param>
    ''' <param name="method"></param>
    ''' <param name="thequery"></param>
    ''' <remarks></remarks>
    Public Sub getdata(ByVal uri As Uri, ByVal contentType As String, ByVal method As String, ByVal thequery As String)
        ' Sends one request and uses thequery to choose both the request body and how the JSON
        ' response is stored. Queries that match no branch, such as "DQ", are sent and their
        ' response is read and discarded.
        Dim textData As String = ""
        Try

            ' WebRequest.Create returns a WebRequest; assigning it narrows the result to
            ' HttpWebRequest, which is what http and https URIs produce.
            Dim request As HttpWebRequest = WebRequest.Create(uri)
            request.ContentType = contentType
            request.Method = method
            ' Reusing the form's container keeps the session cookies and the CSRF token working
            ' together across calls.
            request.CookieContainer = Me.cookies
            request.Accept = "application/json"
            request.Headers.Add("CSRFToken:" & csrftoken)
            ' The callback is set on this request only. When it returns False, GetRequestStream or
            ' GetResponse throws a WebException with status TrustFailure, which the catch below
            ' handles.
            request.ServerCertificateValidationCallback = AddressOf ServerCertificateValidationCallback
            ' Only "DesktopByPool" sends a body; every other query goes out without one.
            Select Case thequery
                Case "DesktopByPool"
                    ' A query-service create body that filters MachineDetailsView on
                    ' desktopData.id equal to spoolid. spoolid is inserted into the JSON string as
                    ' it is, without escaping.
                    Dim postDesktops As String = "{""entityType"":""MachineDetailsView"",""queryEntityType"":""MachineDetailsView"",""sortDescending"":false,""startingOffset"":0,""filter"":{""type"":""Equals"",""memberName"":""desktopData.id"",""value"":""" & spoolid & """}}"
                    Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(postDesktops)
                    ' ContentLength is the UTF-8 byte count of the body, which can be larger than
                    ' its character count.
                    request.ContentLength = byteArray.Length
                    Dim webpageStream = request.GetRequestStream()
                    webpageStream.Write(byteArray, 0, byteArray.Length)
                    webpageStream.Close()
            End Select


            ' For HttpWebRequest, GetResponse throws a WebException on a non-success HTTP status,
            ' so the branches below only see successful responses.
            Dim responseStream As Stream = request.GetResponse().GetResponseStream()
            Dim reader As StreamReader = New StreamReader(responseStream)
            textData = reader.ReadToEnd()
            reader.Close()
            Dim javascriptSerializer As JavaScriptSerializer = New JavaScriptSerializer()
            Select Case thequery
                Case "DesktopByPool"
                    ' The response is a single JSON object. Wrapping it in brackets lets it
                    ' deserialize as a one-element list, so {"id":"q","results":[...]} becomes a
                    ' list whose item 0 is that object.
                    Dim alltext As String = "[" & textData & "]"
                    Dim alldesktops As List(Of Horizon.machinedata) = javascriptSerializer.Deserialize(alltext, GetType(List(Of Horizon.machinedata)))
                    adesktops.Clear()
                    ' With no results, Count - 1 is -1, the loop does not run and adesktops stays
                    ' empty.
                    For i = 0 To alldesktops(0).results.Count - 1
                        adesktops.Add(alldesktops(0).results(i).data.name)
                    Next
                    Dim id As String = alldesktops(0).id
                    ' Releases the server-side query by its id once its results are read. The
                    ' nested getdata call uses "DQ", so its response is ignored.
                    Dim uri1 As Uri = New Uri("https://" & txtConnServer.Text & "/view-vlsi/rest/v1/queryservice/delete?id=" & id)
                    getdata(uri1, "application/json", "GET", "DQ")
                Case "VC"
                    MsgBox(textData)
                    Dim alltext As String = "[" & textData & "]"
                    Dim vcs As List(Of Horizon.VC) = javascriptSerializer.Deserialize(alltext, GetType(List(Of Horizon.VC)))
                Case "Pools"
                    Dim alltext As String = "[" & textData & "]"
                    Dim pools As List(Of Horizon.desktop_pools) = javascriptSerializer.Deserialize(alltext, GetType(List(Of Horizon.desktop_pools)))
                    For i = 0 To pools(0).results.Count - 1
                        ' Only pools whose source is INSTANT_CLONE_ENGINE are kept. apools is not
                        ' cleared here; cmdPopTree_Click clears it before it calls getpools.
                        If pools(0).results(i).desktopSummaryData.source = "INSTANT_CLONE_ENGINE" Then
                            apools.Add(pools(0).results(i).desktopSummaryData.name & "|" & pools(0).results(i).ID)
                        End If
                    Next
                Case "Desktops"
                    Dim alltext As String = "[" & textData & "]"
                    Dim thedesktop As List(Of Horizon.Pool_IC) = javascriptSerializer.Deserialize(alltext, GetType(List(Of Horizon.Pool_IC)))
                    ' Pool details come back as one object; the name is used as the key in the
                    ' three per-pool tables below.
                    Dim pname As String = thedesktop(0).base.name
                    Dim parentvmpath As String = thedesktop(0).automatedDesktopData.virtualCenterNamesData.parentVmPath
                    Dim snappath As String = thedesktop(0).automatedDesktopData.virtualCenterNamesData.snapshotPath
                    Dim datacenterPath As String = thedesktop(0).automatedDesktopData.virtualCenterNamesData.datacenterPath
                    ' For example, a path "/DC1/host/ClusterA" splits into segments ending in
                    ' "ClusterA", and that last segment is stored as the pool's cluster name.
                    Dim ahostpath = Split(thedesktop(0).automatedDesktopData.virtualCenterNamesData.hostOrClusterPath, "/")
                    Dim hostpathsize As Integer = ahostpath.Length - 1
                    Dim aparentvmpath() = Split(parentvmpath, "/")
                    Dim parentvmpathsize As Integer = aparentvmpath.Length - 1
                    ' Keeps only the VM name, for example "Win10" from "/DC1/vm/Gold/Win10",
                    ' because get_UUID searches vCenter by name.
                    parentvmpath = aparentvmpath(parentvmpathsize)
                    ' A vCenter lookup made while a REST response is being handled, so vimclient
                    ' must already be connected when pools are read.
                    Dim uuid As String = get_UUID(parentvmpath)
                    If Not htuuid.Contains(pname) Then htuuid.Add(pname, uuid)
                    Dim asnappath = Split(snappath, "/")
                    Dim snappathsize As Integer = asnappath.Length - 1
                    ' The snapshot name is likewise only the last path segment.
                    snappath = asnappath(snappathsize)
                    ' The tables are keyed by pool name, and the first value wins. cmdPopTree_Click
                    ' clears htuuid, hticclustername and htmasterandshapshot before it reads the
                    ' pools again.
                    If Not hticclustername.Contains(pname) Then hticclustername.Add(pname, ahostpath(hostpathsize))
                    If Not htmasterandshapshot.ContainsKey(pname) Then htmasterandshapshot.Add(pname, parentvmpath & "|" & snappath)
            End Select


        Catch ex As System.Net.WebException
            ' TrustFailure shows the certificate. Any other WebException, including a non-success
            ' HTTP status thrown by GetResponse, is shown in a message. The failed request is not
            ' retried; the user must repeat the action once the certificate is accepted.
            If ex.Status = Net.WebExceptionStatus.TrustFailure Then
                ' The dialog's labels were filled by the TLS callback during the failed request,
                ' so it shows the certificate that was just rejected.
                dlgCert.ShowDialog()
                If dlgCert.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    ' atrustedcerts is Shared, so other Form1 instances see the newly accepted
                    ' thumbprint at once.
                    atrustedcerts.Add(scerthash)
                    '
                    'Write this to the registry
                    '
                    Dim sc As String = ""
                    ' Re-joins the whole list with "|" in the same layout that Form1_Load splits.
                    ' For example, two entries A and B are stored as "A|B".
                    If atrustedcerts.Count > 0 Then
                        For Each a In atrustedcerts
                            If sc = "" Then sc = a Else sc = sc & "|" & a
                        Next
                        Reg_Write("Software\VMware Flings\Horizon Instant Clone Lookup", "TrustedCerts", sc)
                    Else
                        Reg_Write("Software\VMware Flings\Horizon Instant Clone Lookupc", "TrustedCerts", scerthash)
                    End If

                Else
                    ' ex.Status is an enum, so MsgBox shows its numeric value.
                    MsgBox(ex.Status)
                    Exit Sub
                End If
            Else
                ' Invoke is needed because getdata also runs on the poptree thread; called from
                ' the UI thread it runs the message box directly.
                Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Contacting Connection Server"))
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Determine if a registry key exists
    ''' </summary>
    ''' <param name="spath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function reg_key_exists(spath As String) As Boolean
        ' Opens the key read-only and reports only whether it exists.
        Dim regmykey As Microsoft.Win32.RegistryKey

        regmykey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(spath, False)

        If regmykey Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Write a new registry string value
    ''' </summary>
    ''' <param name="spath"></param>
    ''' <param name="sname"></param>
    ''' <param name="svalue"></param>
    ''' <remarks></remarks>
    Sub Reg_Write(spath As String, sname As String, svalue As String)
        ' Opens the key with write access. A missing key gives Nothing, so SetValue throws and the
        ' error is only shown in a message.
        Try
            Dim regmykey As Microsoft.Win32.RegistryKey
            regmykey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(spath, True)
            regmykey.SetValue(sname, svalue)
            regmykey.Close()
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Error:  " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Security Callback for Self Signed Certs
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="certificate"></param>
    ''' <param name="chain"></param>
    ''' <param name="sslPolicyErrors"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overloads Function ServerCertificateValidationCallback(ByVal sender As Object, ByVal certificate As X509Certificate2, ByVal chain As X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        ' The thumbprint is saved before any check so that getdata can store it if the user
        ' accepts the certificate in dlgCert. The callback is bound to the form that made the
        ' request, so it reaches this form's field whichever thread it runs on.
        scerthash = certificate.GetCertHashString
        ' CDate parses the expiry string using the current culture. An expired certificate shows a
        ' message and leaves the function with its default False, which rejects the connection.
        If CDate(certificate.GetExpirationDateString) < Now Then
            MsgBox("Certificate has expired on " & certificate.GetExpirationDateString, MsgBoxStyle.Exclamation, "Certificate Has Expired")
            Exit Function
        End If

        ' With no stored thumbprints, the labels are filled and the certificate is rejected, so a
        ' certificate that has not expired always goes through dlgCert the first time.
        If Form1.atrustedcerts.Count = 0 Then
            dlgCert.lblIssuedBy.Text = "Issued By: " & certificate.Issuer
            dlgCert.lblIssuedto.Text = "Issued To: " & certificate.Subject
            dlgCert.lblsn.Text = "Serial Number: " & certificate.GetSerialNumberString
            dlgCert.lblvalidfrom.Text = "Valid from " & certificate.GetEffectiveDateString & " to " & certificate.GetExpirationDateString
            dlgCert.lbl256fp.Text = "Thumbprint: " & certificate.Thumbprint
            dlgCert.lblCertError.Text = "Certificate Errors: " & sslPolicyErrors.ToString
            Return False
        End If
        '
        'Check to see if we already have this cert
        '
        Dim sthumb As String = certificate.GetCertHashString()


        ' A stored thumbprint equal to this one accepts the certificate whatever sslPolicyErrors
        ' holds, and the pblock icon lets the user view its details.
        For Each strustedcert As String In Form1.atrustedcerts
            If strustedcert = sthumb Then
                dlgCert.lblIssuedBy.Text = "Issued By: " & certificate.Issuer
                dlgCert.lblIssuedto.Text = "Issued To: " & certificate.Subject
                dlgCert.lblsn.Text = "Serial Number: " & certificate.GetSerialNumberString
                dlgCert.lblvalidfrom.Text = "Valid from " & certificate.GetEffectiveDateString & " to " & certificate.GetExpirationDateString
                dlgCert.lbl256fp.Text = "Thumbprint: " & certificate.Thumbprint
                dlgCert.lblCertError.Text = "Certificate Errors: " & sslPolicyErrors.ToString
                ' The callback runs on another thread: the icon is shown on the UI thread, which
                ' may be waiting on this request, so without waiting for it.
                pblock.BeginInvoke(Sub() pblock.Visible = True)
                Return True
            End If

        Next


        ' No stored thumbprint matched, so the labels are filled for the dialog and the connection
        ' is rejected.
        dlgCert.lblIssuedBy.Text = "Issued By: " & certificate.Issuer
        dlgCert.lblIssuedto.Text = "Issued To: " & certificate.Subject
        dlgCert.lblsn.Text = "Serial Number: " & certificate.GetSerialNumberString
        dlgCert.lblvalidfrom.Text = "Valid from " & certificate.GetEffectiveDateString & " to " & certificate.GetExpirationDateString
        dlgCert.lbl256fp.Text = "Thumbprint: " & certificate.Thumbprint
        dlgCert.lblCertError.Text = "Certificate Errors: " & sslPolicyErrors.ToString
        Return False
    End Function

    ''' <summary>
    ''' Copies the subtree under node into xNode depth-first. Each child becomes an element with a
    ''' Caption attribute that holds its text.
    ''' </summary>
    Private Sub LoopChildren(ByVal node As TreeNode, ByVal xNode As Xml.XmlNode)
        Dim childTN As TreeNode
        Dim sname As String = ""
        For Each childTN In node.Nodes

            Dim xElem As Xml.XmlElement = xNode.OwnerDocument.CreateElement(sname)
            xElem.SetAttribute("Caption", childTN.Text)
            '
            'TAKE THE RETURN VALUE OF AppendChild() AND
            'USE THAT TO POINT TO OUR XELEMENT IN THE
            'XMLDOC...THEN WE CAN APPEND CHILD NODES TO
            'THE ELEMENT AS NECCESARY
            '
            Dim xStoreElem As Xml.XmlElement
            xStoreElem = xNode.AppendChild(xElem)
            ' GetNodeCount(False) counts only direct children, so recursion goes down one level at
            ' a time.
            If childTN.GetNodeCount(False) > 0 Then
                'THIS NODE HAS CHILDREN TOO!
                'RECURSE TO GRAB ALL CHILDREN...YAY!
                LoopChildren(childTN, xStoreElem)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Pop Grid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdRefreshApps_Click(sender As Object, e As EventArgs) Handles cmdRefreshApps.Click

        ' Both the address check and horizonserver are needed before dlgcs opens.
        If txtConnServer.Text = "" Then
            MsgBox("Please enter the address to a Connection Server", MsgBoxStyle.Information, "No Server Specified")
            Exit Sub
        End If

        horizonserver = txtConnServer.Text
        ' Starts the polling that enables cmdPopTree once bcs and bvc are both True.
        Timer1.Enabled = True
        ' Shown modally, so this handler waits until the dialog closes.
        dlgcs.ShowDialog()

    End Sub

    Sub pop_parents()
        '
        ' Consolidate all parents here.  This will help determine if we have parents without replicas.
        '
        Try
            ' Cleared first so that each call rebuilds the name-to-host table.
            htlistofparents.Clear()
            Dim namefilter As New Specialized.NameValueCollection
            namefilter.Add("name", "cp-parent")
            Dim vms As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(VirtualMachine), Nothing, namefilter, Nothing)
            Dim entity As VirtualMachine
            For Each entity In vms
                ' Stores the VM's host MoRef value under its name. Hashtable.Add throws on a
                ' duplicate name, and the catch then reports it and stops the listing.
                htlistofparents.Add(entity.Name, entity.Runtime.Host.Value.ToString)
            Next
        Catch ex As Exception
            MsgBox("Error Returning All Parents: " & ex.Message, MsgBoxStyle.Exclamation, "Error")
        End Try
    End Sub

    Sub get_replica_byhost(shost As String)

        Try
            Dim hostfilter As New Specialized.NameValueCollection
            ' The host is looked up by name, and its MoRef limits the VM search below to that
            ' host.
            hostfilter.Add("Name", shost)
            ' If the host name is not found, hostmor is Nothing, and the failure is swallowed
            ' by the empty catch with whatever was already collected.
            Dim hostmor As EntityViewBase = vimclient.FindEntityView(GetType(HostSystem), Nothing, hostfilter, Nothing)
            '
            ' Now get machines in pool
            '
            Dim namefilter As New Specialized.NameValueCollection
            ' Only VMs that match the "cp-replica" name filter are returned.
            namefilter.Add("name", "cp-replica")
            Dim vms As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(VirtualMachine), hostmor.MoRef, namefilter, Nothing)

            Dim vm As VirtualMachine
            For Each vm In vms
                If Not alistofreplicas.Contains(vm.Name) Then
                    alistofreplicas.Add(vm.Name & "|" & vm.Config.DatastoreUrl.ToString)
                End If
                ' Keyed by instance UUID, because desktops name their replica through the
                ' cloneprep.replica.uuid setting, and poptree turns that UUID into a name here.
                If Not htreplicatoname.ContainsKey(vm.Config.InstanceUuid.ToString) Then
                    htreplicatoname.Add(vm.Config.InstanceUuid.ToString, vm.Name.ToString)

                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    Sub get_templates_byhost(shost As String, UUID As String)
        Try
            Dim hostfilter As New Specialized.NameValueCollection
            hostfilter.Add("Name", shost)
            Dim hostmor As EntityViewBase = vimclient.FindEntityView(GetType(HostSystem), Nothing, hostfilter, Nothing)
            '
            ' Now get machines in pool
            '
            Dim namefilter As New Specialized.NameValueCollection
            ' Each template VM on the host is read from its ExtraConfig; nothing is returned, the
            ' results go into shared tables.
            namefilter.Add("name", "cp-template")
            Dim vm As VirtualMachine
            Dim shostname As String = ""
            Dim serparamunencoded As Array
            Dim vms As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(VirtualMachine), hostmor.MoRef, namefilter, Nothing)
            For Each vm In vms
                shostname = ""
                ' shostname is reset for each VM, so a template without guestinfo.hostName is
                ' stored with an empty string.
                For Each ev As VMware.Vim.OptionValue In vm.Config.ExtraConfig
                    Select Case ev.Key
                        Case "guestinfo.hostName"
                            shostname = ev.Value
                        Case "cloneprep.master.metadata"
                            ' The metadata is URL-encoded, with %26 standing for "&" and %3D for
                            ' "=". For "a%3D1%26master.uuid%3Dabc", the split gives "a%3D1" and
                            ' "master.uuid%3Dabc", and the second split gives "" and "abc", so
                            ' index 1 is "abc".
                            serparamunencoded = Split(ev.Value, "%26")
                            For Each scolumn In serparamunencoded
                                If InStr(scolumn, "master.uuid") > 0 Then
                                    Dim afieldvalue2masteruuid() = Split(scolumn, "master.uuid%3D")
                                    Dim fieldvalue2masteruuid = afieldvalue2masteruuid(1)
                                    ' A template is recorded against UUID only when its
                                    ' master.uuid is UUID, and only the first one found is kept.
                                    If fieldvalue2masteruuid = UUID And Not httemplatemapping.ContainsKey(UUID) Then httemplatemapping.Add(UUID, vm.Name)
                                    ' Every template that carries a master.uuid is recorded as a
                                    ' possible orphan, whether or not it matches UUID.
                                    If Not alistoftemplates.Contains(vm.Name) Then alistoftemplates.Add(vm.Name)
                                End If
                            Next
                    End Select
                Next
                If Not httemplates.ContainsKey(vm.Name) Then httemplates.Add(vm.Name, shostname)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Function get_parent_byhost(shost As String) As ArrayList
        ' The list is returned even after an exception, so a missing host or a failed search gives
        ' an empty or partial list.
        Dim atemparents As New ArrayList
        Try
            Dim hostfilter As New Specialized.NameValueCollection
            hostfilter.Add("Name", shost)
            ' FindEntityView gives Nothing for an unknown host name; hostmor.MoRef then throws and
            ' the empty list is returned.
            Dim hostmor As EntityViewBase = vimclient.FindEntityView(GetType(HostSystem), Nothing, hostfilter, Nothing)
            '
            ' Now get machines in pool
            '
            Dim namefilter As New Specialized.NameValueCollection
            namefilter.Add("name", "cp-parent")
            Dim vm As VirtualMachine
            Dim vms As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(VirtualMachine), hostmor.MoRef, namefilter, Nothing)


            For Each vm In vms
                atemparents.Add(vm.Name)

            Next

            Return atemparents
        Catch ex As Exception
            Return atemparents
        End Try

    End Function

    ''' <summary>
    ''' Only the first VM named pname is examined, because the Return inside the loop ends the
    ''' function. With no match, the String default Nothing is returned.
    ''' </summary>
    Function get_parent_VM_Details(UUID As String, pname As String) As String
        '
        ' Returns Parents Name, Host and Datastore
        '
        Try
            Dim namefilter As New Specialized.NameValueCollection
            namefilter.Add("name", pname)
            Dim entity As VirtualMachine
            Dim vms As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(VirtualMachine), Nothing, namefilter, Nothing)
            For Each entity In vms
                Dim replicauuid As String = ""
                Dim parentdatastore As String = ""
                Dim serparamunencoded As Array
                For Each ev As VMware.Vim.OptionValue In entity.Config.ExtraConfig
                    Select Case ev.Key
                        ' The replica UUID becomes the key in dicparents, linking this parent to a
                        ' replica node in poptree.
                        Case "cloneprep.replica.uuid"
                            replicauuid = ev.Value
                        Case "cloneprep.master.metadata"
                            serparamunencoded = Split(ev.Value, "%26")
                            For Each scolumn In serparamunencoded
                                If InStr(scolumn, "master.uuid") > 0 Then
                                    Dim afieldvalue2masteruuid() = Split(scolumn, "master.uuid%3D")
                                    Dim fieldvalue2masteruuid As String = afieldvalue2masteruuid(1)
                                    ' The parent is recorded only when its master.uuid equals the
                                    ' pool master's UUID.
                                    If UUID = fieldvalue2masteruuid Then
                                        Dim parentname = entity.Name
                                        ' The host MoRef's ToString text must match the keys
                                        ' get_hosts_by_cluster puts in hthosts, since poptree
                                        ' looks the host name up with it.
                                        Dim parenthost = entity.Runtime.Host.ToString
                                        Dim sdatastore = entity.Config.DatastoreUrl(0).Name.ToString
                                        ' The layout "name|hostref|datastore" is what poptree
                                        ' splits when it draws a parent node.
                                        parentdatastore = parentname & "|" & parenthost & "|" & sdatastore
                                    End If
                                End If
                            Next
                    End Select
                Next
                If parentdatastore <> "" Then
                    ' Adds the entry to the replica's list without duplicates. The list is copied
                    ' into a new ArrayList and stored back under the same key.
                    If dicparents.ContainsKey(replicauuid) Then
                        Dim aparents1 As New ArrayList(dicparents.Item(replicauuid))
                        If Not aparents1.Contains(parentdatastore) Then
                            aparents1.Add(parentdatastore)
                            dicparents(replicauuid) = aparents1
                        End If
                    Else
                        Dim aparents1 As New ArrayList
                        aparents1.Add(parentdatastore)
                        dicparents.Add(replicauuid, aparents1)
                    End If
                End If
                ' Returns "" when the VM's metadata did not name UUID as its master.
                Return parentdatastore
            Next

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Returns the instance UUID of the first VM with that name, or Nothing when none is found or
    ''' the search fails.
    ''' </summary>
    Function get_UUID(pname As String) As String
        '
        ' Returns the instance UUID of the named VM
        '
        Try

            Dim namefilter As New Specialized.NameValueCollection
            namefilter.Add("name", pname)
            Dim entity As VirtualMachine
            Dim vms As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(VirtualMachine), Nothing, namefilter, Nothing)
            For Each entity In vms
                Return entity.Config.InstanceUuid
            Next

        Catch ex As Exception
        End Try

    End Function

    Sub get_desktops(sid As String)
        ' sid is a pool id from apools; the "Desktops" branch of getdata fills htuuid,
        ' hticclustername and htmasterandshapshot for that pool.
        Dim uri As Uri = New Uri("https://" & txtConnServer.Text & "/view-vlsi/rest/v1/desktop/get?id=" & sid)
        getdata(uri, "application/json", "GET", "Desktops")
    End Sub

    Function get_datacenters() As ArrayList
        Try
            Dim adatacenters As New ArrayList
            ' With no search root or filter, every datacenter is returned; on an exception the
            ' function returns Nothing.
            Dim datacentermors As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(Datacenter), Nothing, Nothing, Nothing)
            Dim datacentermor As Datacenter
            For Each entity In datacentermors
                datacentermor = entity
                adatacenters.Add(datacentermor.Name)
            Next
            Return adatacenters
        Catch ex As Exception
        End Try

    End Function

    Function get_clusters_by_dc(dcname As String) As ArrayList

        Try
            Dim aclusters = New ArrayList
            Dim filter As New Specialized.NameValueCollection
            filter.Add("Name", dcname)
            ' The datacenter is found by name, and its MoRef limits the cluster search to that
            ' datacenter.
            Dim datacentermor As EntityViewBase = vimclient.FindEntityView(GetType(Datacenter), Nothing, filter, Nothing)
            Dim clustermor As ClusterComputeResource
            Dim clustermors As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(ClusterComputeResource), datacentermor.MoRef, Nothing, Nothing)
            For Each entity In clustermors
                clustermor = entity
                aclusters.Add(clustermor.Name)
            Next
            Return aclusters
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Scans every VM that matches the "cp-replica" filter and compares instance UUIDs. When none
    ''' matches, it returns the literal text "Nothing", not the Nothing value.
    ''' </summary>
    Function get_replica_name(tempguid) As String
        Try
            Dim namefilter As New Specialized.NameValueCollection
            namefilter.Add("name", "cp-replica")
            Dim entity As VirtualMachine
            Dim vms As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(VirtualMachine), Nothing, namefilter, Nothing)
            For Each entity In vms
                If tempguid = entity.Config.InstanceUuid.ToString Then
                    Return entity.Name
                End If
            Next
            Return "Nothing"

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Besides returning host names, this fills hthosts with MoRef-to-name pairs, which poptree
    ''' later uses to print parent hosts.
    ''' </summary>
    Function get_hosts_by_cluster(clustername) As ArrayList
        '
        '  Grab hosts under a cluster
        '
        Dim ahosts As New ArrayList
        Try
            Dim clusterfilter As New Specialized.NameValueCollection
            clusterfilter.Add("Name", clustername)
            Dim clustermor As EntityViewBase = vimclient.FindEntityView(GetType(ClusterComputeResource), Nothing, clusterfilter, Nothing)
            '
            ' Now get hosts in the cluster
            '
            Dim hostmor As HostSystem
            Dim hostmors As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(HostSystem), clustermor.MoRef, Nothing, Nothing)
            For Each hostmor In hostmors
                ahosts.Add(hostmor.Name)
                If Not hthosts.ContainsKey(hostmor.MoRef.ToString) Then hthosts.Add(hostmor.MoRef.ToString, hostmor.Name)
            Next

        Catch ex As Exception

        End Try
        ' Returned even after an exception, so an unknown cluster gives an empty list.
        Return ahosts

    End Function

    ''' <summary>
    ''' Scans every VM that the "*" name filter returns and compares instance UUIDs, so each call
    ''' costs a full VM listing; with no match it returns the text "Nothing".
    ''' </summary>
    Function get_template_name(tempguid) As String
        Try
            Dim namefilter As New Specialized.NameValueCollection
            namefilter.Add("name", "*")
            Dim entity As VirtualMachine
            Dim vms As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(VirtualMachine), Nothing, namefilter, Nothing)
            For Each entity In vms
                If tempguid = entity.Config.InstanceUuid.ToString Then
                    Return entity.Name
                End If
            Next
            Return "Nothing"

        Catch ex As Exception
        End Try

    End Function

    Private Sub cmdPopTree_Click(sender As Object, e As EventArgs) Handles cmdPopTree.Click

        ' Resets the tree and the per-pool tables so that pools from an earlier run do not stay in
        ' the tables keyed by pool name.
        TV_IC.Nodes.Clear()
        apools.Clear()
        htuuid.Clear()
        hticclustername.Clear()
        htmasterandshapshot.Clear()
        chkExpandAll.CheckState = CheckState.Unchecked
        PictureBox1.Visible = True
        ' The thread is created here but only started once the REST calls below have finished,
        ' because poptree reads the tables they fill.
        poptreethread = New Threading.Thread(AddressOf poptree)
        ' Both the pool list and each pool's details are fetched on the UI thread, so the form
        ' waits on these calls.
        getpools()
        For Each p In apools
            Dim apool = Split(p, "|")
            ' apool(1) is the pool id taken from the "name|id" entry.
            get_desktops(apool(1))
        Next
        ' poptree runs on this worker thread, and every control it touches, message boxes
        ' included, is reached through Invoke.
        poptreethread.Start()

    End Sub

    ''' <summary>
    ''' For each VM named svm, reads its template UUID and replica UUID from ExtraConfig and records
    ''' them in the per-pool lists.
    ''' </summary>
    Sub return_desktop(svm As String)
        Try
            Dim namefilter As New Specialized.NameValueCollection
            namefilter.Add("name", svm)
            Dim entity As VirtualMachine
            Dim vms As List(Of EntityViewBase) = vimclient.FindEntityViews(GetType(VirtualMachine), Nothing, namefilter, Nothing)


            For Each entity In vms
                Dim replicauuid As String = ""
                Dim dstemplateuuid As String = ""

                For Each ev As VMware.Vim.OptionValue In entity.Config.ExtraConfig
                    Select Case ev.Key
                        Case "cloneprep.internal.template.uuid"
                            dstemplateuuid = ev.Value
                            ' get_template_name runs twice here, and each run is a full VM scan.
                            If Not alistoftemplates.Contains(get_template_name(dstemplateuuid)) Then alistoftemplates.Add(get_template_name(dstemplateuuid))
                            If Not atemplate.Contains(dstemplateuuid) Then atemplate.Add(dstemplateuuid)
                        Case "cloneprep.replica.uuid"
                            replicauuid = ev.Value
                            ' The replica entry is tagged with the name of the desktop's first
                            ' datastore.
                            Dim replicadatastore = entity.Config.DatastoreUrl(0).Name.ToString
                            ' get_replica_name likewise runs twice for each replica setting.
                            If Not alistofreplicas.Contains(get_replica_name(replicauuid)) Then alistofreplicas.Add(get_replica_name(replicauuid))
                            If Not areplica.Contains(replicauuid & "|" & replicadatastore) Then areplica.Add(replicauuid & "|" & replicadatastore)
                    End Select
                Next
            Next

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Runs on poptreethread and builds either the master VM and snapshot view or the vCenter,
    ''' datacenter, cluster and pool view from the tables that cmdPopTree_Click filled.
    ''' </summary>
    Sub poptree()


        Try

            TV_IC.Invoke(Sub() TV_IC.Nodes.Clear())
            Dim vcint As New TreeNode
            Dim dc As New TreeNode
            Dim poolr As New TreeNode
            Dim templater As New TreeNode
            Dim replicar As New TreeNode
            Dim parentr As New TreeNode
            Dim clusterc As New TreeNode
            Dim orphanr As New TreeNode
            Dim atemplist As New ArrayList
            Dim serverint As New TreeNode
            Dim masterr As New TreeNode
            Dim amappedpools As New ArrayList
            ' Cleared so that replica names from an earlier run are not reused; get_replica_byhost
            ' refills it for each host.
            htreplicatoname.Clear()

            Try

                ' Master view: one node for each distinct "master|snapshot" value, with its pools
                ' below it, and then the method returns early.
                If bviewbymastersnap = True Then
                    Invoke(Sub() lblstatus.Text = "Showing Mapping of Pools to Master VM and Snapshot - Go to Options to Change")
                    '
                    '  Add Connection Server
                    '
                    TV_IC.Invoke(Sub()
                                     serverint = TV_IC.Nodes.Add("Horizon Connection Server: " & txtConnServer.Text, "Horizon Connection Server: " & txtConnServer.Text, 9, 9)
                                 End Sub)
                    Dim amastersnap() As String
                    Dim amastersnaps As New ArrayList
                    ' Hashtable order is not defined, so the order of master nodes can change from
                    ' one run to the next.
                    For Each poolentry As DictionaryEntry In htmasterandshapshot
                        amastersnap = Split(poolentry.Value, "|")
                        Dim smastervm As String = amastersnap(0)
                        Dim ssnapshot As String = amastersnap(1)
                        Dim spoolname As String = poolentry.Key
                        ' The first pool with a given master and snapshot creates the node; later
                        ' pools with the same value find it by the key it was added with, which
                        ' equals its text.
                        If Not amastersnaps.Contains(poolentry.Value) Then
                            amastersnaps.Add(poolentry.Value)
                            TV_IC.Invoke(Sub()
                                             masterr = serverint.Nodes.Add("Master VM: " & smastervm & " Snapshot: " & ssnapshot, "Master VM: " & smastervm & " Snapshot: " & ssnapshot, 2, 2)
                                         End Sub)
                        Else
                            masterr = serverint.Nodes("Master VM: " & smastervm & " Snapshot: " & ssnapshot)
                        End If
                        For Each p In apools
                            Dim apool = Split(p, "|")
                            ' Pool names are compared with the name part of each apools entry.
                            If spoolname = apool(0) Then
                                TV_IC.Invoke(Sub()
                                                 poolr = masterr.Nodes.Add("Instant Clone Pool: " & spoolname, "Instant Clone Pool: " & spoolname, 1, 1)
                                             End Sub)

                            End If
                        Next

                    Next
                    Invoke(Sub() PictureBox1.Visible = False)
                    TV_IC.Invoke(Sub() TV_IC.ExpandAll())
                    Exit Sub
                End If
            Catch ex As Exception
                Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Mapping Master VM and Snapshot"))
            End Try

            Try
                TV_IC.Invoke(Sub()
                                 ' Root node for the vCenter view; every datacenter node is added
                                 ' under vcint.
                                 vcint = TV_IC.Nodes.Add("Virtual Center: " & txtvc.Text, "Virtual Center: " & txtvc.Text, 0, 0)
                             End Sub)

            Catch ex As Exception
                Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Getting Virtual Center"))
            End Try

            Try

                For Each thedatacenter In get_datacenters()
                    '
                    ' For each datacenter, process the clusters that are in it.
                    '
                    hthosts.Clear()

                    ' The per-cluster and per-pool lists are emptied for each datacenter so that
                    ' entries from one datacenter do not carry over to the next.
                    areplica.Clear()

                    atemplist.Clear()
                    alistoftemplates.Clear()
                    alistofparents.Clear()
                    dicparents.Clear()
                    ' Number of pools mapped before this datacenter; if the count has not grown
                    ' after its clusters are processed, the datacenter matched no pool.
                    Dim idcpools As Integer = amappedpools.Count

                    TV_IC.Invoke(Sub()
                                     dc = vcint.Nodes.Add("Data Center: " & thedatacenter, "Data Center: " & thedatacenter, 3, 3)
                                 End Sub)
                    '
                    ' Expand Tree in Case there's a long delay
                    '
                    TV_IC.Invoke(Sub() vcint.Expand())

                    Try
                        ' Clusters of this datacenter, looked up by the datacenter's name.
                        For Each thecluster In get_clusters_by_dc(thedatacenter)

                            TV_IC.Invoke(Sub()
                                             clusterc = dc.Nodes.Add("Cluster: " & thecluster, "Cluster: " & thecluster, 6, 6)
                                         End Sub)

                            '
                            ' Reset Arrays and Hash Tables
                            '
                            httemplates.Clear()
                            ' Orphan candidates are rebuilt for each cluster, so orphans are only
                            ' reported for the cluster being processed.
                            alistoftemplates.Clear()
                            alistofreplicas.Clear()
                            alistofparents.Clear()
                            Dim ahosts As New ArrayList
                            Dim shost As String = ""
                            '
                            ' Expand Tree in Case there's a long delay
                            '
                            TV_IC.Invoke(Sub() vcint.Expand())

                            '
                            ' Populate array of hosts in this cluster
                            '
                            For Each h In get_hosts_by_cluster(thecluster)
                                ' Hosts are gathered first because parents, replicas and templates
                                ' are all searched host by host.
                                ahosts.Add(h)
                            Next

                            '
                            ' for each host in ahosts, get any parents and replicas
                            '
                            Try
                                ' alistofparents serves both the parent lookup for each pool and the
                                ' orphan listing below.
                                For Each shost In ahosts
                                    '
                                    '  Get all parents, put into alistofparents (used for orphaned parent search) and get_parent_byhost(shost)
                                    '
                                    Dim alistofparentsbyhost As ArrayList = get_parent_byhost(shost)
                                    ' Hosts without parents add nothing to the list.
                                    If alistofparentsbyhost.Count = 0 Then
                                    Else
                                        alistofparents.AddRange(alistofparentsbyhost)

                                    End If
                                    ' Adds this host's replicas to alistofreplicas and its
                                    ' UUID-to-name pairs to htreplicatoname.
                                    get_replica_byhost(shost)
                                Next
                            Catch ex As Exception

                                Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Getting Parents and Replicas by Host"))
                            End Try
                            '
                            '  If we map a template to a desktop pool, we'll set bmappedtemplate to True
                            '
                            Dim bmappedtemplate As Boolean = False

                            Try
                                For Each p In apools
                                    '
                                    ' Does this pool belong to this cluster?
                                    '
                                    Dim apool = Split(p, "|")
                                    ' A pool belongs to a cluster only when the last segment of
                                    ' its hostOrClusterPath equals the cluster's name.
                                    If hticclustername(apool(0)) = thecluster Then

                                        ' Each matched pool starts with empty template, replica,
                                        ' desktop and parent data.
                                        httemplatemapping.Clear()
                                        ' amappedpools counts every mapped pool, and when it stays
                                        ' empty a "no pools" node is added at the end.
                                        amappedpools.Add(apool(0))
                                        atemplate.Clear()
                                        areplica.Clear()
                                        atemplist.Clear()
                                        aparents.Clear()
                                        adesktops.Clear()
                                        htparents.Clear()
                                        '
                                        '  Found a pool that belongs to the cluster.  Get more data...
                                        '
                                        bmappedtemplate = True
                                        ' Master VM UUID for this pool; it can be Nothing when
                                        ' get_UUID found no VM.
                                        Dim ahtuuid As String = htuuid(apool(0))

                                        ' spoolid is set right before the call because getdata
                                        ' builds the POST body from it; the response refills
                                        ' adesktops and then deletes the server query.
                                        spoolid = apool(1)
                                        Dim uriget As Uri = New Uri("https://" & txtConnServer.Text & "/view-vlsi/rest/v1/queryservice/create")
                                        getdata(uriget, "application/json", "POST", "DesktopByPool")
                                        '
                                        ' Populate adesktops()
                                        '
                                        Dim vmdesktop As String = ""
                                        Try
                                            For Each vmdesktop In adesktops
                                                ' Each desktop adds its template and replica UUIDs
                                                ' to atemplate and areplica.
                                                return_desktop(vmdesktop)
                                            Next

                                        Catch ex As Exception
                                            Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error getting desktops for pool" & vmdesktop))
                                        End Try

                                        '
                                        ' Query vCenter and find template by host
                                        '
                                        Dim templatehost As String = ""
                                        Try
                                            For Each templatehost In ahosts
                                                ' Searches the templates on every host of the
                                                ' cluster for one whose master.uuid equals this
                                                ' pool's master UUID.
                                                get_templates_byhost(templatehost, ahtuuid)
                                            Next
                                        Catch ex As Exception
                                            Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Getting Templates by Host: " & templatehost))
                                        End Try
                                        '
                                        '  Now populate TV_IC....
                                        '
                                        Try
                                            ' The value is "master|snapshot", so amastersnap(0) is
                                            ' the master VM and amastersnap(1) the snapshot.
                                            Dim smastersnap = htmasterandshapshot(apool(0))
                                            Dim amastersnap = Split(smastersnap, "|")
                                            TV_IC.Invoke(Sub()
                                                             ' Every pool, template, replica and parent node uses
                                                             ' the key "OK", so these nodes are reached through
                                                             ' their variables and never by key.
                                                             poolr = clusterc.Nodes.Add("OK", "IC Pool: " & apool(0) & " (Master VM: " & amastersnap(0) & ")(Snapshot Name: " & amastersnap(1) & ")", 1)
                                                         End Sub)

                                        Catch ex As Exception
                                            Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Getting Master and Snapshot for Pool"))
                                        End Try

                                        ' A pool whose master has no UUID or no template gets an
                                        ' empty template node.
                                        Dim stmplatevm As String = If(ahtuuid Is Nothing, Nothing, httemplatemapping.Item(ahtuuid))
                                        Dim stemplatehost As String = If(stmplatevm Is Nothing, Nothing, httemplates.Item(stmplatevm))

                                        Try

                                            TV_IC.Invoke(Sub()
                                                             templater = poolr.Nodes.Add("OK", "Template:(Hostname: " & stmplatevm & ") Machine:(" & stemplatehost & ")", 2, 2)
                                                         End Sub)
                                            ' A template mapped to this pool is taken out of the
                                            ' orphan candidates.
                                            If alistoftemplates.Contains(stmplatevm) Then alistoftemplates.Remove(stmplatevm)
                                        Catch ex As Exception

                                            Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Mapping Template to Pool"))
                                        End Try

                                        Try
                                            ' One replica node is added for each replica UUID that
                                            ' this pool's desktops use.
                                            For Each sreplicaentry In areplica
                                                Dim areplicaentry = Split(sreplicaentry, "|")
                                                ' The UUID is turned into a name through
                                                ' htreplicatoname, which was built from the replicas
                                                ' on this cluster's hosts.
                                                Dim sreplicaname As String = htreplicatoname(areplicaentry(0))
                                                ' The name is taken out of the orphan candidates.
                                                If alistofreplicas.Contains(sreplicaname) Then alistofreplicas.Remove(sreplicaname)

                                                If Not templater Is Nothing Then
                                                    TV_IC.Invoke(Sub()
                                                                     replicar = templater.Nodes.Add("OK", "Replica: " & sreplicaname & " (Datastore: " & areplicaentry(1) & ")", 2)
                                                                 End Sub)
                                                End If
                                                ' For each parent name on the cluster,
                                                ' get_parent_VM_Details records it in dicparents
                                                ' under its replica UUID when its master UUID is
                                                ' this pool's master.
                                                For Each sparentname In alistofparents
                                                    '
                                                    '  Get a list of parents tied to this replica and then get their details.
                                                    '
                                                    get_parent_VM_Details(ahtuuid, sparentname)
                                                Next
                                                '
                                                '  Now let's populate our TV_IC
                                                '
                                                Dim sreplica As String = areplicaentry(0)
                                                Dim colguid2replica As New ArrayList
                                                ' The key here is the replica UUID, the same key
                                                ' get_parent_VM_Details used when filling
                                                ' dicparents. A replica without parents has none.
                                                If dicparents.ContainsKey(sreplica) Then colguid2replica = dicparents(sreplica)


                                                For Each pistring In colguid2replica
                                                    If pistring <> "" Then
                                                        Dim sparent = Split(pistring, "|")
                                                        '
                                                        '  The parent pistring = {name}|{hostname}|{datastore}.  
                                                        '
                                                        If Not replicar Is Nothing Then
                                                            TV_IC.Invoke(Sub()
                                                                             ' sparent(1) is the host MoRef text, which hthosts
                                                                             ' turns into the host name; a host that is not in
                                                                             ' hthosts gives an empty host name.
                                                                             parentr = replicar.Nodes.Add("OK", "Parent: " & sparent(0) & " (Datastore: " & sparent(2) & ")" & " (Host: " & hthosts(sparent(1)) & ")", 2)
                                                                         End Sub)
                                                        End If
                                                    End If
                                                Next
                                            Next

                                        Catch ex As Exception
                                            Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Mapping Replica to Pool"))
                                        End Try

                                    End If

                                    '
                                    ' One last step - let's find all the orphaned parents/replicas/templates. (ones that no longer have a desktop pool)
                                    '
                                    If alistofparents.Count > 0 Or alistofreplicas.Count > 0 Or alistoftemplates.Count > 0 Then
                                        Dim sorphan As String

                                        For Each sorphan In alistofparents
                                            TV_IC.Invoke(Sub()
                                                             poolr = orphanr.Nodes.Add("OK", sorphan, 2, 2)
                                                         End Sub)
                                        Next
                                        For Each sorphan In alistofreplicas
                                            TV_IC.Invoke(Sub()
                                                             poolr = orphanr.Nodes.Add("OK", sorphan, 2, 2)
                                                         End Sub)
                                        Next
                                        For Each sorphan In alistoftemplates
                                            TV_IC.Invoke(Sub()
                                                             poolr = orphanr.Nodes.Add("OK", sorphan, 2, 2)
                                                         End Sub)
                                        Next

                                    End If

                                    ' Expands each datacenter node so the newly added nodes are
                                    ' visible while the walk goes on.
                                    For i As Integer = 0 To vcint.Nodes.Count - 1
                                        TV_IC.Invoke(Sub() vcint.Nodes.Item(i).Expand())

                                    Next
                                Next

                            Catch ex As Exception
                                Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Processing Pools"))
                            End Try

                            ' No pool matched this cluster, so a placeholder node says so.
                            If bmappedtemplate = False Then
                                TV_IC.Invoke(Sub()
                                                 poolr = clusterc.Nodes.Add("OK", "No Instant Clone Pools from " & txtConnServer.Text & " Found in this Cluster", 1, 1)
                                             End Sub)
                            End If
                        Next

                    Catch ex As Exception
                        Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Enumerating Clusters"))
                    End Try

                    ' When none of this datacenter's clusters has matched a pool, the
                    ' datacenter node is removed unless all datacenters are to be shown.
                    If amappedpools.Count = idcpools Then
                        If bshowalldcs = True Then
                            Invoke(Sub() lblstatus.Text = "Showing All Datacenters - Go to Options to Change")
                        Else
                            '
                            ' If bshowalldcs is false, they didn't want a datacenter displayed if no clusters.  Remove DC node.
                            '
                            Invoke(Sub() lblstatus.Text = "Only Showing Datacenters that contain Instant Clone Pools - Go to Options to Change")
                            ' Detaches the datacenter node along with the clusters under it.
                            TV_IC.Invoke(Sub() dc.Remove())
                        End If
                    End If

                Next
            Catch ex As Exception
                Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Enumerating all DCs"))
            End Try

            ' amappedpools is never cleared during a run, so a count of zero means no pool matched
            ' any cluster in any datacenter.
            If amappedpools.Count = 0 Then
                TV_IC.Invoke(Sub()
                                 poolr = vcint.Nodes.Add("OK", "No Instant Clone Pools Found in this Virtual Center", 1, 1)
                             End Sub)
            End If
            ' Hides the busy indicator that cmdPopTree_Click showed.
            Invoke(Sub() PictureBox1.Visible = False)

            Invoke(Sub() MsgBox("Finished Searching", MsgBoxStyle.Information, "Finished"))
        Catch ex As Exception
            Invoke(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error Popolating Tree"))
        End Try


    End Sub

    ''' <summary>
    ''' Turn on all the nodes if user clicks on expand all.  Collapse everything when uncheck.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkExpandAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkExpandAll.CheckedChanged
        ' Indeterminate matches neither case and leaves the tree as it is.
        Select Case chkExpandAll.CheckState
            Case CheckState.Checked
                TV_IC.ExpandAll()

            Case CheckState.Unchecked
                TV_IC.CollapseAll()
        End Select

    End Sub

    ''' <summary>
    ''' Detect if there's a Connection Server and a Virtual Center set, then allow population of TV_IC
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Polled on each tick; once both flags are True the button is enabled and the timer stops,
        ' so it is not disabled again.
        If bcs = True And bvc = True Then
            cmdPopTree.Enabled = True
            Timer1.Enabled = False
        Else
            cmdPopTree.Enabled = False
        End If
    End Sub

    Private Sub ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem_CheckedChanged(sender As Object, e As EventArgs) Handles ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.CheckedChanged
        ' Checking this item turns off the master view, so the two display modes are never on
        ' together from this handler.
        Select Case ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.CheckState
            Case CheckState.Checked
                bshowalldcs = True
                bviewbymastersnap = False

            Case CheckState.Unchecked
                bshowalldcs = False
        End Select
    End Sub

    Private Sub cmdconnectvc_Click(sender As Object, e As EventArgs) Handles cmdconnectvc.Click
        ' An empty address keeps dlgvc from opening and returns focus to the field.
        If txtvc.Text = "" Then
            MsgBox("Please enter the Virtual Center you want to connect to", MsgBoxStyle.Information, "No VC Entered")
            txtvc.Focus()
            Exit Sub
        End If

        ' svc holds the address for the vCenter dialog before it opens.
        svc = txtvc.Text
        dlgvc.ShowDialog()

    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Dim answer As MsgBoxResult = MsgBox("Are you sure you want to exit?", vbQuestion + vbYesNo, "Exit?")
        ' End stops the process at once, without running form closing events.
        If answer = vbYes Then
            End
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        ' ProductVersion comes from the assembly's version attributes.
        MsgBox("VMware Horizon Instant Clone Lookup Utility" & vbCrLf & "Sam Placeholder - @samplaceholder" & vbCrLf & "Version: " & Me.ProductVersion, MsgBoxStyle.Information, "About")
    End Sub

    ''' <summary>
    ''' The two view menu items are kept opposite: turning the master view on clears the
    ''' all-datacenters item, and turning it off checks it.
    ''' </summary>
    Private Sub ViewByMasterVMSnapshotToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ViewByMasterVMSnapshotToolStripMenuItem.Click
        Select Case ViewByMasterVMSnapshotToolStripMenuItem.CheckState
            Case CheckState.Checked
                bviewbymastersnap = True
                bshowalldcs = False
                ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.CheckState = CheckState.Unchecked
            Case CheckState.Unchecked
                bviewbymastersnap = False
                ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.CheckState = CheckState.Checked
        End Select
    End Sub

    Private Sub CopyValueToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyValueToolStripMenuItem.Click
        ' On Error Resume Next turns a click with no node selected into a no-op instead of an
        ' error.
        On Error Resume Next
        Clipboard.SetText(TV_IC.SelectedNode.Text)
    End Sub

    ''' <summary>
    ''' The click handler keeps the two items opposite; its CheckedChanged handler above updates the
    ''' flags.
    ''' </summary>
    Private Sub ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.Click
        Select Case ShowDataCentersWithNoInstantClonePoolsToolStripMenuItem.CheckState
            Case CheckState.Checked
                ViewByMasterVMSnapshotToolStripMenuItem.CheckState = CheckState.Unchecked
            Case CheckState.Unchecked
                ViewByMasterVMSnapshotToolStripMenuItem.CheckState = CheckState.Checked
        End Select
    End Sub

    Private Sub pblock_Click(sender As Object, e As EventArgs)
        ' Both pblock handlers show dlgCert with the labels from the last certificate the callback
        ' checked.
        dlgCert.ShowDialog()
    End Sub

    Private Sub pblock_Click_1(sender As Object, e As EventArgs) Handles pblock.Click
        dlgCert.ShowDialog()
    End Sub

    Sub getpools()
        ' Fills apools through the "Pools" branch of getdata; it runs before any get_desktops call
        ' in cmdPopTree_Click.
        Dim uriget As Uri = New Uri("https://" & txtConnServer.Text & "/view-vlsi/rest/v1/queryservice/DesktopSummaryView")
        getdata(uriget, "application/json", "GET", "Pools")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)
        get_desktops("Desktop/MGNlOWJkNGQtNDczOC00ZjMyLTg4MGItMTNmNzIzYTAzNjY3/ZGFwLXRlc3Q")
    End Sub

    Private Sub lblstatus_Click(sender As Object, e As EventArgs) Handles lblstatus.Click

    End Sub
End Class
