Imports System.IO
Imports System.Net
Imports System.Threading

''' <summary>
''' Stops and starts the telemetry stand-in (stubs/telemetry), whoever started it, so that a test can
''' take the provider's service away.
''' </summary>
Public Module TelemetryServer
    ''' <summary>
    ''' Telemetry.exe is expected beside the test assembly and runs under mono.
    ''' </summary>
    Private ReadOnly Program As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "Telemetry.exe")

    Public Sub [Stop]()
        ' Each all-digit folder under /proc is a process; reading its cmdline throws if the
        ' process ended meanwhile, and that one is skipped.
        For Each processFolder In Directory.GetDirectories("/proc").Where(Function(d) Path.GetFileName(d).All(AddressOf Char.IsDigit))
            Dim commandLine = ""
            Try
                commandLine = File.ReadAllText(Path.Combine(processFolder, "cmdline"))
            Catch
            End Try
            ' Any process whose command line contains Telemetry.exe is killed, whoever started it.
            If commandLine.Contains("Telemetry.exe") Then Process.GetProcessById(CInt(Path.GetFileName(processFolder))).Kill()
        Next
        ' Returns only once the service stops answering.
        TrayProgram.WaitFor(Function() Not Answers(), "the telemetry stand-in kept serving")
    End Sub

    Public Sub Start()
        ' No second copy while one already answers, as both would need port 443.
        If Answers() Then Return
        Process.Start(New ProcessStartInfo("mono", $"""{Program}""") With {.UseShellExecute = False})
        ' The longer limit allows for a first start, which has to make the certificates and update
        ' the trust stores.
        TrayProgram.WaitFor(AddressOf Answers, "the telemetry stand-in did not start", 120)
    End Sub

    Private Function Answers() As Boolean
        ' Any exception, whether a refused connection, a timeout after 5000 ms, a rejected
        ' certificate or an HTTP error status, counts as not answering.
        Try
            Dim request = WebRequest.Create("https://service.example/telemetry/telemetry.php")
            request.Timeout = 5000
            request.GetResponse().Close()
            Return True
        Catch
            Return False
        End Try
    End Function
End Module
