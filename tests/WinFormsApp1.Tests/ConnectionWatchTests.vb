Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>
''' NonParallelizable because these tests stop the telemetry service, which TelemetryServer.Stop
''' kills by command line whoever started it, so a test running at the same time would lose it too.
''' </summary>
<TestFixture, NonParallelizable>
Public Class ConnectionWatchTests
    ''' <summary>
    ''' The tooltip expected while the service answers; NotConnected is what both the tooltip and
    ''' Form1.connectiontype read when it does not.
    ''' </summary>
    Private ReadOnly ServiceTooltip As String = "VPN Edge Service" & Environment.NewLine & "http://localhost:10239"
    Private Const NotConnected As String = "Local system is in not connected state"

    <TearDown>
    Public Sub StopProgram()
        ' TelemetryServer.Start returns at once when the service already answers, so this matters
        ' only after a test stopped it, and the next test begins with the service up.
        TrayProgram.Stop()
        TelemetryServer.Start()
    End Sub

    <Test>
    Public Sub StartUpShowsThePublicAddressOnlyWhileTheServiceAnswers()
        TelemetryServer.Start()
        TrayProgram.Start()
        Assert.That(OnUi(Function() Form.ToolStripMenuItem16.Text), [Is].EqualTo("Internet IP address: 127.0.0.1"))
        Assert.That(OnUi(Function() Form.ToolStripMenuItem16.Available), [Is].True)
        Assert.That(OnUi(Function() Form.NotifyIcon1.Text), [Is].EqualTo(ServiceTooltip))
        Assert.That(Http.GetStringAsync(Dashboard & "/api/public-ip").Result, [Is].EqualTo("127.0.0.1"))
        TrayProgram.Stop()

        ' The program is restarted with the service down, so its start-up check runs again and
        ' gets no answer.
        TelemetryServer.Stop()
        TrayProgram.Start()
        Assert.That(Form1.connectiontype, [Is].EqualTo(NotConnected))
        Assert.That(OnUi(Function() Form.NotifyIcon1.Text), [Is].EqualTo(NotConnected))
        Assert.That(OnUi(Function() Form.ToolStripMenuItem16.Available), [Is].False)
        Assert.That(Http.GetStringAsync(Dashboard & "/api/public-ip").Result, [Is].EqualTo("Unknown / Offline"))
    End Sub

    <Test>
    Public Sub ClickOnTheInternetAddressCopiesIt()
        TelemetryServer.Start()
        TrayProgram.Start()
        ' The click and the clipboard read happen in one call on the UI thread, so the text is
        ' read right after the click has run.
        Dim copied = OnUi(Function()
                              Form.ToolStripMenuItem16.PerformClick()
                              Return Clipboard.GetText()
                          End Function)
        Assert.That(copied, [Is].EqualTo("127.0.0.1"))
    End Sub

    <Test>
    Public Sub ResumeAsksTheServiceAgain()
        TelemetryServer.Start()
        TrayProgram.Start()
        Dim powerResume As New PowerModeChangedEventArgs(PowerModes.Resume)
        ' The private resume handler is called by reflection with a null sender, in place of a
        ' real power event.
        Dim onResume = GetType(Form1).GetMethod("SystemEvents_PowerModeChanged", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

        ' Stopping and then restarting the service between two resumes shows the tooltip follows a
        ' fresh check on each resume and is not kept from start-up.
        TelemetryServer.Stop()
        OnUi(Function() onResume.Invoke(Form, {Nothing, powerResume}))
        Assert.That(OnUi(Function() Form.NotifyIcon1.Text), [Is].EqualTo(NotConnected))

        TelemetryServer.Start()
        OnUi(Function() onResume.Invoke(Form, {Nothing, powerResume}))
        Assert.That(OnUi(Function() Form.NotifyIcon1.Text), [Is].EqualTo(ServiceTooltip))
    End Sub
End Class
