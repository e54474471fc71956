Imports System.Collections.Concurrent
Imports System.Data.SqlTypes
Imports System.Diagnostics.Eventing.Reader
Imports System.IO
Imports System.Management
Imports System.Net
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Text.Json
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.Devices
Imports Microsoft.VisualBasic.Logging
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports QRCoder
Imports Windows.Networking.Connectivity
Imports Windows.Networking.NetworkOperators

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Plain data holder for one session: a login time, a logout time and a length. Nothing here
    ''' computes ConnectionLength from the two dates, so it holds whatever the caller assigns.
    ''' </summary>
    Public Class TalreTorVPNEdgeEvents
        Public Property ID As Integer
        Public Property ConnectionDateLogin As DateTime
        Public Property ConnectionDateLogout As DateTime
        Public Property ConnectionLength As TimeSpan
    End Class

    ''' <summary>
    ''' Every string property starts as String.Empty, so a reader gets an empty string rather than
    ''' Nothing for any field that was never filled.
    ''' </summary>
    Private NotInheritable Class ElmeviaAdapterInfo
        Public Property Name As String = String.Empty
        Public Property IPv4Address As String = String.Empty
        Public Property SubnetMask As String = String.Empty
        Public Property DefaultGateway As String = String.Empty
        Public Property DnsSuffix As String = String.Empty
    End Class

    ''' <summary>
    ''' Empty Form subclass; it adds no members or behaviour of its own.
    ''' </summary>
    Private Class WifiShareForm
        Inherits Form
    End Class

    ' ===============================
    ' Dark Mode Helper
    ' ===============================
    Private Function IsDarkModeEnabled() As Boolean
        ' Reads the per-user theme setting. A missing key, a missing value or any read or
        ' conversion error falls through to False, so the caller gets light mode whenever the
        ' setting can't be read.
        Try
            Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Themes\Personalize")
                If key IsNot Nothing Then
                    Dim val = key.GetValue("AppsUseLightTheme")
                    ' AppsUseLightTheme is a DWORD, so CInt succeeds; any value other than 0
                    ' counts as light.
                    If val IsNot Nothing Then
                        ' 0 = Dark Mode; 1 = Light Mode
                        Return CInt(val) = 0
                    End If
                End If
            End Using
        Catch
            ' fallback: assume light mode
        End Try
        Return False
    End Function

    Private Sub ToolStripMenuItem10_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs)

    End Sub

    ' ===============================
    ' Start on Login toggle handler
    ' ===============================
    Private Sub ToolStripMenuItem23_Click(sender As Object, e As EventArgs)
        ' The check state is flipped first, so from here on Checked means the state the user asked
        ' for. The Catch below flips it back, keeping the menu in step with the registry when the
        ' write fails.
        ToolStripMenuItem23.Checked = Not ToolStripMenuItem23.Checked

        Try
            ' Open the registry key for the current user's Run key
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
                If ToolStripMenuItem23.Checked Then
                    ' Add the application to startup
                    ' Get the path of the current executable
                    Dim appPath As String = Application.ExecutablePath
                    ' The path is wrapped in quotes so that Windows treats a path containing
                    ' spaces as a single program name when it runs the entry at logon.
                    key.SetValue("TalreTor VPN Edge", """" & appPath & """")
                Else
                    ' Remove the application from startup
                    If key.GetValue("TalreTor VPN Edge") IsNot Nothing Then
                        key.DeleteValue("TalreTor VPN Edge")
                    End If
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Failed to change startup settings: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Revert the checkbox state if there was an error
            ToolStripMenuItem23.Checked = Not ToolStripMenuItem23.Checked
        End Try
    End Sub

    ' ===============================
    ' Update handler
    ' ===============================
    Private Sub ToolStripMenuItemUpdate_Click(sender As Object, e As EventArgs)
        ' First writes an icon to the temp folder, then builds a PowerShell script, then starts it
        ' elevated and hidden. All the update work runs in that separate process, which stops this
        ' program by name, so nothing after Process.Start can rely on this process still running.
        Try
            ' 1. Extract icon for notification
            Dim iconPath As String = Path.Combine(Path.GetTempPath(), "vpnedge_icon_highres.png")
            Try
                ' If the resource is missing, stream is Nothing and no file is written. The toast
                ' image then points at whatever file already sits at iconPath, or at none.
                Using stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("WinFormsApp1.VPNEdge512.png")
                    If stream IsNot Nothing Then
                        ' File.Create truncates any earlier copy, so each update run rewrites the
                        ' icon.
                        Using fileStream = File.Create(iconPath)
                            stream.CopyTo(fileStream)
                        End Using
                    End If
                End Using
            Catch
            End Try

            ' The icon path goes into XML inside single-quoted strings, so it is XML-escaped, which
            ' leaves it no single quote.
            Dim iconPathXml As String = System.Security.SecurityElement.Escape(iconPath)

            ' 2. Build the script 
            ' We use PowerShell in a hidden window to avoid any UI flash.
            Dim updateScript As String = $"[Windows.UI.Notifications.ToastNotificationManager, Windows.UI.Notifications, ContentType = WindowsRuntime] | Out-Null
[Windows.Data.Xml.Dom.XmlDocument, Windows.Data.Xml.Dom.XmlDocument, ContentType = WindowsRuntime] | Out-Null
$AppId = '{{1AC14E77-02E7-4E5D-B744-2EB1AE5198B7}}\WindowsPowerShell\v1.0\powershell.exe'
$xml = '<toast duration=""long""><visual><binding template=""ToastGeneric""><text>Updating...</text><progress title=""Updating TalreTor VPN Edge"" value=""{{progressValue}}"" status=""{{progressStatus}}""/><image placement=""appLogoOverride"" hint-crop=""circle"" src=""{iconPathXml}""/></binding></visual></toast>'
$toastXml = [Windows.Data.Xml.Dom.XmlDocument]::New()
$toastXml.LoadXml($xml)
$dict = [System.Collections.Generic.Dictionary[string, string]]::New()
$dict.Add('progressValue', '0.0')
$dict.Add('progressStatus', 'Stopping VPN Edge...')
$toastData = [Windows.UI.Notifications.NotificationData]::New($dict)
$toastData.SequenceNumber = 1
$toast = [Windows.UI.Notifications.ToastNotification]::New($toastXml)
$toast.Data = $toastData
$toast.Tag = 'update-vpn-edge'
$notifier = [Windows.UI.Notifications.ToastNotificationManager]::CreateToastNotifier($AppId)
$notifier.Show($toast)
function Update-Toast ($status, $val) {{
    $toastData.SequenceNumber++
    $newDict = [System.Collections.Generic.Dictionary[string, string]]::New()
    $newDict.Add('progressStatus', $status)
    $newDict.Add('progressValue', $val)
    $newData = [Windows.UI.Notifications.NotificationData]::New($newDict)
    $newData.SequenceNumber = $toastData.SequenceNumber
    $notifier.Update($newData, 'update-vpn-edge') | Out-Null
}}
$url = 'https://updates.example/edge/TalreTor%20VPN%20Edge.exe'
$startupFolder = [Environment]::GetFolderPath('Startup')
$destinationPath = Join-Path -Path $startupFolder -ChildPath 'TalreTor VPN Edge.exe'
Get-Process -Name 'TalreTor VPN Edge' -ErrorAction SilentlyContinue | Stop-Process -Force -ErrorAction SilentlyContinue
Start-Sleep -Seconds 2
Update-Toast 'Downloading update...' '0.0'
try {{
    $req = [System.Net.WebRequest]::Create($url)
    $res = $req.GetResponse()
    $total = $res.ContentLength
    $stream = $res.GetResponseStream()
    $file = [System.IO.File]::Create($destinationPath)
    $buffer = New-Object byte[] 65536
    $read = 0
    $downloaded = 0
    $lastPct = -1
    while (($read = $stream.Read($buffer, 0, $buffer.Length)) -gt 0) {{
        $file.Write($buffer, 0, $read)
        $downloaded += $read
        if ($total -gt 0) {{
            $pct = [math]::Round($downloaded / $total, 2)
            if ($pct -ne $lastPct) {{
                $lastPct = $pct
                $strPct = $pct.ToString('0.00', [System.Globalization.CultureInfo]::InvariantCulture)
                Update-Toast ""Downloading update... ($([math]::Round($downloaded/1024/1024,1)) MB)"" $strPct
            }}
        }}
    }}
    $file.Close()
    $stream.Close()
    $res.Close()
}} catch {{
    Update-Toast 'Download failed!' '1.0'
    Start-Sleep -Seconds 3
    exit
}}
Update-Toast 'Starting...' '1.0'
Start-Process -FilePath $destinationPath
$notifier.Hide($toast)
$xml2 = '<toast><visual><binding template=""ToastGeneric""><text>Update</text><text>TalreTor VPN Edge has been successfully updated to the latest version</text><image placement=""appLogoOverride"" hint-crop=""circle"" src=""{iconPathXml}""/></binding></visual><actions><action content=""Open TalreTor VPN Edge"" activationType=""protocol"" arguments=""http://localhost:10239"" /></actions></toast>'
$toastXml2 = [Windows.Data.Xml.Dom.XmlDocument]::New()
$toastXml2.LoadXml($xml2)
$toast2 = [Windows.UI.Notifications.ToastNotification]::New($toastXml2)
$notifier.Show($toast2)"

            ' In the VB interpolated string, doubled braces turn into single braces, so the toast
            ' XML keeps {progressValue} and {progressStatus} as data-binding placeholders. The
            ' script shows a progress toast and then refreshes it through Update-Toast, which
            ' finds it by its tag and raises SequenceNumber on each call so that updates are not
            ' applied out of order. It kills the running program and waits 2 seconds so the
            ' executable can be overwritten. It then downloads into the Startup folder and
            ' launches the result. Progress is rounded to two decimals and a toast is sent only
            ' when that value changes, so there are at most 101 progress refreshes. For example, 5
            ' MB of 20 MB gives "0.25". When the server sends no length ($total is -1), progress
            ' is never shown. Each double quote is escaped as \" so the whole script survives as
            ' one -Command argument inside the outer quotes.
            Dim psArgs As String = $"-NoProfile -ExecutionPolicy Bypass -WindowStyle Hidden -Command ""{updateScript.Replace("""", "\""")}"""

            ' The runas verb needs UseShellExecute = True and raises a UAC prompt. If the user
            ' declines it, Process.Start throws and the error box below is shown.
            Process.Start(New ProcessStartInfo() With {
                   .FileName = "powershell.exe",
                   .Arguments = psArgs,
                   .UseShellExecute = True,
                   .Verb = "runas",
                   .WindowStyle = ProcessWindowStyle.Hidden
               })

        Catch ex As Exception
            MessageBox.Show("Failed to launch update: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the dialog only when all three values from a successful StartWifiSharingAndShowQr run
    ''' are present. If any one is missing, the call does nothing.
    ''' </summary>
    Private Sub ShowWifiShareDialogIfReady(sender As Object, e As EventArgs)
        If Not String.IsNullOrEmpty(_activeSsid) AndAlso
           Not String.IsNullOrEmpty(_activePassword) AndAlso
           Not String.IsNullOrEmpty(_activeAdapterName) Then

            ' If ContextMenuStrip1 is Nothing, the Else branch calls the dialog directly on the
            ' current thread.
            If ContextMenuStrip1 IsNot Nothing AndAlso ContextMenuStrip1.InvokeRequired Then
                ContextMenuStrip1.Invoke(Sub()
                                             ShowWifiShareDialog(_activeSsid, _activePassword, _activeAdapterName)

                                         End Sub)
            Else

                ShowWifiShareDialog(_activeSsid, _activePassword, _activeAdapterName)

            End If
        End If
    End Sub

    Private Sub ConfirmWifiShareDialog()
        ' Setting DialogResult on a modally shown form closes it with OK. _activeWifiShareDialog
        ' must already refer to the open dialog when this runs.
        _activeWifiShareDialog.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Builds an SSID and password, finds a connection profile that the tethering API will accept,
    ''' then restarts the hotspot with that configuration. On success it stores the values used by
    ''' ShowWifiShareDialogIfReady and opens the share dialog. Every failure path ends in a message
    ''' box rather than an exception to the caller.
    ''' </summary>
    Private Async Function StartWifiSharingAndShowQr(adapterName As String) As Task
        Try
            Dim ssid As String = $"VPNEDGE-{Environment.MachineName}"
            ' SSIDs are limited to 32 octets. "VPNEDGE-" takes 8 characters, so a machine name of
            ' up to 24 characters fits. A 30-character name gives 38 characters, which is cut to
            ' 32.
            If ssid.Length > 32 Then
                ssid = ssid.Substring(0, 32)
            End If

            Dim password As String
            Dim passwordPath As String = GetWifiSharePasswordPath()
            If File.Exists(passwordPath) Then
                password = File.ReadAllText(passwordPath).Trim()
                ' A saved password is reused only if it has at least 8 characters, the WPA2
                ' passphrase minimum. Otherwise a new one is generated and written back to the
                ' file.
                If String.IsNullOrEmpty(password) OrElse password.Length < 8 Then
                    password = GenerateWifiPassword()
                    File.WriteAllText(passwordPath, password)
                End If
            Else
                password = GenerateWifiPassword()
            End If

            Dim internetProfile As ConnectionProfile = Windows.Networking.Connectivity.NetworkInformation.GetInternetConnectionProfile()
            Dim adapterProfile As ConnectionProfile = Nothing
            Dim profiles As IReadOnlyList(Of ConnectionProfile) = Windows.Networking.Connectivity.NetworkInformation.GetConnectionProfiles()
            For Each profile As ConnectionProfile In profiles
                ' The adapter is matched against the profile name, ignoring case. If no name
                ' matches, only the internet profile is tried.
                If String.Equals(profile.ProfileName, adapterName, StringComparison.OrdinalIgnoreCase) Then
                    adapterProfile = profile
                    Exit For
                End If
            Next

            ' The profile named by adapterName is tried before the internet profile.
            ' GetInternetConnectionProfile can return Nothing when there is no internet
            ' connection, and such entries are skipped in the loop below.
            Dim candidates As ConnectionProfile() = If(adapterProfile IsNot Nothing,
                                                       New ConnectionProfile() {adapterProfile, internetProfile},
                                                       New ConnectionProfile() {internetProfile})

            Dim tetheringManager As NetworkOperatorTetheringManager = Nothing
            Dim lastError As String = Nothing
            Dim wifiAdapter As NetworkAdapter = Nothing
            For Each profile As ConnectionProfile In profiles
                ' Interface type 71 is IEEE 802.11 in the IANA ifType list. The first wireless
                ' adapter found is used as the hotspot radio.
                If profile.NetworkAdapter IsNot Nothing AndAlso profile.NetworkAdapter.IanaInterfaceType = 71 Then
                    wifiAdapter = profile.NetworkAdapter
                    Exit For
                End If
            Next

            For Each candidate As ConnectionProfile In candidates
                If candidate IsNot Nothing Then
                    Try
                        Dim manager As NetworkOperatorTetheringManager = Nothing
                        If wifiAdapter IsNot Nothing Then
                            Try
                                ' If creating a manager bound to the Wi-Fi adapter fails, the call
                                ' is retried without an adapter and Windows picks one.
                                manager = NetworkOperatorTetheringManager.CreateFromConnectionProfile(candidate, wifiAdapter)
                            Catch
                                manager = NetworkOperatorTetheringManager.CreateFromConnectionProfile(candidate)
                            End Try
                        Else
                            manager = NetworkOperatorTetheringManager.CreateFromConnectionProfile(candidate)
                        End If
                        ' The first candidate that yields a manager wins. Later candidates are
                        ' tried only when an earlier one throws.
                        tetheringManager = manager
                        Exit For
                    Catch ex As Exception
                        lastError = $"{candidate.ProfileName}: {ex.Message}"
                    End Try
                End If
            Next

            If tetheringManager Is Nothing Then
                ' Only the last candidate's error is reported. The fallback text appears when no
                ' candidate was usable at all.
                MessageBox.Show($"Wi-Fi sharing is not available. {If(lastError, "No suitable network profile found.")}", "Wi-Fi sharing Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' A running hotspot is stopped first so the new SSID and passphrase take effect. The
            ' 1-second pause gives it time to wind down before it is reconfigured.
            If tetheringManager.TetheringOperationalState = TetheringOperationalState.On Then
                Await tetheringManager.StopTetheringAsync()
                Await Task.Delay(1000)
            End If

            ' The current configuration is edited in place, so any settings other than SSID and
            ' passphrase carry over.
            Dim config As NetworkOperatorTetheringAccessPointConfiguration = tetheringManager.GetCurrentAccessPointConfiguration()
            config.Ssid = ssid
            config.Passphrase = password
            Await tetheringManager.ConfigureAccessPointAsync(config)

            Dim result As NetworkOperatorTetheringOperationResult = Await tetheringManager.StartTetheringAsync()
            If result.Status <> TetheringOperationStatus.Success Then
                MessageBox.Show($"Failed to start Wi-Fi sharing: {result.Status} - {result.AdditionalErrorMessage}", "Wi-Fi sharing Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' These fields are set only after a successful start, so ShowWifiShareDialogIfReady
            ' never shows credentials from a failed attempt.
            _isWifiSharingActive = True
            _activeSsid = ssid
            _activePassword = password
            _activeAdapterName = adapterName
            If ContextMenuStrip1 IsNot Nothing Then
                ' Invoke runs the dialog on the form's thread, whichever thread the code resumes
                ' on after the Awaits.
                Invoke(Sub() ShowWifiShareDialog(ssid, password, adapterName))
            End If
        Catch ex As Exception
            ' &H80004005 as a VB Integer literal equals -2147467259, so both tests match the same
            ' HRESULT. That code leads to the advice about Bluetooth sharing.
            If ex.HResult = &H80004005 OrElse ex.HResult = -2147467259 Then
                MessageBox.Show("Failed to start Wi-Fi sharing. This usually happens if Windows Mobile Hotspot is configured to share over Bluetooth." & vbCrLf & vbCrLf &
                                "Please change 'Share my internet connection over' to 'Wi-Fi' in Windows Settings.", "Wi-Fi sharing Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Try
                    ' Opens the Mobile hotspot settings page. A failure to launch it is ignored,
                    ' since the warning has already been shown.
                    Process.Start(New ProcessStartInfo("ms-settings:network-mobilehotspot") With {.UseShellExecute = True})
                Catch
                End Try
            Else
                ' X8 prints the HRESULT as eight hex digits in two's-complement form. For example,
                ' -1 shows as 0xFFFFFFFF.
                MessageBox.Show(String.Format("Error code: 0x{0:X8}{1}{2}", ex.HResult, Environment.NewLine, ex.Message), "Wi-Fi sharing Error [StartWifiSharingAndShowQr]", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
    End Function

End Class
