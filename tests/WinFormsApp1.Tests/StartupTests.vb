Imports Microsoft.Win32
Imports System.Windows.Forms

''' <summary>
''' NonParallelizable, as it starts the program and changes the registry keys that the program
''' reads.
''' </summary>
<TestFixture, NonParallelizable>
Public Class StartupTests
    Private Const RunKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"

    <OneTimeSetUp>
    Public Sub StartProgram()
        ' Windows always has the Run key; the first run only adds its value.
        Registry.CurrentUser.CreateSubKey(RunKey).Dispose()
        ' Deleting the marker key makes the program treat this start as its first run; False keeps
        ' the call from failing when the key is absent.
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\TalreTorVPNE dge", False)
        TrayProgram.Start()
    End Sub

    <OneTimeTearDown>
    Public Sub StopProgram()
        TrayProgram.Stop()
    End Sub

    <Test>
    Public Sub StartServesTheDashboardAndBuildsTheTrayMenu()
        Dim page = Http.GetStringAsync(Dashboard & "/").Result
        StringAssert.Contains("<section id=""mycomputer""", page)

        ' The item texts are read on the UI thread; the superset check ignores any items beyond
        ' those named.
        Dim items = OnUi(Function() Form.ContextMenuStrip1.Items.OfType(Of ToolStripItem)().Select(Function(i) i.Text).ToList())
        Assert.That(items, [Is].SupersetOf({"Open VPN Edge", "Connect", "Disconnect", "Events", "Show notifications", "Start on login", "Update", "Exit"}))
        ' Sharing goes right after "Start on login", behind its own separator.
        Dim startOnLogin = items.IndexOf("Start on login")
        ' Index plus one is the separator, so Sharing sits two places after Start on login.
        Assert.That(items(startOnLogin + 2), [Is].EqualTo("Sharing"))
        Assert.That(OnUi(Function() Form.NotifyIcon1.Visible), [Is].True)
        ' Both timers must run from start-up.
        Assert.That(OnUi(Function() Form.Timer2.Enabled AndAlso Form.Timer3.Enabled), [Is].True)
        ' Opening the menu gives Update the shield, the system's own when the shell has none.
        Assert.That(OnUi(Function() Form.ToolStripMenuItemUpdate.Image), [Is].Not.Null)
    End Sub

    <Test>
    Public Sub FirstRunRegistersAutostart()
        Using autostart = Registry.CurrentUser.OpenSubKey(RunKey)
            ' The Run value is the executable path in quotes, so a path with spaces stays one
            ' command.
            Assert.That(autostart.GetValue("TalreTor VPN Edge"), [Is].EqualTo("""" & Application.ExecutablePath & """"))
        End Using
        Using marker = Registry.CurrentUser.OpenSubKey("SOFTWARE\TalreTorVPNE dge")
            ' FirstRunDone is stored as the string True.
            Assert.That(marker.GetValue("FirstRunDone"), [Is].EqualTo("True"))
        End Using
        ' ToolStripMenuItem23 must be checked, matching the new Run value.
        Assert.That(OnUi(Function() Form.ToolStripMenuItem23.Checked), [Is].True)
    End Sub
End Class
