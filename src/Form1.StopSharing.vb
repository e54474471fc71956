' Stops the Windows Mobile hotspot on any connection profile where it is running, then renames its
' access point to the machine name. Each profile is tried in its own Try block, so one failure
' does not stop the rest, and the internet profile is then tried again separately. Afterwards the
' form's sharing state is cleared, a tray balloon is shown, and any open share dialog is closed
' with OK.
Imports Windows.Networking.Connectivity
Imports Windows.Networking.NetworkOperators

Partial Public Class Form1
    Inherits Form

    Private Async Function StopWifiSharing() As Task
        Try
            ' Iterate over the connection profiles, stop the Mobile hotspot if running and reset its SSID to the machine name
            For Each profile As ConnectionProfile In NetworkInformation.GetConnectionProfiles()
                Try
                    ' Any exception from creating the manager or from the stop and configure calls
                    ' lands in the empty Catch, and the loop moves on to the next profile.
                    Dim tm As NetworkOperatorTetheringManager = NetworkOperatorTetheringManager.CreateFromConnectionProfile(profile)
                    If tm.TetheringOperationalState = TetheringOperationalState.On Then
                        Await tm.StopTetheringAsync()
                        Dim config As NetworkOperatorTetheringAccessPointConfiguration = tm.GetCurrentAccessPointConfiguration()
                        Dim ssid As String = Environment.MachineName
                        ' The name is cut to the 32-character SSID limit; for example, a
                        ' 40-character machine name keeps only its first 32 characters.
                        If ssid.Length > 32 Then
                            ssid = ssid.Substring(0, 32)
                        End If
                        config.Ssid = ssid
                        Await tm.ConfigureAccessPointAsync(config)
                    End If
                Catch
                End Try
            Next

            ' Extra: also try the internet connection profile
            Dim internetProfile As ConnectionProfile = NetworkInformation.GetInternetConnectionProfile()
            If internetProfile IsNot Nothing Then
                Try
                    Dim tm As NetworkOperatorTetheringManager = NetworkOperatorTetheringManager.CreateFromConnectionProfile(internetProfile)
                    ' If the loop already stopped this hotspot, its state should no longer be On,
                    ' so it is not stopped a second time.
                    If tm.TetheringOperationalState = TetheringOperationalState.On Then
                        Await tm.StopTetheringAsync()
                        Dim config As NetworkOperatorTetheringAccessPointConfiguration = tm.GetCurrentAccessPointConfiguration()
                        Dim ssid As String = Environment.MachineName
                        If ssid.Length > 32 Then
                            ssid = ssid.Substring(0, 32)
                        End If
                        config.Ssid = ssid
                        Await tm.ConfigureAccessPointAsync(config)
                    End If
                Catch
                End Try
            End If

            ' This runs even when no hotspot was found or every attempt failed.
            _isWifiSharingActive = False
            _activeSsid = Nothing
            _activePassword = Nothing
            _activeAdapterName = Nothing

            NotifyIcon1.ShowBalloonTip(1000, "Wi-Fi sharing", "Wi-Fi sharing has been stopped", ToolTipIcon.None)

            If _activeWifiShareDialog IsNot Nothing AndAlso Not _activeWifiShareDialog.IsDisposed Then
                If _activeWifiShareDialog.InvokeRequired Then
                    ' Setting DialogResult on a modal dialog closes it, and Invoke makes that
                    ' happen on the dialog's own UI thread.
                    _activeWifiShareDialog.Invoke(Sub() _activeWifiShareDialog.DialogResult = DialogResult.OK)
                Else
                    _activeWifiShareDialog.DialogResult = DialogResult.OK
                End If
            End If
        Catch ex As Exception
            ' HResult is printed as eight hex digits, so -2147024891 shows as 0x80070005.
            MessageBox.Show(String.Format("Error code: 0x{0:X8}{1}{2}", ex.HResult, Environment.NewLine, ex.Message), "Wi-Fi sharing Error [StopWifiSharing]", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

End Class
