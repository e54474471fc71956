' Drives the tray menu's VPN monitoring features. One timer samples tunnel traffic counters and
' turns the change between readings into send and receive rates, keeping running maxima in form
' fields and formatting them with FormatBytes. Another timer starts a background worker that
' decides how DNS resolution is secured, and a third counts seconds in a menu item's Tag. A menu
' action pairs recent VPN connect and disconnect entries from the Application event log into
' sessions and opens them in a browser page. Opening the menu refreshes the update shield icon and
' the connection-sharing entries, using the Wi-Fi and adapter helpers.
Imports System.IO
Imports System.Net.Dns
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Text
Imports System.Timers
Imports Microsoft.Win32
Imports System.Environment
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Net.NetworkInformation
Imports System.Management
Imports QRCoder
Imports Newtonsoft.Json
Imports System.Net.Sockets
Imports System.Diagnostics
Imports Windows.Networking.Connectivity

Imports Windows.Networking.NetworkOperators


Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Runs on a worker thread, so every menu change goes through Invoke. The menu item is disabled
    ''' while the log is scanned and is restored in Finally, even when reading or serializing fails.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ' Do some time-consuming work on this thread.

        Try
            ' The menu belongs to the UI thread, so it is changed there.
            Invoke(Sub()
                       ToolStripMenuItem9.Text = "Processing ..."
                       ToolStripMenuItem9.Enabled = False
                   End Sub)
            ' A Date left as Nothing is Date.MinValue, so "> Nothing" later means "a disconnect
            ' has been seen".
            Dim connection As Date = Nothing
            Dim disconnection As Date = Nothing
            Dim VPNEvents As New List(Of TalreTorVPNEdgeEvents)

            Dim id As Integer = 0


            ' Keeps only RasClient entries naming the VPN, with ids 20225 and 20226, newest first,
            ' capped at the 20 most recent, so at most 10 sessions can result.
            Dim appLog As New EventLog("Application")
            ' Filter events
            Dim filtered = From logentry In appLog.Entries.OfType(Of EventLogEntry)()
                    Where logentry.Source = "RasClient" And logentry.Message.Contains("TalreTor VPN Edge") And (logentry.InstanceId = 20225 Or logentry.InstanceId = 20226)
                    Order By logentry.TimeGenerated Descending
                    Take 20

            ' Process filtered events
            For Each logentry In filtered

                ' Because entries arrive newest first, a disconnect (20226) is met before its
                ' connect (20225). For example, a disconnect at 10:30 followed by a connect at
                ' 10:00 gives a session lasting 30 minutes. A connect with no later disconnect,
                ' such as a session still open, is skipped.
                If logentry.InstanceId = 20225 Then
                    If disconnection > Nothing Then
                        connection = logentry.TimeGenerated.ToUniversalTime()
                        VPNEvents.Add(New TalreTorVPNEdgeEvents() With {
                                .ID = id,
                                .ConnectionDateLogin = connection,
                                .ConnectionDateLogout = disconnection,
                                .ConnectionLength = disconnection - connection
                            })
                        ' Ids count up from 0 in the order sessions are found, so id 0 is the most
                        ' recent session.
                        id = id + 1
                    End If

                ElseIf logentry.InstanceId = 20226 Then
                    disconnection = logentry.TimeGenerated.ToUniversalTime()
                End If
            Next
            appLog.Dispose()
            ' Serialize the list of VPN events to JSON
            Dim jsonList As String = JsonConvert.SerializeObject(VPNEvents)
            ' The JSON is Base64-encoded so it can travel in the query string without further
            ' escaping.
            Dim URL As String = "https://portal.example/events/?events=" & Convert.ToBase64String(Encoding.UTF8.GetBytes(jsonList)) & "#events"

            OpenDefaultBrowserInPrivate(URL)

        Catch ex As Exception
            ' Ignore errors
        Finally
            Invoke(Sub()
                       ToolStripMenuItem9.Text = "Events"
                       ToolStripMenuItem9.Enabled = True
                   End Sub)
        End Try
        NotifyIcon1.ContextMenuStrip = ContextMenuStrip1
    End Sub


    ''' <summary>
    ''' Each value read is treated as a running counter: the previous reading is subtracted and the
    ''' difference is multiplied by 8, giving bits per tick interval. The first tick compares
    ''' against whatever the previous-value fields were set to.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs)

        Try
            For Each objIPSec As ManagementBaseObject In objIPSecDriver.[Get]()
                Dim BytesSentinTunnelModePersecTemp As Long = CLng(objIPSec("BytesSentinTunnelModePersec").ToString())
                Dim BytesReceivedinTunnelModePersecTemp As Long = CLng(objIPSec("BytesReceivedinTunnelModePersec").ToString())

                Dim NowBytesSentinTunnelModePersec As Long = (8 * (BytesSentinTunnelModePersecTemp -
                    CLng(Me.prevBytesSentinTunnelModePersec)))

                Dim NowBytesReceivedinTunnelModePersec As Long = (8 * (BytesReceivedinTunnelModePersecTemp -
                    CLng(Me.prevBytesReceivedinTunnelModePersec)))

                ' A negative difference, such as after a counter reset, is shown as 0 rather than
                ' passed to CULng, which would throw.
                If NowBytesSentinTunnelModePersec < 0 Then NowBytesSentinTunnelModePersec = 0
                If NowBytesReceivedinTunnelModePersec < 0 Then NowBytesReceivedinTunnelModePersec = 0

                ToolStripMenuItem12.Text = "Send: " & Me.FormatBytes(
                    CULng(NowBytesSentinTunnelModePersec))

                ToolStripMenuItem13.Text = "Receive: " & Me.FormatBytes(
                    CULng(NowBytesReceivedinTunnelModePersec))

                NetworkStatsStore.AddData(NowBytesSentinTunnelModePersec, NowBytesReceivedinTunnelModePersec)
                ' The maxima are kept as strings and compared as doubles, so they survive between
                ' ticks and only ever grow.
                If NowBytesSentinTunnelModePersec > CDbl(Me.maximumBytesSentinTunnelModePersec) Then

                    Me.maximumBytesSentinTunnelModePersec = CStr(NowBytesSentinTunnelModePersec)
                    Me.ToolStripMenuItem14.Text = "Maximum send: " & Me.FormatBytes(
                        CULng(Me.maximumBytesSentinTunnelModePersec))
                End If
                If NowBytesReceivedinTunnelModePersec > CDbl(Me.maximumBytesReceivedinTunnelModePersec) Then

                    Me.maximumBytesReceivedinTunnelModePersec = CStr(NowBytesReceivedinTunnelModePersec)
                    Me.ToolStripMenuItem15.Text = "Maximum recieve: " & Me.FormatBytes(
                        CULng(Me.maximumBytesReceivedinTunnelModePersec))
                End If
                ' The raw readings are saved last, so the next tick's rate uses this tick's values
                ' as its base.
                Me.prevBytesSentinTunnelModePersec = BytesSentinTunnelModePersecTemp.ToString()

                Me.prevBytesReceivedinTunnelModePersec = BytesReceivedinTunnelModePersecTemp.ToString()

            Next
        Catch ex As Exception

        End Try
        NotifyIcon1.ContextMenuStrip = ContextMenuStrip1
    End Sub


    ''' <summary>
    ''' Picks a unit by binary thresholds and divides by that power of 1024. For example, 1,500,000
    ''' falls in the 1048576 to 1073741823 range and gives 1.43, shown as "1.4 Mbps". FormatNumber
    ''' uses the current culture and one decimal place. Any exception returns an empty string.
    ''' </summary>
    Function FormatBytes(ByVal bytes As ULong) As String

        Dim strReturnValue As String = String.Empty


        Try

            Select Case bytes

                Case Is >= 1099511627776

                    Me.DoubleBytes = bytes / 1099511627776

                    strReturnValue = FormatNumber(Me.DoubleBytes, 1) & " Tbps"

                Case 1073741824 To 1099511627775

                    Me.DoubleBytes = bytes / 1073741824

                    strReturnValue = FormatNumber(Me.DoubleBytes, 1) & " Gbps"

                Case 1048576 To 1073741823

                    Me.DoubleBytes = bytes / 1048576

                    strReturnValue = FormatNumber(Me.DoubleBytes, 1) & " Mbps"

                Case 1024 To 1048575

                    Me.DoubleBytes = bytes / 1024

                    strReturnValue = FormatNumber(Me.DoubleBytes, 1) & " Kbps"

                ' Values under 1024 are still shown in Kbps, so 512 becomes "0.5 Kbps".
                Case 1 To 1023

                    Me.DoubleBytes = bytes

                    strReturnValue = FormatNumber(Me.DoubleBytes / 1024, 1) & " Kbps"

                Case 0

                    Me.DoubleBytes = bytes

                    strReturnValue = "0 Kbps"

            End Select

        Catch

            strReturnValue = String.Empty

        End Try


        Return strReturnValue

    End Function

    Private Sub ToolStripMenuItem16_Click(sender As Object, e As EventArgs)
        ' Copies only the address by removing the label prefix that the menu text carries.
        Clipboard.SetText(ToolStripMenuItem16.Text.Replace("Internet IP address: ", ""))
    End Sub

    Private Sub ToolStripMenuItem17_Click(sender As Object, e As EventArgs)
        Clipboard.SetText(ToolStripMenuItem17.Text.Replace("Local IP address: ", ""))
    End Sub

    ''' <summary>
    ''' Skipping the start while the worker is busy keeps overlapping ticks from calling
    ''' RunWorkerAsync on a running worker, which throws.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs)
        Try
            BackgroundWorker2.WorkerReportsProgress = False
            ' Options
            BackgroundWorker2.WorkerSupportsCancellation = False
            ' start process
            If BackgroundWorker2.IsBusy <> True Then
                BackgroundWorker2.RunWorkerAsync()
            End If

        Catch ex As Exception
            ' Ignore errors
        End Try

    End Sub

    Private Sub ToolStripMenuItem19_Click(sender As Object, e As EventArgs)
        OpenDefaultBrowserInPrivate("https://dns.portal.example")
    End Sub

    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()

            For Each unicastAddress As System.Net.NetworkInformation.UnicastIPAddressInformation In nic.GetIPProperties().UnicastAddresses
                If unicastAddress.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then

                    If ToolStripMenuItem17.Text.Replace("Local IP address: ", "") = unicastAddress.Address.ToString() Then
                        Dim properties As IPInterfaceProperties = nic.GetIPProperties()

                        Dim dnsCount As Integer = properties.DnsAddresses.Count
                        Dim dnsServerCount As Integer = properties.DnsAddresses.Count
                    End If

                End If
            Next
        Next

        Try
            ' A fresh GUID name keeps runs from reading each other's output files.
            Dim tempFilePath As String = System.IO.Path.GetTempPath() & Guid.NewGuid().ToString() & ".txt"

            Dim myProcess As New Process
            ' The FOR loop echoes the second token of matching nslookup lines into the temp file.
            ' The redirection sits inside the loop body, so the file is created only when the
            ' lookup prints a matching line.
            myProcess.StartInfo = New ProcessStartInfo() With {
                        .FileName = "cmd.exe",
                        .Arguments = """/C FOR /F ""tokens=2 delims= "" %A in ('2^>NUL NSLOOKUP doh-dns.portal.example ^| FINDSTR /C:"":    ""') do ECHO %A > " & tempFilePath & """", .UseShellExecute = True,
                        .WindowStyle = ProcessWindowStyle.Hidden
                        }
            myProcess.Start()
            myProcess.WaitForExit()
            myProcess.Dispose()
            Try
                ' The read succeeding, meaning the lookup produced output, is what selects the DNS
                ' over HTTPS label. The file's content is not examined.
                Dim output As String = File.ReadAllText(tempFilePath)
                Invoke(Sub() ToolStripMenuItem19.Text = "Secure DNS resolutiton provided by TalreTor DNS over HTTPS")
            Catch ex As Exception
                ' When there is no output file, the label depends on whether the connection type
                ' says traffic goes through the VPN.
                If connectiontype = "Local system uses a VPN to connect to the Internet" Then
                    Invoke(Sub() ToolStripMenuItem19.Text = "Secure DNS resolutiton provided by TalreTor VPN Edge")
                Else
                    Invoke(Sub() ToolStripMenuItem19.Text = "DNS resolutiton not secured")
                End If

            End Try

            ' File.Delete does not throw when the file was never created, so this runs in both
            ' branches.
            System.IO.File.Delete(tempFilePath)
        Catch ex As Exception
            Invoke(Sub() ToolStripMenuItem19.Text = "DNS resolutiton not secured")
        End Try

    End Sub

    Private Sub ToolStripMenuItem18_Click(sender As Object, e As EventArgs)
        OpenDefaultBrowserInPrivate("https://portal.example/speedtest/#speedtest")
    End Sub

    ''' <summary>
    ''' Enables or disables the four traffic-rate items together.
    ''' </summary>
    Sub SetAllNetworkSpeedInformationToolStrip(bVisible As Boolean)
        Me.ToolStripMenuItem12.Enabled = bVisible
        Me.ToolStripMenuItem13.Enabled = bVisible
        Me.ToolStripMenuItem14.Enabled = bVisible
        Me.ToolStripMenuItem15.Enabled = bVisible
    End Sub

    Private Sub Timer4_Tick(sender As Object, e As EventArgs)
        Try
            Dim seconds As Integer = 0
            ' A missing or non-numeric Tag restarts the count, so the first tick stores 1.
            If ToolStripMenuItem20.Tag IsNot Nothing AndAlso IsNumeric(ToolStripMenuItem20.Tag) Then seconds = CInt(ToolStripMenuItem20.Tag)
            seconds += 1
            ToolStripMenuItem20.Tag = seconds
        Catch ex As Exception
            ' ignore errors
        End Try
    End Sub

    Private Sub ContextMenuStrip1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs)
        ' Ensure the menu item shows the security shield / UAC icon before the menu measures items
        Try
            ' The icon is loaded only once. After it is set, later openings skip this step.
            If ToolStripMenuItemUpdate.Image Is Nothing Then
                Dim shield = GetUacShieldIcon()
                If shield IsNot Nothing Then
                    ToolStripMenuItemUpdate.Image = shield
                Else
                    ' Falls back to the stock shield icon when the system icon cannot be loaded.
                    ToolStripMenuItemUpdate.Image = SystemIcons.Shield.ToBitmap()
                End If
            End If
        Catch
            ' ignore icon errors
        End Try

        ' Initialize/update the Share Connection submenu items
        If ShareConnectionItem IsNot Nothing AndAlso ShareSeparator IsNot Nothing Then
            ' Sharing is offered only when the connection goes through the VPN and Windows reports
            ' a tethering-capable profile. The submenu is still repopulated even when it is
            ' hidden.
            If connectiontype = "Local system uses a VPN to connect to the Internet" AndAlso IsWifiSharingAvailable() Then
                ShareConnectionItem.Visible = True
                ShareSeparator.Visible = True
            Else
                ShareConnectionItem.Visible = False
                ShareSeparator.Visible = False
            End If
            PopulateShareConnectionMenu(ShareConnectionItem)
        End If
    End Sub

    ''' <summary>
    ''' Checks if the system has a wifi interface and an internet connection
    ''' that Windows can actually share. Returns False when no wireless adapter
    ''' is present or no connection profile qualifies for tethering.
    ''' </summary>
    Private Function IsWifiSharingAvailable() As Boolean
        Try
            ' First check if a Wi-Fi wireless adapter even exists
            Dim hasWifiAdapter As Boolean = False
            ' An adapter counts unless its status is NotPresent, so a disconnected but installed
            ' Wi-Fi card still qualifies.
            For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                If nic.NetworkInterfaceType = NetworkInterfaceType.Wireless80211 AndAlso
                   nic.OperationalStatus <> OperationalStatus.NotPresent Then
                    hasWifiAdapter = True
                    Exit For
                End If
            Next
            If Not hasWifiAdapter Then Return False

            ' Then verify a shareable internet connection profile exists
            Dim profile As ConnectionProfile = NetworkInformation.GetInternetConnectionProfile()
            ' With no internet profile, the first of all connection profiles is tried instead.
            ' With none at all, sharing is unavailable.
            If profile Is Nothing Then
                Dim profiles = NetworkInformation.GetConnectionProfiles()
                If profiles.Count > 0 Then
                    profile = profiles(0)
                Else
                    Return False
                End If
            End If

            ' Creating the manager throws for profiles that cannot be tethered, and the Catch
            ' turns that into False.
            Dim manager As NetworkOperatorTetheringManager = NetworkOperatorTetheringManager.CreateFromConnectionProfile(profile)
            Return manager IsNot Nothing
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a list of ELMEVIA (VPN) network adapters that match the 'TalreTor VPN Edge' name.
    ''' </summary>
    Private Function GetElmeviaAdapters() As List(Of ElmeviaAdapterInfo)
        Dim result As New List(Of ElmeviaAdapterInfo)()
        Try
            For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                ' Matches adapters by a case-insensitive name prefix, so numbered or suffixed
                ' instances are included.
                If nic.Name.StartsWith("TalreTor VPN Edge", StringComparison.OrdinalIgnoreCase) Then
                    Dim info As New ElmeviaAdapterInfo() With {
                        .Name = nic.Name,
                        .DnsSuffix = If(nic.GetIPProperties().DnsSuffix, String.Empty)
                    }
                    Dim props = nic.GetIPProperties()
                    ' Only the first IPv4 address and mask are kept. An adapter without one is
                    ' still added with those fields unset.
                    For Each unicast In props.UnicastAddresses
                        If unicast.Address.AddressFamily = AddressFamily.InterNetwork Then
                            info.IPv4Address = unicast.Address.ToString()
                            info.SubnetMask = If(unicast.IPv4Mask?.ToString(), String.Empty)
                            Exit For
                        End If
                    Next
                    ' Likewise, only the first IPv4 gateway is recorded.
                    For Each gw In props.GatewayAddresses
                        If gw.Address.AddressFamily = AddressFamily.InterNetwork Then
                            info.DefaultGateway = gw.Address.ToString()
                            Exit For
                        End If
                    Next
                    result.Add(info)
                End If
            Next
        Catch
        End Try
        ' An exception partway through ends the scan, so the adapters gathered so far are returned
        ' and the result may be empty.
        Return result
    End Function

End Class
