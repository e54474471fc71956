Imports System.IO

''' <summary>
''' Puts recorders of the browser and the Windows shell (msedge.exe, explorer.exe) ahead of stubs/bin
''' on PATH, and records Edge as the default browser as the start command does, so that a test reads
''' what the program hands them.
''' </summary>
Public Module Recorders
    Private ReadOnly Folder As String = Path.Combine(TestContext.CurrentContext.WorkDirectory, "recorders")
    Private ReadOnly LogFile As String = Path.Combine(Folder, "started.log")

    Public Sub Install()
        Directory.CreateDirectory(Folder)
        For Each program In {"msedge.exe", "explorer.exe"}
            File.WriteAllText(Path.Combine(Folder, program), "#!/bin/sh" & vbLf & "echo ""$(basename ""$0"") $*"" >> """ & LogFile & """" & vbLf)
            Process.Start("chmod", $"+x ""{Path.Combine(Folder, program)}""").WaitForExit()
        Next
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(Folder) Then
            Environment.SetEnvironmentVariable("PATH", Folder & ":" & Environment.GetEnvironmentVariable("PATH"))
        End If
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\Shell\Associations\UrlAssociations\https\UserChoice").SetValue("ProgId", "MSEdgeHTM")
        File.Delete(LogFile)
    End Sub

    ''' <summary>
    ''' Waits for the count-th program start and returns all recorded so far, one line each.
    ''' </summary>
    Public Function Started(count As Integer) As String()
        Return TrayProgram.WaitFor(Function()
                                       Dim lines = If(File.Exists(LogFile), File.ReadAllLines(LogFile), {})
                                       Return If(lines.Length >= count, lines, Nothing)
                                   End Function, $"fewer than {count} programs started")
    End Function
End Module
