Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Basler.BEST61850.Logic
Imports Basler.BESTCOMS.Communications
Imports Basler.DeviceLibrary
Imports Basler.Utilities
Imports BEST61850Shell

''' <summary>
''' Upload and download of a CID against the device simulator (stubs/DeviceSimulator, started as README
''' starts it, on a free port of 127.0.0.1). The dialogs the program opens are answered as a user
''' answers them: the connection dialog gets Ethernet, 127.0.0.1 and the port, the log-on dialog admin
''' and a password, a message box the answer set for its caption (else OK).
''' </summary>
Public Class UploadDownloadTests
    Implements IDisposable

    Private ReadOnly _port As Integer = FreePort()
    Private ReadOnly _cidFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "device.cid")
    Private ReadOnly _answers As New Dictionary(Of String, DialogResult)
    Private ReadOnly _seen As New List(Of String)
    Private _password As String = "admin"
    Private _device As Process

    Private Sub StartDevice(model As String)
        File.Delete(_cidFile)
        _device = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" BE1-11.keys -port {1} -model {2}",
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DeviceSimulator.exe"), _port, model)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        Assert.Contains("listening", _device.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _device.Kill()
        _device.Dispose()
    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ' Runs f on a new STA thread, where a timer answers each dialog that opens meanwhile.
    Private Sub OnUiThread(f As Action)
        OnStaThread(Sub() Answering(f))
    End Sub

    Private Sub Answering(f As Action)
        Dim answered As New HashSet(Of Form)
        Using timer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(d) d.Modal AndAlso d.Visible AndAlso answered.Add(d)).ToList()
                                           AnswerDialog(dialog)
                                       Next
                                   End Sub
            timer.Start()
            f()
        End Using
    End Sub

    Private Sub AnswerDialog(dialog As Form)
        If TypeOf dialog Is WaitView Then Return
        _seen.Add(dialog.Text)
        If TypeOf dialog Is NewConnectionSelector Then
            Dim boxes As List(Of TextBox) = AllControls(dialog).OfType(Of TextBox)().ToList()  ' the address, then the port
            boxes(0).Text = "127.0.0.1"
            boxes(1).Text = _port.ToString()
            Press(dialog, "Connect")
        ElseIf TypeOf dialog Is LogonView Then
            Dim logon As LogonView = DirectCast(dialog, LogonView)
            logon.uiUsername.Text = "admin"
            logon.uiPassword.Text = _password
            logon.uiLogOn.PerformClick()
        ElseIf TypeOf dialog Is TemplateSelectionView Then
            Named(Of Button)(dialog, "uiOK").PerformClick()
        Else
            dialog.DialogResult = If(_answers.ContainsKey(dialog.Text), _answers(dialog.Text), DialogResult.OK)
        End If
    End Sub

    Private Sub DeviceKey(f As Action(Of Basler.Communication.BinaryProtocol.ExtendedBinaryProtocolConnection))
        Dim device As New Basler.Communication.BinaryProtocol.ExtendedBinaryProtocolConnection()
        device.Connect(IPAddress.Loopback, _port)
        f(device)
        device.Disconnect()
    End Sub

    ' Clicks the menu item that shows item, as the user does.
    Private Shared Sub Click(item As DevExpress.XtraBars.BarItem)
        Dim views = GetType(DevExpress.XtraBars.BarItem).GetField("Views", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(item)
        DirectCast(views, List(Of ToolStripItem))(0).PerformClick()
    End Sub

    ' The keys the program logs on, off and reads the access level with, from the product database.
    Private Shared Function Keys() As CommunicationCommonKeys
        Dim db As New SCLManager(App.Instance)
        Return New CommunicationCommonKeys With {.Login = db.GetDeviceKey("Login", "BE1-11"), .Logout = db.GetDeviceKey("Logout", "BE1-11"),
            .Login_Logout_DataType = DeviceDataType.string, .PortAccess = db.GetDeviceKey("Port Access", "BE1-11"), .PortAccess_DataType = DeviceDataType.HEX2}
    End Function

    ''' <summary>
    ''' A new IED from the BE1-11 template goes to the device by the workspace menu's Upload (connection,
    ''' checks, log-on, upload, save, no restart), then comes back by Communication > Download CID From Device.
    ''' </summary>
    <Fact>
    Public Sub UploadsAWorkspaceCidAndDownloadsItBack()
        StartDevice("BE1-11")
        ' The device has DHCP on, which the upload offers to turn off.
        DeviceKey(Sub(device) device.Write(1014, "1", Basler.Communication.BinaryProtocol.BEType.UINT8))
        _answers("Network Settings Are Different") = DialogResult.Yes
        _answers("Restart Device") = DialogResult.No
        _answers("Workspace Changed") = DialogResult.No
        Dim cidName As String = Nothing, downloaded As String = Nothing
        WithMainForm(Sub(form, controller) Answering(Sub()
                                                         Dim node = controller.CopyCIDTemplateToWorkspace(form.uiTemplatesTreeList.Nodes(0).Nodes(0))
                                                         cidName = node.GetValue(0).ToString()
                                                         form.uiWorkSpaceTreeList.FocusedNode = node
                                                         Click(form.cmUpload)
                                                         controller.RemoveWorkspaceCID(node, False)
                                                         Click(form.uiDownloadCID)
                                                         downloaded = form.uiWorkSpaceTreeList.FocusedNode?.GetValue(0).ToString()
                                                         form.Close()
                                                     End Sub))
        Assert.Contains(String.Format("<IED name=""{0}""", cidName), File.ReadAllText(_cidFile))
        Assert.Equal({"BE1-11 BEST61850™ Template Selection", "Device Connection", "Network Settings Are Different", "Login", "Successful", "Restart Device", "Device Connection", "Workspace Changed"}, _seen)
        Assert.Equal(cidName, downloaded)
        DeviceKey(Sub(device) Assert.Equal({CByte(0)}, device.ReadBytes(1014)))
    End Sub

    <Fact>
    Public Sub AWrongPasswordIsRefusedAndGrantsNoAccess()
        StartDevice("BE1-11")
        _password = "guess"
        _answers("Invalid Username or Password.") = DialogResult.Cancel
        OnUiThread(Sub()
                       Dim comm As New CommServiceManager(ProgramData.MAX_TX_LIMIT)
                       Assert.True(comm.Connect(Keys()))
                       Assert.False(comm.CheckAccessLevel(ISecurity.AccessLevels.Administrator, False))
                       Assert.Equal(ISecurity.AccessLevels.NoAccess, comm.GetAccessLevel())
                       comm.Disconnect()
                   End Sub)
        Assert.Equal({"Device Connection", "Login", "Invalid Username or Password."}, _seen)
    End Sub

    <Fact>
    Public Sub ADeviceOfAnotherModelIsRefused()
        StartDevice("BE1-12")
        OnUiThread(Sub()
                       Dim comm As New CommServiceManager(ProgramData.MAX_TX_LIMIT)
                       Assert.False(comm.Connect(Keys()))
                       Assert.False(comm.IsOpen)
                   End Sub)
        Assert.Equal({"Device Connection", "Device Not Valid"}, _seen)
    End Sub
End Class
