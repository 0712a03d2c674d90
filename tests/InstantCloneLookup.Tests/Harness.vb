Imports System.IO
Imports System.Net
Imports System.Reflection
Imports Instant_Clone_Lookup
Imports Instant_Clone_Lookup.My

''' <summary>
''' Starts the Connection Server stand-in with a copy of the sample data, in Data, for all tests, and
''' points the vCenter stand-in at the sample inventory.
''' </summary>
Public Class StandIns
    Implements IDisposable
    Public ReadOnly Server As String
    Public ReadOnly Thumbprint As String
    Public ReadOnly Data As String = Path.GetTempFileName()
    Private ReadOnly connectionserver As Process

    Public Sub New()
        Dim stubs = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs"))
        Environment.SetEnvironmentVariable("VIM_INVENTORY", Path.Combine(stubs, "inventory.json"))
        Dim free As New Sockets.TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        File.Copy(Path.Combine(stubs, "connserver.json"), Data, True)
        connectionserver = Process.Start(New ProcessStartInfo("mono", "ConnectionServer.exe " & port & " """ & Data & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        Thumbprint = connectionserver.StandardOutput.ReadLine().Split(" "c).Last()
        connectionserver.StandardOutput.ReadToEndAsync()
        Server = "localhost:" & port
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        connectionserver.Kill()
        File.Delete(Data)
    End Sub
End Class

<CollectionDefinition("program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of StandIns)
End Class

''' <summary>
''' Form1 as the program makes it: the default instance, shown, with fresh dialogs, the registry's
''' TrustedCerts set to stored and the trust list holding trusted alone. Every message box that the program shows is recorded as "caption: text" and
''' answered with the button at index Answer.
''' </summary>
Public Class Harness
    Implements IDisposable
    Public Const Key As String = "Software\VMware Flings\Horizon Instant Clone Lookup"
    Public ReadOnly Form As Form1
    Public ReadOnly Messages As New List(Of String)
    Public Answer As Integer
    Private ReadOnly answered As New HashSet(Of Form)
    Private ReadOnly watcher As Threading.Timer

    Public Sub New(Optional trusted As String = Nothing, Optional stored As String = Nothing)
        Using settings = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Key)
            If stored Is Nothing Then settings.DeleteValue("TrustedCerts", False) Else settings.SetValue("TrustedCerts", stored)
        End Using
        MyProject.Forms.Form1 = Nothing
        MyProject.Forms.dlgcs = Nothing
        MyProject.Forms.dlgvc = Nothing
        Form1.atrustedcerts.Clear()
        Form = MyProject.Forms.Form1
        Form.Show()
        If trusted IsNot Nothing Then Form1.atrustedcerts.Add(trusted)
        watcher = New Threading.Timer(AddressOf AnswerBoxes, Nothing, 100, 100)
    End Sub

    Private Sub AnswerBoxes(state As Object)
        Try
            For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
                If box.GetType().Name = "MessageBoxForm" AndAlso Not answered.Contains(box) Then
                    Dim field = Function(name As String) box.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                    Dim button As Button = field("buttons")(Answer)
                    box.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
                    answered.Add(box)
                    SyncLock Messages
                        Messages.Add(box.Text & ": " & field("msgbox_text"))
                    End SyncLock
                End If
            Next
        Catch ex As Exception
            ' The list of open forms changed, or the box is not laid out yet: the next tick looks again.
        End Try
    End Sub

    ''' <summary>Runs the message loop until done holds, for 30 seconds at most.</summary>
    Public Sub Pump(done As Func(Of Boolean))
        Dim deadline = Now.AddSeconds(30)
        While Not done() AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(done(), "timed out")
    End Sub

    ''' <summary>Runs answer once when the dialog is next shown.</summary>
    Public Shared Sub WhenShown(dialog As Form, answer As Action)
        Dim handler As EventHandler = Nothing
        handler = Sub()
                      RemoveHandler dialog.Shown, handler
                      answer()
                  End Sub
        AddHandler dialog.Shown, handler
    End Sub

    ''' <summary>Connect to Server with dlgcs answered; a refused login cancels the dialog.</summary>
    Public Sub ConnectServer(server As String, user As String, password As String)
        Connect(Form.txtConnServer, Form.cmdRefreshApps, MyProject.Forms.dlgcs, server, user, password)
    End Sub

    ''' <summary>The second Connect to Server, with dlgvc answered the same way.</summary>
    Public Sub ConnectVirtualCenter(server As String, user As String, password As String)
        Connect(Form.txtvc, Form.cmdconnectvc, MyProject.Forms.dlgvc, server, user, password)
    End Sub

    Private Sub Connect(address As TextBox, button As Button, dialog As dlglogin, server As String, user As String, password As String)
        address.Text = server
        WhenShown(dialog, Sub()
                              dialog.txtuser.Text = user
                              dialog.txtpw.Text = password
                              dialog.OK_Button.PerformClick()
                              If dialog.Visible Then dialog.Cancel_Button.PerformClick()
                          End Sub)
        button.PerformClick()
    End Sub

    ''' <summary>Logs in to both sample stand-ins and presses Populate Data once it is enabled.</summary>
    Public Sub Populate(server As String)
        ConnectServer(server, "LAB\administrator", "Passw0rd!")
        ConnectVirtualCenter("vcsa.lab.local", "administrator@vsphere.local", "Passw0rd!")
        Pump(Function() Form.cmdPopTree.Enabled)
        ' Populate's worker must reach every control through Invoke.
        Control.CheckForIllegalCrossThreadCalls = True
        Form.cmdPopTree.PerformClick()
        Pump(Function() Not Form.poptreethread.IsAlive)
    End Sub

    ''' <summary>The tree's node texts, indented two spaces a level.</summary>
    Public Function Tree() As List(Of String)
        Dim lines As New List(Of String)
        Dim add As Action(Of TreeNodeCollection, String) = Nothing
        add = Sub(nodes, indent)
                  For Each node As TreeNode In nodes
                      lines.Add(indent & node.Text)
                      add(node.Nodes, indent & "  ")
                  Next
              End Sub
        add(Form.TV_IC.Nodes, "")
        Return lines
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        watcher.Dispose()
        Control.CheckForIllegalCrossThreadCalls = False
        MyProject.Forms.Form1 = Nothing
    End Sub
End Class
