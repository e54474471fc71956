Imports System.Net.Http
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Runs the tray program as its entry point does, Form1.Main on a UI thread of its own, and hands
''' the tests its form and its dashboard.
''' </summary>
Public Module TrayProgram
    Public Const Dashboard As String = "http://127.0.0.1:10239"
    Public Const TelemetryUrl As String = "https://service.example/telemetry/telemetry.php"
    Public ReadOnly Http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(30)}
    Public Form As Form1
    Private _uiThread As Thread
    Private _started As Form1
    Private ReadOnly MainRequested As New AutoResetEvent(False)
    Private ReadOnly MainEnded As New AutoResetEvent(False)

    Public Sub Start()
        ' Mono's Windows Forms posts every completion (BackgroundWorker, Await) to the thread that made
        ' the first window, so each start runs Main on one UI thread that lives as long as the tests.
        If _uiThread Is Nothing Then
            _uiThread = New Thread(Sub()
                                       Do
                                           MainRequested.WaitOne()
                                           ' My.Forms keeps one default instance per thread: the one that Main runs.
                                           _started = WinFormsApp1.My.MyProject.Forms.Form1
                                           Form1.Main()
                                           MainEnded.Set()
                                       Loop
                                   End Sub) With {.IsBackground = True}
            _uiThread.SetApartmentState(ApartmentState.STA)
            _uiThread.Start()
        End If
        _started = Nothing
        MainRequested.Set()
        ' Mono runs Invoke on the caller's own thread until it has recorded the form's UI thread, which
        ' it does once HandleCreated has run: until then the form is not asked anything.
        Form = WaitFor(Function() If(_started IsNot Nothing AndAlso _started.InvokeRequired, _started, Nothing), "Form1 never opened")
        WaitFor(Function() OnUi(Function() Form.Timer1.Enabled), "start-up never reached Timer1")
    End Sub

    ''' <summary>
    ''' Closes the form as Exit does, which ends Form1.Main.
    ''' </summary>
    Public Sub [Stop]()
        If Form Is Nothing Then Return
        If Not Form.IsDisposed Then Form.Invoke(New Action(AddressOf Form.Close))
        Assert.That(MainEnded.WaitOne(TimeSpan.FromSeconds(20)), "Form1.Main did not end")
        Form = Nothing
    End Sub

    Public Function OnUi(Of T)(read As Func(Of T)) As T
        Return DirectCast(Form.Invoke(read), T)
    End Function

    ''' <summary>
    ''' Clicks a menu item on the form's UI thread, as the tray menu does.
    ''' </summary>
    Public Sub Click(item As Func(Of ToolStripMenuItem))
        OnUi(Function()
                 item().PerformClick()
                 Return True
             End Function)
    End Sub

    Public Function WaitFor(Of T)(probe As Func(Of T), failure As String, Optional seconds As Integer = 30) As T
        Dim deadline = DateTime.UtcNow.AddSeconds(seconds)
        Do
            Dim value = probe()
            If value IsNot Nothing AndAlso Not value.Equals(False) Then Return value
            If DateTime.UtcNow > deadline Then Assert.Fail(failure)
            Thread.Sleep(100)
        Loop
    End Function
End Module
