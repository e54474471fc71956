' Stand-in for Windows' rasdial, which dials and hangs up Remote Access connections:
'   rasdial NAME              connects the entry NAME
'   rasdial NAME /DISCONNECT  disconnects it
' A connected entry is a file named after it in the folder named by RAS_STANDIN_STATE, where the
' wininet stand-in looks. Each connect and disconnect writes the RasClient event that Windows writes,
' 20225 or 20226, into the Application event log (Mono's local event log, MONO_EVENTLOG_TYPE).
Imports System.Diagnostics
Imports System.IO

Module RasDial
    Function Main(args As String()) As Integer
        Dim stateFolder = Environment.GetEnvironmentVariable("RAS_STANDIN_STATE")
        Dim disconnect = args.Length = 2 AndAlso args(1).Equals("/DISCONNECT", StringComparison.OrdinalIgnoreCase)
        If String.IsNullOrEmpty(stateFolder) OrElse args.Length < 1 OrElse (args.Length = 2 AndAlso Not disconnect) OrElse args.Length > 2 Then
            Console.Error.WriteLine("Usage: rasdial NAME [/DISCONNECT], with RAS_STANDIN_STATE naming the state folder")
            Return 1
        End If

        Dim entryName = args(0)
        Dim entryFile = Path.Combine(stateFolder, entryName)
        If disconnect Then
            If Not File.Exists(entryFile) Then
                Console.WriteLine($"You are not connected to {entryName}.")
                Return 0
            End If
            File.Delete(entryFile)
            WriteRasClientEvent(20226, $"The user {Environment.UserName} has disconnected from the connection named {entryName}.")
        Else
            If File.Exists(entryFile) Then
                Console.WriteLine($"You are already connected to {entryName}.")
                Return 0
            End If
            Directory.CreateDirectory(stateFolder)
            File.WriteAllText(entryFile, DateTime.Now.ToString("o"))
            WriteRasClientEvent(20225, $"The user {Environment.UserName} dialed a connection named {entryName} which has successfully connected.")
            Console.WriteLine($"Successfully connected to {entryName}.")
        End If
        Console.WriteLine("Command completed successfully.")
        Return 0
    End Function

    Private Sub WriteRasClientEvent(eventId As Integer, message As String)
        If Not EventLog.SourceExists("RasClient") Then EventLog.CreateEventSource("RasClient", "Application")
        Using applicationLog As New EventLog("Application") With {.Source = "RasClient"}
            applicationLog.WriteEntry(message, EventLogEntryType.Information, eventId)
        End Using
    End Sub
End Module
