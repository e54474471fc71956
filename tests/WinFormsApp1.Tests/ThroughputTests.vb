Imports System.Reflection

''' <summary>
''' Uses a bare Form1 and calls its private Timer2_Tick by reflection, so the tray program need not
''' run.
''' </summary>
Public Class ThroughputTests
    Private Shared ReadOnly Tick As MethodInfo = GetType(Form1).GetMethod("Timer2_Tick", BindingFlags.Instance Or BindingFlags.NonPublic)

    ''' <summary>
    ''' Sets a private field of Form1 that holds its value as a string.
    ''' </summary>
    Private Shared Sub SetField(form As Form1, name As String, value As String)
        GetType(Form1).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form, value)
    End Sub

    <Test>
    Public Sub TrafficBetweenTwoReadingsGivesTheNewestSample()
        Dim form As New Form1()
        ' The first tick takes the baseline reading; the three requests before the second tick
        ' make traffic, so its sample is above zero.
        Tick.Invoke(form, {Nothing, EventArgs.Empty})
        For i = 1 To 3
            Http.GetAsync(TelemetryUrl).Wait()
        Next
        Tick.Invoke(form, {Nothing, EventArgs.Empty})
        ' Index 59 holds the newest sample.
        Assert.That(NetworkStatsStore.SendBuffer(59), [Is].GreaterThan(0))
        Assert.That(NetworkStatsStore.RecvBuffer(59), [Is].GreaterThan(0))
        StringAssert.IsMatch("^Send: [0-9.,]+ [KMGT]bps$", form.ToolStripMenuItem12.Text)
        Assert.That(form.ToolStripMenuItem12.Text, [Is].Not.EqualTo("Send: 0 Kbps"))
    End Sub

    <Test>
    Public Sub CounterThatGoesDownCountsAsNoTrafficAndKeepsTheMaximum()
        Dim form As New Form1()
        ' With a maximum of 8192 and a previous reading far above any real one, the next reading
        ' is lower than the last; the test expects a sample of 0 rather than a negative or wrapped
        ' value, and the maximum text left at 8.0 Kbps.
        SetField(form, "maximumBytesSentinTunnelModePersec", "8192")
        form.ToolStripMenuItem14.Text = "Maximum send: 8.0 Kbps"
        SetField(form, "prevBytesSentinTunnelModePersec", "1000000000000000")
        Tick.Invoke(form, {Nothing, EventArgs.Empty})
        Assert.That(form.ToolStripMenuItem12.Text, [Is].EqualTo("Send: 0 Kbps"))
        Assert.That(NetworkStatsStore.SendBuffer(59), [Is].EqualTo(0))
        Assert.That(form.ToolStripMenuItem14.Text, [Is].EqualTo("Maximum send: 8.0 Kbps"))
    End Sub

    <Test>
    Public Sub RatesAreScaledInStepsOf1024()
        Dim form As New Form1()
        ' Each step divides by 1024: 512 gives 0.5 Kbps; 1048575 is one byte short of 1024 × 1024
        ' and stays in Kbps, rounding to 1,024.0; 1048576 is 1.0 Mbps; zero reads 0 Kbps with no
        ' decimal.
        Dim expected = {(0UL, "0 Kbps"), (512UL, "0.5 Kbps"), (1024UL, "1.0 Kbps"), (1048575UL, "1,024.0 Kbps"), (1048576UL, "1.0 Mbps"), (1073741824UL, "1.0 Gbps"), (1099511627776UL, "1.0 Tbps")}
        Assert.That(expected.Select(Function(e) form.FormatBytes(e.Item1)), [Is].EqualTo(expected.Select(Function(e) e.Item2)))
    End Sub
End Class
