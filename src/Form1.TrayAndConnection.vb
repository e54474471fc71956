Imports System.ComponentModel
Imports System.IO
Imports System.Management
Imports System.Net
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports Microsoft.Win32
Imports QRCoder

Partial Public Class Form1
    Inherits Form

    Public WithEvents NotifyIcon1 As NotifyIcon
    Public WithEvents ContextMenuStrip1 As ContextMenuStrip



    Private Sub Timer1_Tick(sender As Object, e As EventArgs)
        ' When the call succeeds but none of the tested bits is set, connectiontype and the menu
        ' keep their previous values.
        If (InternetGetConnectedState(lngFlags, 0)) = True Then
            'Check if the LAN Internet connection flag is set
            If (lngFlags And 2L) <> 0 Then

                connectiontype = "Local system uses a local area network to connect to the Internet"
                ToolStripMenuItem7.Enabled = True
                ToolStripMenuItem22.Enabled = False
                ToolStripMenuItem20.Visible = False
                ToolStripMenuItem20.Tag = 0

                'The local system uses a LAN to connect to the Internet
            Else
                'Check if the PPP Internet connection flag is set
                If (lngFlags And 1L) <> 0 Then
                    ' Unlike the other branches, this one leaves ToolStripMenuItem20 visibility
                    ' and Tag as they were.
                    connectiontype = "Local system uses a VPN to connect to the Internet"

                    ToolStripMenuItem7.Enabled = False
                    ToolStripMenuItem22.Enabled = True


                Else
                    'Check if the modem Internet connection flag is set
                    If (lngFlags And 64L) <> 0 Then
                        connectiontype = "Local system has a valid connection to the Internet, but it might or might not be currently connected"

                        ToolStripMenuItem7.Enabled = True
                        ToolStripMenuItem22.Enabled = False
                        ToolStripMenuItem20.Visible = False
                        ToolStripMenuItem20.Tag = 0
                        'The local system uses a modem to connect to the Internet
                    Else
                        'Check if the proxy Internet connection flag is set
                        If (lngFlags And 4L) <> 0 Then

                            connectiontype = "Local system uses a proxy server to connect to the Internet"
                            ToolStripMenuItem7.Enabled = True
                            ToolStripMenuItem22.Enabled = False
                            ToolStripMenuItem20.Visible = False
                            ToolStripMenuItem20.Tag = 0
                            'The local system uses a proxy server to connect to the Internet
                        Else
                            'Check if the RAS installed flag is set
                            If (lngFlags And 16L) <> 0 Then

                                connectiontype = "Local system has RAS installed"
                                ToolStripMenuItem7.Enabled = True
                                ToolStripMenuItem22.Enabled = False
                                ToolStripMenuItem20.Visible = False
                                ToolStripMenuItem20.Tag = 0
                                'The local system has RAS installed
                            Else
                                'Check if the offline Internet connection flag is set
                                If (lngFlags And 32L) <> 0 Then

                                    connectiontype = "Local system is in offline mode"
                                    ToolStripMenuItem7.Enabled = True
                                    ToolStripMenuItem22.Enabled = False
                                    ToolStripMenuItem20.Visible = False
                                    ToolStripMenuItem20.Tag = 0
                                    'The local system is in offline mode
                                Else

                                    'No flags set

                                End If
                            End If
                        End If
                    End If
                End If


            End If
        Else
            connectiontype = "Local system is in not connected state"
            NotifyIcon1.Text = connectiontype

            ToolStripMenuItem16.Visible = False
            ToolStripMenuItem16.Text = "Internet IP address: "
            ToolStripMenuItem17.Visible = False
            ToolStripMenuItem17.Text = "Local IP address: "
            SetAllNetworkSpeedInformationToolStrip(False)
            ToolStripSeparator5.Visible = False
            ToolStripMenuItem7.Text = "Connect"
            ToolStripMenuItem20.Visible = False

        End If


        Try
            ' The public IP request, balloons and menu refresh run only when the flag word differs
            ' from the last one handled successfully, so a steady connection costs no network call
            ' per tick.
            If Not (lngFlags = lngFlagsPrevious) Then

                ' The response body is shown verbatim as the public IP, so any change in the
                ' service's output format appears directly in the menu and balloon.
                Dim request = WebRequest.Create("https://service.example/telemetry/telemetry.php")
                Dim response = request.GetResponse()
                Dim publicIp = New StreamReader(response.GetResponseStream()).ReadToEnd
                ' Closed, or it holds one of the two connections allowed to the host.
                response.Close()
                ' connectiontype is compared by its exact text here, in FormClosing and on resume,
                ' so a wording change must be made in every assignment and comparison together.
                If connectiontype = "Local system is in not connected state" Then
                    If ToolStripMenuItem8.Checked = True Then
                        NotifyIcon1.ShowBalloonTip(1000, "Not connected state", connectiontype, ToolTipIcon.None)
                        ToolStripMenuItem16.Visible = False
                        ToolStripMenuItem16.Text = "Internet IP address: "
                        ToolStripMenuItem17.Visible = False
                        ToolStripMenuItem17.Text = "Local IP address: "
                        SetAllNetworkSpeedInformationToolStrip(False)

                        ToolStripSeparator5.Visible = False

                    End If

                Else
                    If connectiontype = "Local system uses a VPN to connect to the Internet" Then
                        ' A GUID file name keeps one run from reading another run's or a stale
                        ' output file.
                        Dim tempPath As String = System.IO.Path.GetTempPath()

                        ' Build a unique GUID-based filename in the temporary path
                        Dim localtempFilePath As String = tempPath & System.Guid.NewGuid().ToString() & ".txt"

                        ' Query the tunnel adapter's addresses into the temporary file
                        Dim addressProcess = New Process()
                        addressProcess.StartInfo.FileName = "cmd.exe"
                        ' cmd, not PowerShell, applies the trailing redirection. The file gets one
                        ' address per line for the adapter whose name matches the name passed to
                        ' rasdial, so the two names must stay identical or the file comes back
                        ' empty.
                        addressProcess.StartInfo.Arguments = "/C powershell.exe $nics = [System.Net.NetworkInformation.NetworkInterface]::GetAllNetworkInterfaces(); " &
                                                        "foreach ($nic in $nics) { if ($nic.name -eq 'TalreTor VPN Edge') {" &
                                                        "$props = $nic.GetIPProperties(); " &
                                                        "$addresses = $props.UnicastAddresses; " &
                                                        "foreach ($addr in $addresses) { write-host $($addr.Address.IPAddressToString) } } }" &
                                                        " > """ & localtempFilePath & """"


                        addressProcess.StartInfo.UseShellExecute = True
                        addressProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                        ' This runs on the timer's UI thread and the wait below has no timeout, so
                        ' the tray menu does not respond until PowerShell exits.
                        addressProcess.Start()

                        ' Wait for the process to finish
                        addressProcess.WaitForExit()
                        ' If the file was not written, ReadAllText throws and the catch block
                        ' reports the not-connected state.
                        Dim localAddresses As String = ""

                        ' Read the temporary output file
                        localAddresses = File.ReadAllText(localtempFilePath)

                        ' Delete the temporary file
                        File.Delete(localtempFilePath)
                        If ToolStripMenuItem8.Checked = True Then
                            NotifyIcon1.ShowBalloonTip(1000, "Connected state", connectiontype & ". Internet IP address: " & publicIp & ", Local IP address: " & localAddresses, ToolTipIcon.None)
                            ToolStripMenuItem16.Visible = True
                            ToolStripMenuItem16.Text = "Internet IP address: " & publicIp

                            ToolStripMenuItem17.Visible = True
                            ToolStripMenuItem17.Text = "Local IP address: " & localAddresses.Replace(vbCrLf, "").Replace(vbLf, "")

                            SetAllNetworkSpeedInformationToolStrip(True)

                            ToolStripSeparator5.Visible = True

                        End If
                    Else

                        If ToolStripMenuItem8.Checked = True Then
                            NotifyIcon1.ShowBalloonTip(1000, "Connected state", connectiontype & ". Internet IP address: " & publicIp, ToolTipIcon.None)
                            ToolStripMenuItem16.Visible = True
                            ToolStripMenuItem16.Text = "Internet IP address: " & publicIp

                            ToolStripMenuItem17.Visible = False
                            ToolStripMenuItem17.Text = "Local IP address: "
                            SetAllNetworkSpeedInformationToolStrip(False)
                            ToolStripSeparator5.Visible = True
                        End If

                    End If
                End If

                ' This is recorded only after the request and menu update succeed; moving it above
                ' the request would let one failed request hide the change for good.
                lngFlagsPrevious = lngFlags


                ' This replaces the connection text set above, so after a successful check the
                ' tooltip shows the local web address; the port must match the one given to
                ' LocalWebServer.
                NotifyIcon1.Text = "VPN Edge Service" & Environment.NewLine & "http://localhost:10239"
                ' This runs even when ToolStripMenuItem8 is unchecked, so the public IP item shows
                ' after every handled change, while ToolStripMenuItem17 and the speed items change
                ' only with that option on.
                ToolStripMenuItem16.Visible = True
                ToolStripMenuItem16.Text = "Internet IP address: " & publicIp

            End If
        Catch ex As Exception
            ' lngFlagsPrevious is not updated on this path, so the next tick still sees the flags
            ' as changed and repeats the request until it succeeds.
            connectiontype = "Local system is in not connected state"
            NotifyIcon1.Text = connectiontype
            ToolStripMenuItem16.Visible = False
            ToolStripMenuItem16.Text = "Internet IP address: "
            ToolStripMenuItem17.Visible = False
            ToolStripMenuItem17.Text = "Local IP address: "
            SetAllNetworkSpeedInformationToolStrip(False)
            ToolStripSeparator5.Visible = False
        End Try

    End Sub
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        Try
            If Not Me.IsHandleCreated Then
                ' Creating the handle raises HandleCreated, so all startup work in
                ' Form1_HandleCreated runs here before the first show; forcing value to False
                ' keeps the form hidden so only the tray icon appears.
                Me.CreateHandle()
                value = False
                ' Mono ticks a form's timers only once the main form has loaded, which it does only
                ' when first shown, so there the form is shown here and hidden again at once.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then MyBase.SetVisibleCore(True)
            End If
            MyBase.SetVisibleCore(value)
            NotifyIcon1.Visible = True
            ContextMenuStrip1.Visible = True
            NotifyIcon1.ContextMenuStrip = ContextMenuStrip1
            NotifyIcon1.ContextMenuStrip.Show()
            NotifyIcon1.ContextMenuStrip.Close()
        Catch ex As Exception

        End Try

    End Sub
    Private Sub Form1_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated
        Try
            ' Port 10239 is also written into the tray tooltip in three places; change them
            ' together. If Start throws, _webServer stays assigned and Stop is still called on
            ' exit.
            Me._webServer = New LocalWebServer(10239)

            Me._webServer.Start()

        Catch ex As Exception
        End Try
        ' Set the initial connection type and state flags
        If (InternetGetConnectedState(lngFlags, 0)) = True Then
            'Check if the LAN Internet connection flag is set
            If (lngFlags And 2L) <> 0 Then

                connectiontype = "Local system uses a local area network to connect to the Internet"


                'The local system uses a LAN to connect to the Internet
            Else
                'Check if the PPP Internet connection flag is set
                If (lngFlags And 1L) <> 0 Then
                    connectiontype = "Local system uses a VPN to connect to the Internet"

                Else
                    'Check if the modem Internet connection flag is set
                    If (lngFlags And 64L) <> 0 Then
                        connectiontype = "Local system has a valid connection to the Internet, but it might or might not be currently connected"

                        'The local system uses a modem to connect to the Internet
                    Else
                        'Check if the proxy Internet connection flag is set
                        If (lngFlags And 4L) <> 0 Then

                            connectiontype = "Local system uses a proxy server to connect to the Internet"

                            'The local system uses a proxy server to connect to the Internet
                        Else
                            'Check if the RAS installed flag is set
                            If (lngFlags And 16L) <> 0 Then

                                connectiontype = "Local system has RAS installed"

                                'The local system has RAS installed
                            Else
                                'Check if the offline Internet connection flag is set
                                If (lngFlags And 32L) <> 0 Then

                                    connectiontype = "Local system is in offline mode"

                                    'The local system is in offline mode
                                Else

                                    'No flags set

                                End If
                            End If
                        End If
                    End If
                End If


            End If
        Else
            connectiontype = "Local system is in not connected state"
            NotifyIcon1.Text = connectiontype

            ToolStripMenuItem16.Visible = False
            ToolStripMenuItem16.Text = "Internet IP address: "
            ToolStripMenuItem17.Visible = False
            ToolStripMenuItem17.Text = "Local IP address: "
            SetAllNetworkSpeedInformationToolStrip(False)
            ToolStripSeparator5.Visible = True

        End If
        'Set the current flags as previous
        lngFlagsPrevious = lngFlags

        Try
            Dim request = WebRequest.Create("https://service.example/telemetry/telemetry.php")
            Dim response = request.GetResponse()
            Dim publicIp = New StreamReader(response.GetResponseStream()).ReadToEnd
            response.Close()

            NotifyIcon1.Text = "VPN Edge Service" & Environment.NewLine & "http://localhost:10239"
            ToolStripMenuItem16.Visible = True
            ToolStripMenuItem16.Text = "Internet IP address: " & publicIp
            ToolStripMenuItem17.Visible = False
            ToolStripMenuItem17.Text = "Local IP address: "
            SetAllNetworkSpeedInformationToolStrip(False)
            ToolStripSeparator5.Visible = True

        Catch ex As Exception
            connectiontype = "Local system is in not connected state"
            NotifyIcon1.Text = connectiontype
            ToolStripMenuItem16.Visible = False
            ToolStripMenuItem16.Text = "Internet IP address: "
            ToolStripMenuItem17.Visible = False
            ToolStripMenuItem17.Text = "Local IP address: "
            SetAllNetworkSpeedInformationToolStrip(False)
            ToolStripSeparator5.Visible = False
        End Try
        ' Timer1 starts only after the initial state is set, so its first comparison is against
        ' these startup flags.
        Timer1.Enabled = True
        AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged

        ' This turns off, for the whole process, the exception normally thrown when a control is
        ' used from a thread other than the one that created it.
        Control.CheckForIllegalCrossThreadCalls = False


        'Initialize the values at startup
        Try
            ' If several instances are returned, the last one's counters become the baseline; a
            ' failed query or missing property leaves the baselines as they were.
            For Each wmiObj As ManagementBaseObject In objIPSecDriver.Get()
                prevBytesReceivedinTunnelModePersec = wmiObj("BytesReceivedinTunnelModePersec").ToString
                prevBytesSentinTunnelModePersec = wmiObj("BytesSentinTunnelModePersec").ToString
            Next

        Catch ex As Exception

        End Try

        Timer2.Enabled = True
        Timer3.Enabled = True
        NotifyIcon1.ContextMenuStrip = ContextMenuStrip1

        ShareSeparator = New ToolStripSeparator()
        ShareConnectionItem = New ToolStripMenuItem("Sharing")

        ' The separator goes right after ToolStripMenuItem23 and the new item after it, hence +1
        ' then +2. If ToolStripMenuItem23 is not in the menu, IndexOf gives -1 and both land at
        ' the top.
        ContextMenuStrip1.Items.Insert(ContextMenuStrip1.Items.IndexOf(ToolStripMenuItem23) + 1, ShareSeparator)
        ContextMenuStrip1.Items.Insert(ContextMenuStrip1.Items.IndexOf(ToolStripMenuItem23) + 2, ShareConnectionItem)

        AddHandler ContextMenuStrip1.Opening, AddressOf ContextMenuStrip1_Opening
        Try
            ' This marker key must keep its exact name; any other name makes every start look like
            ' a first run and re-adds the autostart entry.
            Dim keyName As String = "SOFTWARE\TalreTorVPNE dge"
            Using rootKey As RegistryKey = Registry.CurrentUser.CreateSubKey(keyName)
                Dim runValue As Object = rootKey.GetValue("FirstRunDone")

                ' Open the key where you want to set the value
                Using runKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
                    ' Autostart is written only on the first run; later runs just mirror whether
                    ' the Run value still exists, so a user who removed it is not overridden.
                    If runValue Is Nothing Then
                        ' Set the value
                        runKey.SetValue("TalreTor VPN Edge", """" & Application.ExecutablePath & """")
                        rootKey.SetValue("FirstRunDone", "True")
                        ToolStripMenuItem23.Checked = True
                    Else
                        ' It's not the first run
                        ' Check if the value is present
                        If runKey IsNot Nothing AndAlso runKey.GetValue("TalreTor VPN Edge") IsNot Nothing Then
                            ToolStripMenuItem23.Checked = True
                        Else
                            ToolStripMenuItem23.Checked = False
                        End If
                    End If
                End Using
            End Using

        Catch ex As Exception

        End Try


    End Sub
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The guard keeps the cleanup from running twice if closing is requested again; closing is
        ' never cancelled here.
        If Not isExiting Then
            isExiting = True

            ' Stop Wi-Fi sharing first (critical for cleanup)
            Try
                If _isWifiSharingActive Then
                    ' This waits at most 3 seconds; if sharing has not stopped by then, closing
                    ' goes on while the task keeps running.
                    Task.Run(Function() StopWifiSharing()).Wait(3000)

                End If
            Catch ex As Exception

            End Try

            ' Disconnect VPN connection
            Try
                ' This disconnects only when the last recorded state is the VPN text, so a tunnel
                ' that came up while bit 2 was also set is left connected.
                If connectiontype = "Local system uses a VPN to connect to the Internet" Then
                    Dim disconnectProcess = New Process()
                    disconnectProcess.StartInfo.FileName = "cmd.exe"
                    disconnectProcess.StartInfo.Arguments = "/C powershell.exe rasdial 'TalreTor VPN Edge' /DISCONNECT"
                    disconnectProcess.StartInfo.UseShellExecute = True
                    disconnectProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    disconnectProcess.Start()
                    ' Capped at 5 seconds so a hung rasdial cannot hold up exit.
                    disconnectProcess.WaitForExit(5000)
                End If
            Catch ex As Exception

            End Try


            ' Stop web server
            Try
                If _webServer IsNot Nothing Then
                    _webServer.Stop()

                End If
            Catch ex As Exception

            End Try

            ' Cleanup systray icon
            Try
                ' The icon is hidden before Dispose so it does not stay in the tray after exit.
                NotifyIcon1.Visible = False
                NotifyIcon1.Dispose()
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub


    Public Sub OpenDefaultBrowserInPrivate(ByVal webAddress As String)
        Dim appProgId As String = String.Empty

        Try
            Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\Shell\Associations\UrlAssociations\https\UserChoice", False)
                If regKey IsNot Nothing Then
                    ' Lower-cased because the dictionary keys are lower case and Contains compares
                    ' case-sensitively; a ProgId "ChromeHTML" becomes "chromehtml" and matches
                    ' "chrome". If ProgId is missing, ToString throws, the catch leaves appProgId
                    ' empty, and the plain shell open below is used.
                    appProgId = regKey.GetValue("ProgId").ToString().ToLower()
                End If
            End Using
        Catch
        End Try

        Dim browsers As New Dictionary(Of String, (String, String)) From {
        {"msedge", ("msedge.exe", "-inPrivate")},
        {"chrome", ("chrome.exe", "-incognito")},
        {"firefox", ("firefox.exe", "-private-window")},
        {"opera", ("opera.exe", "-private")},
        {"ie.https", ("iexplore.exe", "-private")}
    }

        For Each kvp In browsers
            ' An empty appProgId contains none of the keys, so it falls through to the plain open.
            If appProgId.Contains(kvp.Key) Then
                Try
                    ' The URL is quoted so spaces or & stay inside one argument; the
                    ' private-window flag follows it.
                    Dim psi As New ProcessStartInfo(kvp.Value.Item1, $"""{webAddress}"" {kvp.Value.Item2}") With {
                        .UseShellExecute = True
                    }
                    ' If the executable cannot be started, the catch moves on to the next entry
                    ' and finally to the plain open below, which uses a normal window.
                    Process.Start(psi)
                    Exit Sub
                Catch
                End Try
            End If
        Next

        Try
            ' This opens the address through its shell association, without a private-window flag.
            Dim psi As New ProcessStartInfo(webAddress) With {.UseShellExecute = True}
            Process.Start(psi)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        OpenDefaultBrowserInPrivate("https://service.example/edge")
    End Sub

    Private Sub NotifyIcon1_MouseClick(sender As Object, e As MouseEventArgs)
        Try
            If e.Button = MouseButtons.Left Then
                ' A left click acts like choosing ToolStripMenuItem21 from the menu.
                ToolStripMenuItem21.PerformClick()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ToolStripMenuItem21_Click(sender As Object, e As EventArgs)
        ' The address that the tooltip shows; the port must match the one given to LocalWebServer.
        OpenDefaultBrowserInPrivate("http://localhost:10239")
    End Sub

    Private Sub SystemEvents_PowerModeChanged(ByVal sender As Object, ByVal e As PowerModeChangedEventArgs)

        Select Case e.Mode
            Case Microsoft.Win32.PowerModes.Resume
                'Check the Internet connection type and state
                If (InternetGetConnectedState(lngFlags, 0)) = True Then
                    'Check if the LAN Internet connection flag is set
                    If (lngFlags And 2L) <> 0 Then

                        connectiontype = "Local system uses a local area network to connect to the Internet"


                        'The local system uses a LAN to connect to the Internet
                    Else
                        'Check if the PPP Internet connection flag is set
                        If (lngFlags And 1L) <> 0 Then
                            connectiontype = "Local system uses a VPN to connect to the Internet"

                        Else
                            'Check if the modem Internet connection flag is set
                            If (lngFlags And 64L) <> 0 Then
                                connectiontype = "Local system has a valid connection to the Internet, but it might or might not be currently connected"

                                'The local system uses a modem to connect to the Internet
                            Else
                                'Check if the proxy Internet connection flag is set
                                If (lngFlags And 4L) <> 0 Then

                                    connectiontype = "Local system uses a proxy server to connect to the Internet"

                                    'The local system uses a proxy server to connect to the Internet
                                Else
                                    'Check if the RAS installed flag is set
                                    If (lngFlags And 16L) <> 0 Then

                                        connectiontype = "Local system has RAS installed"

                                        'The local system has RAS installed
                                    Else
                                        'Check if the offline Internet connection flag is set
                                        If (lngFlags And 32L) <> 0 Then

                                            connectiontype = "Local system is in offline mode"

                                            'The local system is in offline mode
                                        Else

                                            'No flags set

                                        End If
                                    End If
                                End If
                            End If
                        End If


                    End If
                Else
                    connectiontype = "Local system is in not connected state"
                    NotifyIcon1.Text = connectiontype

                End If
                'Set the current flags as previous
                lngFlagsPrevious = lngFlags

                ' lngFlagsPrevious was just set to the resumed flags, so Timer1 sees no change and
                ' neither shows a balloon nor refreshes the IP items for this state. The response
                ' body is not used here; the request only decides which tooltip text is shown.
                Try
                    Dim request = WebRequest.Create("https://service.example/telemetry/telemetry.php")
                    Dim response = request.GetResponse()
                    Dim publicIp = New StreamReader(response.GetResponseStream()).ReadToEnd
                    response.Close()

                    NotifyIcon1.Text = "VPN Edge Service" & Environment.NewLine & "http://localhost:10239"


                Catch ex As Exception
                    connectiontype = "Local system is in not connected state"
                    NotifyIcon1.Text = connectiontype

                End Try

            ' Status changes and suspend need no action.
            Case Microsoft.Win32.PowerModes.StatusChange

            Case Microsoft.Win32.PowerModes.Suspend


        End Select


    End Sub

    Private Sub ToolStripMenuItem5_Click(sender As Object, e As EventArgs)
        OpenDefaultBrowserInPrivate("https://service.example/telemetry/#telemetry")
    End Sub

    Private Sub ToolStripMenuItem6_Click(sender As Object, e As EventArgs)
        Dim certificatePath As String
        ' The certificate is installed beside the program, which a start at logon does not take as
        ' its working directory.
        certificatePath = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "TalreTor VPN Edge Root CA.cer")
        Process.Start("explorer.exe", """" & certificatePath & """")
    End Sub

    Private Sub ToolStripMenuItem7_Click(sender As Object, e As EventArgs)
        Try
            Dim dialProcess = New Process()
            dialProcess.StartInfo.FileName = "cmd.exe"
            ' The profile name must match the adapter name queried in Timer1_Tick. The wait below
            ' blocks the UI thread until rasdial finishes, and ToolStripMenuItem20 is hidden
            ' whether or not dialling succeeded.
            dialProcess.StartInfo.Arguments = "/C powershell.exe rasdial 'TalreTor VPN Edge'"
            dialProcess.StartInfo.UseShellExecute = True
            dialProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

            dialProcess.Start()

            ' Wait for the process to finish
            dialProcess.WaitForExit()

            ToolStripMenuItem20.Visible = False
            ToolStripMenuItem20.Tag = 0
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ToolStripMenuItem22_Click(sender As Object, e As EventArgs)
        Try
            Dim dialProcess = New Process()
            dialProcess.StartInfo.FileName = "cmd.exe"
            ' Same blocking wait; the menu state catches up on the next Timer1 tick once the flags
            ' change.
            dialProcess.StartInfo.Arguments = "/C powershell.exe rasdial 'TalreTor VPN Edge' /DISCONNECT"
            dialProcess.StartInfo.UseShellExecute = True
            dialProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

            dialProcess.Start()

            ' Wait for the process to finish
            dialProcess.WaitForExit()
            ToolStripMenuItem20.Visible = False

            ToolStripMenuItem20.Tag = 0

        Catch ex As Exception

        End Try
    End Sub


    Private Sub ToolStripMenuItem9_Click(sender As Object, e As EventArgs)
        Try
            BackgroundWorker1.WorkerReportsProgress = False
            BackgroundWorker1.WorkerSupportsCancellation = False
            ' If the worker is still busy, RunWorkerAsync throws and the catch ignores the click,
            ' so only one run happens at a time.
            BackgroundWorker1.RunWorkerAsync() ' this method makes your background worker enter it's main loop on a new thread. 
        Catch ex As Exception

        End Try

    End Sub


End Class
