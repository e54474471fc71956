Imports System.IO
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json
Imports System.Windows.Forms

''' <summary>
''' The tray menu's jobs that start Windows programs, through the stand-ins of stubs/bin.
''' </summary>
<TestFixture, NonParallelizable>
Public Class MenuJobTests
    ''' <summary>
    ''' The connection types Form1.connectiontype reads on the VPN and on the LAN.
    ''' </summary>
    Private Const Vpn As String = "Local system uses a VPN to connect to the Internet"
    Private Const Lan As String = "Local system uses a local area network to connect to the Internet"
    Private ReadOnly RasState As String = Environment.GetEnvironmentVariable("RAS_STANDIN_STATE")

    <OneTimeSetUp>
    Public Sub StartProgram()
        TelemetryServer.Start()
        Recorders.Install()
        ' The program starts with the test folder as its current directory; the root CA test later
        ' moves it away.
        Environment.CurrentDirectory = TestContext.CurrentContext.TestDirectory
        ' With the log emptied first, RasClientEvents sees only the events these tests cause.
        If EventLog.Exists("Application") Then EventLog.Delete("Application")
        TrayProgram.Start()
    End Sub

    <OneTimeTearDown>
    Public Sub StopProgram()
        TrayProgram.Stop()
    End Sub

    Private Shared Function RasClientEvents() As List(Of Long)
        Return New EventLog("Application").Entries.OfType(Of EventLogEntry)().Where(Function(e) e.Source = "RasClient" AndAlso e.Message.Contains("TalreTor VPN Edge")).Select(Function(e) e.InstanceId).ToList()
    End Function

    ''' <summary>
    ''' The Order values chain these tests: the connect and disconnect of the first two make the one
    ''' session the third expects, and Exit runs last because it closes the program.
    ''' </summary>
    <Test, Order(1)>
    Public Sub ConnectPutsTheTrayOnTheVpn()
        Click(Function() Form.ToolStripMenuItem7)
        ' Connecting through rasdial leaves a file named after the entry in the state folder.
        Assert.That(File.Exists(Path.Combine(RasState, "TalreTor VPN Edge")))
        Assert.That(RasClientEvents(), [Is].EqualTo({20225L}))
        ' Item 22 becoming enabled is taken as the sign that the tray took up the VPN; the checks
        ' after it depend on that.
        WaitFor(Function() OnUi(Function() Form.ToolStripMenuItem22.Enabled), "the tray never saw the VPN")
        Assert.That(Form1.connectiontype, [Is].EqualTo(Vpn))
        Assert.That(OnUi(Function() Form.ToolStripMenuItem7.Enabled), [Is].False)
        ' The local address item shows only after the VPN branch, balloon included, has run through.
        Assert.That(OnUi(Function() Form.ToolStripMenuItem17.Available), [Is].True)
        ' Timer3 asks for the DNS name every 10 s; it does not resolve here, so the label follows the connection.
        WaitFor(Function() OnUi(Function() Form.ToolStripMenuItem19.Text = "Secure DNS resolutiton provided by TalreTor VPN Edge"), "the DNS item never read the VPN text")
    End Sub

    <Test, Order(2)>
    Public Sub DisconnectReturnsToTheLan()
        ' Disconnecting removes the entry file and adds 20226 after the earlier 20225.
        Click(Function() Form.ToolStripMenuItem22)
        Assert.That(Directory.GetFiles(RasState), [Is].Empty)
        Assert.That(RasClientEvents(), [Is].EqualTo({20225L, 20226L}))
        WaitFor(Function() OnUi(Function() Form.ToolStripMenuItem7.Enabled), "the tray never left the VPN")
        Assert.That(Form1.connectiontype, [Is].EqualTo(Lan))
        WaitFor(Function() OnUi(Function() Form.ToolStripMenuItem19.Text = "DNS resolutiton not secured"), "the DNS item kept the VPN text")
    End Sub

    <Test, Order(3)>
    Public Sub EventsHandTheBrowserTheSessionsOfTheLog()
        Dim changedOffTheUiThread As New List(Of Boolean)
        ' Each text change of the Events item records whether it came from off the UI thread.
        AddHandler Form.ToolStripMenuItem9.TextChanged, Sub() changedOffTheUiThread.Add(Form.InvokeRequired)
        Click(Function() Form.ToolStripMenuItem9)
        ' The recorder writes the program and then its arguments, so the parts are program,
        ' address and -inPrivate.
        Dim browserStart = Recorders.Started(1).Last().Split(" "c)
        Assert.That(browserStart(0), [Is].EqualTo("msedge.exe"))
        Assert.That(browserStart(2), [Is].EqualTo("-inPrivate"))
        StringAssert.StartsWith("https://portal.example/events/?events=", browserStart(1))
        ' The base64 JSON sits after the events= query key and before the #events fragment.
        Dim events = browserStart(1).Substring("https://portal.example/events/?events=".Length).Replace("#events", "")
        Using sessions = JsonDocument.Parse(Encoding.UTF8.GetString(Convert.FromBase64String(events)))
            ' Exactly one session: the connect and disconnect of the first two tests.
            Assert.That(sessions.RootElement.GetArrayLength(), [Is].EqualTo(1))
            Dim session = sessions.RootElement(0)
            Assert.That(session.GetProperty("ConnectionDateLogout").GetDateTime(), [Is].GreaterThan(session.GetProperty("ConnectionDateLogin").GetDateTime()))
        End Using
        ' "Processing ..." and back to "Events", both on the menu's own thread.
        WaitFor(Function() OnUi(Function() changedOffTheUiThread.Count = 2), "the item never read Events again")
        Assert.That(changedOffTheUiThread, [Is].EqualTo({False, False}))
    End Sub

    <Test, Order(4)>
    Public Sub LinkItemsOpenTheirPagesInAPrivateWindow()
        Dim before = Recorders.Started(1).Length
        ' Five link items, then a left click on the tray icon below, make six browser starts.
        For Each item In New Func(Of ToolStripMenuItem)() {Function() Form.ToolStripMenuItem1, Function() Form.ToolStripMenuItem5, Function() Form.ToolStripMenuItem18, Function() Form.ToolStripMenuItem19, Function() Form.ToolStripMenuItem21}
            Click(item)
        Next
        ' The tray icon's private click handler is called by reflection with a left-button
        ' MouseEventArgs and a null sender.
        Dim leftClick = GetType(Form1).GetMethod("NotifyIcon1_MouseClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        OnUi(Function() leftClick.Invoke(Form, {Nothing, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)}))
        ' The browsers start side by side, so their order in the record is not theirs.
        Assert.That(Recorders.Started(before + 6).Skip(before), [Is].EquivalentTo({
            "msedge.exe https://service.example/edge -inPrivate",
            "msedge.exe https://service.example/telemetry/#telemetry -inPrivate",
            "msedge.exe https://portal.example/speedtest/#speedtest -inPrivate",
            "msedge.exe https://dns.portal.example -inPrivate",
            "msedge.exe http://localhost:10239 -inPrivate",
            "msedge.exe http://localhost:10239 -inPrivate"}))
    End Sub

    <Test, Order(5)>
    Public Sub RootCaItemHandsTheCertificateToTheShell()
        Dim before = Recorders.Started(1).Length
        ' Started at logon, the program does not run in its own folder.
        Environment.CurrentDirectory = Path.GetTempPath()
        Click(Function() Form.ToolStripMenuItem6)
        ' The shell gets the certificate file's path as its only argument, and it must name an
        ' existing file although the current directory is now the temp folder.
        Dim shellStart = Recorders.Started(before + 1).Last()
        StringAssert.StartsWith("explorer.exe ", shellStart)
        Dim certificate = shellStart.Substring("explorer.exe ".Length)
        Assert.That(Path.GetFileName(certificate), [Is].EqualTo("TalreTor VPN Edge Root CA.cer"))
        Assert.That(File.Exists(certificate), certificate)
    End Sub

    <Test, Order(6)>
    Public Sub ExitOnTheVpnDisconnectsAndEnds()
        ' Connect again first, so Exit has a VPN to disconnect.
        Click(Function() Form.ToolStripMenuItem7)
        WaitFor(Function() OnUi(Function() Form.ToolStripMenuItem22.Enabled), "the tray never saw the VPN")
        ' The Exit click is queued on the form's thread, and the test then polls IsDisposed
        ' instead of waiting on a call into the closing form.
        Form.BeginInvoke(New Action(AddressOf Form.ToolStripMenuItem3.PerformClick))
        WaitFor(Function() Form.IsDisposed, "Exit did not close the program")
        Assert.That(Directory.GetFiles(RasState), [Is].Empty)
        Assert.That(RasClientEvents().Last(), [Is].EqualTo(20226L))
        ' Once the program has ended the dashboard no longer answers; the failed request surfaces
        ' as an AggregateException from Wait.
        Assert.Throws(Of AggregateException)(Sub() Http.GetStringAsync(Dashboard & "/").Wait())
    End Sub
End Class
