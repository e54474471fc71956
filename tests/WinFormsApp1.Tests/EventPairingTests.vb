Imports System.Text
Imports System.Text.Json
Imports System.Threading

''' <summary>
''' How the Events item pairs the RasClient connect (20225) and disconnect (20226) entries into
''' sessions.
''' </summary>
<TestFixture, NonParallelizable>
Public Class EventPairingTests
    Private Const Connected As Integer = 20225
    Private Const Disconnected As Integer = 20226

    <OneTimeSetUp>
    Public Sub StartProgram()
        ' Recorders go onto PATH before the program starts, so the browser the Events item opens
        ' is a recorder whose command line Sessions reads back.
        Recorders.Install()
        TrayProgram.Start()
    End Sub

    <OneTimeTearDown>
    Public Sub StopProgram()
        TrayProgram.Stop()
    End Sub

    <SetUp>
    Public Sub EmptyTheLog()
        ' Deleting the whole log before each test leaves only that test's entries to pair.
        If EventLog.Exists("Application") Then EventLog.Delete("Application")
    End Sub

    ''' <summary>
    ''' Writes one entry with the given id, source and entry name in its message, and returns its
    ''' TimeGenerated in UTC, the value a test expects back as a session's login or logout.
    ''' </summary>
    Private Shared Function Write(eventId As Integer, Optional source As String = "RasClient", Optional entryName As String = "TalreTor VPN Edge") As Date
        If Not EventLog.SourceExists(source) Then EventLog.CreateEventSource(source, "Application")
        Using applicationLog As New EventLog("Application") With {.Source = source}
            applicationLog.WriteEntry($"The connection named {entryName} changed.", EventLogEntryType.Information, eventId)
        End Using
        ' The newest entry in the log is taken as the one just written.
        Dim written = New EventLog("Application").Entries.OfType(Of EventLogEntry)().Last().TimeGenerated.ToUniversalTime()
        ' The 5 ms pause keeps consecutive entries apart in time, so their order and pairing do
        ' not rest on equal timestamps.
        Thread.Sleep(5)
        Return written
    End Function

    ''' <summary>
    ''' Clicks the Events item and returns the sessions it handed to the browser, as (login, logout).
    ''' </summary>
    Private Shared Function Sessions() As List(Of (Date, Date))
        ' Started(0) does not wait; it gives the starts recorded so far.
        Dim before = Recorders.Started(0).Length
        ' The click is made only after the last Events run ends, so its browser start is the next
        ' one recorded.
        WaitFor(Function() Not Form.BackgroundWorker1.IsBusy, "the last Events run never ended")
        Click(Function() Form.ToolStripMenuItem9)
        ' Waits for one start more than before and takes the newest; the recorder writes the
        ' program name and then its arguments, so field 1 is the address.
        Dim address = Recorders.Started(before + 1).Last().Split(" "c)(1)
        ' The payload is everything after the first '=', that of the events query key, with the
        ' #events fragment removed; any base64 padding at its end is kept.
        Dim events = address.Substring(address.IndexOf("=") + 1).Replace("#events", "")
        Using json = JsonDocument.Parse(Encoding.UTF8.GetString(Convert.FromBase64String(events)))
            Return json.RootElement.EnumerateArray().Select(Function(s) (s.GetProperty("ConnectionDateLogin").GetDateTime(), s.GetProperty("ConnectionDateLogout").GetDateTime())).ToList()
        End Using
    End Function

    <Test>
    Public Sub EachDisconnectClosesTheConnectBeforeItAndTheOpenOneIsLeftOut()
        Dim firstLogin = Write(Connected)
        Write(Connected, source:="OtherSource")
        Dim firstLogout = Write(Disconnected)
        Dim secondLogin = Write(Connected)
        Write(Disconnected, entryName:="Other VPN")
        Dim secondLogout = Write(Disconnected)
        Write(Connected)

        Dim paired = Sessions()
        ' Of the seven entries, the OtherSource connect and the disconnect naming Other VPN are
        ' skipped, each remaining disconnect closes the connect just before it, and the last
        ' connect, never closed, is left out: two sessions, newest first.
        Assert.That(paired, [Is].EqualTo({(secondLogin, secondLogout), (firstLogin, firstLogout)}))
    End Sub

    <Test>
    Public Sub OnlyTheTwentyNewestEntriesArePaired()
        Dim logins As New List(Of Date)
        ' Eleven rounds write 22 entries; only the newest 20 are paired, so the first round's
        ' session drops out and ten remain, newest first, hence Skip(1) and Reverse.
        For round = 1 To 11
            logins.Add(Write(Connected))
            Write(Disconnected)
        Next

        Dim paired = Sessions()
        Assert.That(paired.Select(Function(s) s.Item1), [Is].EqualTo(logins.Skip(1).Reverse()))
    End Sub
End Class
