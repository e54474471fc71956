' Builds the Wi-Fi sharing submenu of the tray context menu and the borderless dialog that shows
' the hotspot's QR code and credentials. PopulateShareConnectionMenu rebuilds the submenu on each
' call. It first clears the shared sharing fields when no tethering manager reports a running
' hotspot with a VPNEDGE- name. It then adds, for each adapter that has an address, its details, a
' share entry, a checkbox that keeps the password and, for the adapter being shared, an entry that
' reopens the dialog. ShowWifiShareDialog builds every control in code, encodes the credentials
' with EscapeWifiQr and GenerateQrCodeBitmap, and blocks in ShowDialog. While the dialog is open,
' _activeWifiShareDialog is the only way the close, accent-colour and load handlers reach it.
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Partial Public Class Form1
    Inherits Form

    Private Sub PopulateShareConnectionMenu(parentItem As ToolStripMenuItem)
        ' Remove any previously added sub-items (safe to call repeatedly)
        parentItem.DropDownItems.Clear()

        ' ── Reset wifi sharing state if the hosting service has been stopped ──
        If _isWifiSharingActive Then
            ' Stays False unless some profile's manager reports tethering On with a VPNEDGE- SSID.
            ' Any exception also leaves it False, so a failed query counts the same as a stopped
            ' hotspot.
            Dim serviceActive = False
            Try
                ' Tethering managers are created per connection profile, so every profile is tried
                ' in turn.
                Dim profiles = Windows.Networking.Connectivity.NetworkInformation.GetConnectionProfiles()
                For Each p In profiles
                    ' The inner Try skips a profile whose manager can't be created or read, and
                    ' the loop goes on to the next profile.
                    Try
                        Dim mgr = Windows.Networking.NetworkOperators.NetworkOperatorTetheringManager.CreateFromConnectionProfile(p)
                        If mgr.TetheringOperationalState = Windows.Networking.NetworkOperators.TetheringOperationalState.On Then
                            Dim config = mgr.GetCurrentAccessPointConfiguration()
                            ' The prefix test ignores case. A hotspot started under any other name
                            ' does not keep _isWifiSharingActive set.
                            If config.Ssid.StartsWith("VPNEDGE-", StringComparison.OrdinalIgnoreCase) Then
                                serviceActive = True
                                ' Stops at the first matching hotspot, because one match is enough
                                ' to keep the sharing state.
                                Exit For
                            End If
                        End If
                    Catch
                    End Try
                Next
            Catch
            End Try

            ' All four fields are cleared together. The checkmark and the "Show sharing
            ' credentials" entry built further down test these fields, so they vanish in this same
            ' build.
            If Not serviceActive Then
                _isWifiSharingActive = False
                _activeSsid = Nothing
                _activePassword = Nothing
                _activeAdapterName = Nothing
                ' Reconfigure to remove stale VPNEDGE- SSID so WindowsOS stops showing active state
                Task.Run(Sub()
                             ' Runs on a pool thread, so the blocking Wait below doesn't hold up
                             ' the menu being built. The menu never waits for it, and its errors
                             ' are swallowed.
                             Try
                                 Dim profiles = Windows.Networking.Connectivity.NetworkInformation.GetConnectionProfiles()
                                 For Each p In profiles
                                     Try
                                         Dim mgr = Windows.Networking.NetworkOperators.NetworkOperatorTetheringManager.CreateFromConnectionProfile(p)
                                         ' Unlike the check above, the operational state is not
                                         ' tested here: any profile whose configured SSID still
                                         ' has the prefix is renamed, whether the hotspot is
                                         ' running or not.
                                         Dim config = mgr.GetCurrentAccessPointConfiguration()
                                         If config.Ssid.StartsWith("VPNEDGE-", StringComparison.OrdinalIgnoreCase) Then
                                             Dim machineName = Environment.MachineName
                                             ' Keeps at most 32 characters of the machine name;
                                             ' for example, a 40-character name keeps its first
                                             ' 32.
                                             If machineName.Length > 32 Then machineName = machineName.Substring(0, 32)
                                             config.Ssid = machineName
                                             ' Wait blocks this worker until the new configuration
                                             ' is applied, so profiles are reconfigured one at a
                                             ' time.
                                             mgr.ConfigureAccessPointAsync(config).AsTask().Wait()
                                         End If
                                     Catch
                                     End Try
                                 Next
                             Catch
                             End Try
                         End Sub)
            End If
        End If

        ' Only adapters with an IPv4 address are offered. For example, three adapters, one without
        ' an address, give two entries.
        Dim adapters = GetElmeviaAdapters()
        Dim sharedAdapters = adapters.Where(Function(a) Not String.IsNullOrEmpty(a.IPv4Address)).ToList()

        ' With no usable adapter, the submenu holds only this disabled notice; the share and
        ' password entries are not built.
        If sharedAdapters.Count = 0 Then
            Dim noAdapters As New ToolStripMenuItem("No TalreTor VPN Edge adapter found")
            noAdapters.Enabled = False
            parentItem.DropDownItems.Add(noAdapters)
            Return
        End If

        For Each adapter In sharedAdapters
            Dim target As ToolStripItemCollection
            ' A single adapter puts its items straight into the parent submenu. Two or more
            ' adapters each get their own submenu titled with adapter.Name.
            If sharedAdapters.Count = 1 Then
                target = parentItem.DropDownItems
            Else
                Dim adapterItem As New ToolStripMenuItem(adapter.Name)
                target = adapterItem.DropDownItems
                parentItem.DropDownItems.Add(adapterItem)
            End If

            ' ── Network connection details ──
            Dim vpnConnectionDetailsItem As New ToolStripMenuItem("Network connection details")
            ' These items are disabled so they read as plain text and can't be clicked. An empty
            ' value prints "(none)".
            vpnConnectionDetailsItem.DropDownItems.Add(New ToolStripMenuItem($"IP address: {If(String.IsNullOrEmpty(adapter.IPv4Address), "(none)", adapter.IPv4Address)}") With {.Enabled = False})
            vpnConnectionDetailsItem.DropDownItems.Add(New ToolStripMenuItem($"Subnet mask: {If(String.IsNullOrEmpty(adapter.SubnetMask), "(none)", adapter.SubnetMask)}") With {.Enabled = False})
            vpnConnectionDetailsItem.DropDownItems.Add(New ToolStripMenuItem($"Default gateway: {If(String.IsNullOrEmpty(adapter.DefaultGateway), "(none)", adapter.DefaultGateway)}") With {.Enabled = False})
            target.Add(vpnConnectionDetailsItem)
            target.Add(New ToolStripSeparator())
            ' ── Wi-Fi sharing entry ──
            Dim wifiShareItem As New ToolStripMenuItem("Share my connection over Wi-Fi")
            ' Only the adapter whose name matches the shared one shows a checkmark.
            wifiShareItem.Checked = _isWifiSharingActive AndAlso adapter.Name = _activeAdapterName
            ' Copied per iteration so each click handler shares its own adapter.
            Dim wifiAdapterName As String = adapter.Name

            AddHandler wifiShareItem.Click, Sub(s, e)
                                                ' ── Start Wi-Fi sharing on the UI thread; it then shows the dialog ─────────
                                                ' Click handlers can be raised off the UI thread;
                                                ' Invoke moves the start onto the context menu's
                                                ' thread.
                                                If ContextMenuStrip1 IsNot Nothing AndAlso ContextMenuStrip1.InvokeRequired Then
                                                    ' Invoke is synchronous, so this handler returns
                                                    ' only once StartWifiSharingAndShowQr has returned
                                                    ' on the menu's thread.
                                                    ContextMenuStrip1.Invoke(Sub()
                                                                                 StartWifiSharingAndShowQr(wifiAdapterName)
                                                                             End Sub)
                                                Else
                                                    StartWifiSharingAndShowQr(wifiAdapterName)
                                                End If
                                            End Sub

            target.Add(wifiShareItem)
            target.Add(New ToolStripSeparator())


            ' Each adapter computes the same path, so every adapter's checkbox reads and changes
            ' one shared pair of files.
            Dim storedPasswordPath = GetWifiSharePasswordPath()
            ' The cleared state is kept as the stored path with ".disabled" added, so the old
            ' password stays on disk beside the real file.
            Dim disabledPasswordPath = storedPasswordPath & ".disabled"

            ' Bootstrap: if neither file exists, auto-generate and persist a fresh password
            If Not File.Exists(storedPasswordPath) AndAlso Not File.Exists(disabledPasswordPath) Then
                Dim bootDir = Path.GetDirectoryName(storedPasswordPath)
                ' CreateDirectory creates any missing folders and does nothing if the folder
                ' already exists.
                If bootDir IsNot Nothing Then Directory.CreateDirectory(bootDir)
                ' Runs only while neither file exists. After the checkbox is cleared, the
                ' .disabled file stops a new password being generated on later builds.
                File.WriteAllText(storedPasswordPath, GenerateWifiPassword())
            End If

            ' ── "Always use the same network credential" checkbox ─────────────────────────
            Dim passwordPersistItem As New ToolStripMenuItem("Always use the same network credential")
            ' With CheckOnClick, each click flips Checked and raises CheckedChanged, so the
            ' handler below is the only code that changes the files.
            passwordPersistItem.CheckOnClick = True
            ' Set before the handler is attached, so showing the current state doesn't write or
            ' move any file.
            passwordPersistItem.Checked = File.Exists(storedPasswordPath)

            ' The handler captures this iteration's paths. Checkboxes under other adapters change
            ' the same files but show the new state only after the menu is rebuilt.
            AddHandler passwordPersistItem.CheckedChanged, Sub(s, e)
                                                               If passwordPersistItem.Checked Then
                                                                   ' Enable: create the file holding a generated password
                                                                   Dim dir = Path.GetDirectoryName(storedPasswordPath)
                                                                   If dir IsNot Nothing Then Directory.CreateDirectory(dir)
                                                                   ' When enabling, an existing stored file is kept
                                                                   ' unchanged; a new password is written only when it
                                                                   ' is missing. Any .disabled file is then deleted.
                                                                   If Not File.Exists(storedPasswordPath) Then
                                                                       File.WriteAllText(storedPasswordPath, GenerateWifiPassword())
                                                                   End If
                                                                   If File.Exists(disabledPasswordPath) Then
                                                                       File.Delete(disabledPasswordPath)
                                                                   End If
                                                               Else
                                                                   ' Disable: rename to *.disabled so the password is retained for future re-enabling
                                                                   If File.Exists(storedPasswordPath) Then
                                                                       ' File.Move throws if the destination already
                                                                       ' exists, so an older .disabled file is deleted
                                                                       ' before the stored file is renamed onto that name.
                                                                       If File.Exists(disabledPasswordPath) Then
                                                                           File.Delete(disabledPasswordPath)
                                                                       End If
                                                                       File.Move(storedPasswordPath, disabledPasswordPath)
                                                                   End If
                                                               End If


                                                           End Sub
            target.Add(passwordPersistItem)

            ' ── Sharing credentials (visible only when sharing is active on this adapter) ──
            If _isWifiSharingActive AndAlso adapter.Name = _activeAdapterName Then
                target.Add(New ToolStripSeparator())
                Dim showCredsItem As New ToolStripMenuItem("Show sharing credentials")

                AddHandler showCredsItem.Click, Sub(s, e)
                                                    ' Returns silently if any of the three fields is
                                                    ' empty, for example when the sharing state was
                                                    ' cleared after this menu was built.
                                                    If String.IsNullOrEmpty(_activeSsid) OrElse String.IsNullOrEmpty(_activePassword) OrElse String.IsNullOrEmpty(_activeAdapterName) Then Return
                                                    If ContextMenuStrip1 IsNot Nothing AndAlso ContextMenuStrip1.InvokeRequired Then
                                                        ' The fields are read when the entry is clicked, not
                                                        ' when the menu was built, so the current
                                                        ' credentials are shown.
                                                        ContextMenuStrip1.Invoke(Sub() ShowWifiShareDialog(_activeSsid, _activePassword, _activeAdapterName))
                                                    Else
                                                        ShowWifiShareDialog(_activeSsid, _activePassword, _activeAdapterName)
                                                    End If
                                                End Sub
                target.Add(showCredsItem)
            End If


        Next

    End Sub


    ' ── Wi-Fi share dialog infrastructure ──────────────────────────────────────────────────────

    ' Generates a random 12-character alphanumeric password.
    Private Function GenerateWifiPassword() As String
        ' 36 symbols over 12 positions give 36^12, about 4.7e18 combinations (about 62 bits).
        ' Each index is picked uniformly, without modulo bias: random bytes from 252 up are
        ' dropped, so each of the 36 symbols keeps exactly 7 of the 252 byte values left.
        Dim chars = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789".ToCharArray()
        Dim picked As New List(Of Char)
        Using rng = RandomNumberGenerator.Create()
            Dim randomByte(0) As Byte
            ' Loops until 12 characters are accepted. Bytes 252 to 255 (4 of 256 values) are
            ' thrown away, so on average about 12 × 256 / 252 ≈ 12.2 bytes are drawn.
            While picked.Count < 12
                rng.GetBytes(randomByte)
                ' For example, byte 100 gives 100 Mod 36 = 28. Indices 0–25 are the letters, so 28
                ' is the digit '2'.
                If randomByte(0) < 252 Then picked.Add(chars(randomByte(0) Mod chars.Length))
            End While
        End Using
        Return New String(picked.ToArray())
    End Function

    ' Returns the full path to the WifiSharePassword.txt file in the TalreTor VPN Edge app data folder
    Private Function GetWifiSharePasswordPath() As String
        ' Joins the roaming application data folder, a product subfolder and the file name. The
        ' folder is not created here; callers create it before writing.
        Return Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            "TalreTor VPN Edge",
            "WifiSharePassword.txt")
    End Function

    ' Opens the Wi-Fi share dialog on the UI thread if one is not already open.
    ' The guard flag is cleared once the dialog has closed so it can be re-opened
    ' later (e.g., from the right-click sharing menu).
    Private Sub ShowWifiShareDialog(ssid As String, password As String, adapterName As String)
        ' A second call while a dialog is open returns at once and drops its arguments.
        If _isWifiShareDialogOpen Then Return
        _isWifiShareDialogOpen = True
        ' Finally resets the guard and the dialog reference even if building or showing the dialog
        ' throws, so a later call can open it again.
        Try
            Using wifiShareDialog As New WifiShareForm()
                ' The handlers attached with AddressOf get no dialog reference of their own; they
                ' find the dialog through this field.
                _activeWifiShareDialog = wifiShareDialog
                ' ── Custom plain form (no title-bar buttons) ──────────────────────────────────────────
                wifiShareDialog.StartPosition = FormStartPosition.CenterScreen
                ' With no border there is no system title bar, so the title bar, the close glyph
                ' and dragging are all built by hand below.
                wifiShareDialog.FormBorderStyle = FormBorderStyle.None
                wifiShareDialog.Width = 520
                wifiShareDialog.Height = 630
                wifiShareDialog.ShowInTaskbar = False
                wifiShareDialog.TopMost = True
                Dim dlgFont As Font = New Font("Segoe UI Variable Text", 9, FontStyle.Regular, GraphicsUnit.Point)
                ' When the requested family isn't installed, GDI+ substitutes another font whose
                ' Name differs, and Segoe UI is used instead.
                If dlgFont.Name <> "Segoe UI Variable Text" Then dlgFont = New Font("Segoe UI", 9, FontStyle.Regular, GraphicsUnit.Point)
                wifiShareDialog.Font = dlgFont

                ' Drawn title bar panel
                Dim wifiTitleBar As New Panel() With {
                    .Height = 30,
                    .Dock = DockStyle.Top,
                    .BackColor = ColorTranslator.FromHtml("#f000b0")
                }
                Dim wifiTitleLabel As New Label() With {
                    .Text = "Wi-Fi sharing",
                    .ForeColor = Color.White,
                    .AutoSize = False,
                    .Width = 200,
                    .Height = 30,
                    .TextAlign = ContentAlignment.MiddleLeft,
                    .Location = New Point(10, 0),
                    .Font = New Font(dlgFont.FontFamily, 9, FontStyle.Regular, GraphicsUnit.Point)
                }
                Dim wifiCloseLabel As New Label() With {
                    .Text = String.Empty,
                    .ForeColor = Color.White,
                    .Cursor = Cursors.Hand,
                    .AutoSize = False,
                    .Width = 46,
                    .Height = 30,
                    .TextAlign = ContentAlignment.MiddleCenter,
                    .BackColor = Color.Transparent
                }
                ' Computed once from the dialog's width: 520 − 46 = 474, so the 46-px label sits
                ' at the right end of the bar. It is not anchored.
                wifiCloseLabel.Location = New Point(wifiShareDialog.Width - wifiCloseLabel.Width, 0)
                ' The label's Text is empty; WifiClosePaint draws the X in the label's ForeColor
                ' over a background that the mouse handlers below recolour.
                AddHandler wifiCloseLabel.Paint, AddressOf WifiClosePaint
                AddHandler wifiCloseLabel.MouseEnter, Sub(s, e) wifiCloseLabel.BackColor = Color.Red
                AddHandler wifiCloseLabel.MouseLeave, Sub(s, e) wifiCloseLabel.BackColor = Color.Transparent
                AddHandler wifiCloseLabel.MouseDown, Sub(s, e) wifiCloseLabel.BackColor = Color.DarkRed
                AddHandler wifiCloseLabel.MouseUp, Sub(s, e) wifiCloseLabel.BackColor = Color.Red
                ' Shares its handler with the Close button, so the glyph closes the dialog without
                ' stopping sharing.
                AddHandler wifiCloseLabel.Click, AddressOf DialogCloseButton_Click
                wifiTitleBar.Controls.Add(wifiTitleLabel)
                wifiTitleBar.Controls.Add(wifiCloseLabel)

                ' Drag support — wifiTitleDragging/wifiTitleDragStart captured per-dialog instance
                Dim wifiTitleDragging As Boolean = False
                Dim wifiTitleDragStart As Point = Point.Empty
                Dim wifiTitleDragTarget As Point = Point.Empty
                Dim wifiTitleMouseDown = Sub(obj As Object, wifiTitleEventArgs As MouseEventArgs)
                                             If wifiTitleEventArgs.Button = MouseButtons.Left Then
                                                 wifiTitleDragging = True
                                                 ' Records where the mouse went down, in the sender's
                                                 ' own client coordinates.
                                                 wifiTitleDragStart = wifiTitleEventArgs.Location
                                             End If
                                         End Sub
                Dim wifiTitleMouseMove = Sub(obj As Object, wifiTitleEventArgs As MouseEventArgs)
                                             If wifiTitleDragging Then
                                                 ' The offset from the grab point is turned into
                                                 ' screen coordinates through the dialog, which moves
                                                 ' the dialog by that offset. For example, grabbing
                                                 ' at (100,10) and moving to (130,15) moves the
                                                 ' dialog 30 right and 5 down. For the label, both
                                                 ' points use the label's coordinates, so its own
                                                 ' position cancels out.
                                                 wifiTitleDragTarget = wifiShareDialog.PointToScreen(New Point(wifiTitleEventArgs.X - wifiTitleDragStart.X, wifiTitleEventArgs.Y - wifiTitleDragStart.Y))
                                                 wifiShareDialog.Location = wifiTitleDragTarget
                                             End If
                                         End Sub
                Dim wifiTitleMouseUp = Sub(obj As Object, wifiTitleEventArgs As MouseEventArgs)
                                           wifiTitleDragging = False
                                       End Sub
                ' The same handlers go on both the bar and the title label, because the label
                ' covers part of the bar and would otherwise take those mouse events.
                AddHandler wifiTitleBar.MouseDown, wifiTitleMouseDown
                AddHandler wifiTitleBar.MouseMove, wifiTitleMouseMove
                AddHandler wifiTitleBar.MouseUp, wifiTitleMouseUp
                AddHandler wifiTitleLabel.MouseDown, wifiTitleMouseDown
                AddHandler wifiTitleLabel.MouseMove, wifiTitleMouseMove
                AddHandler wifiTitleLabel.MouseUp, wifiTitleMouseUp
                wifiShareDialog.Controls.Add(wifiTitleBar)

                ' The controls use fixed pixel positions in a 520 × 630 window; the credentials
                ' panel spans y = 120 to 480.
                Dim wifiSharingActiveLabel As New Label() With {
                    .Text = "Wi-Fi sharing is active",
                    .Left = 16,
                    .Top = 46,
                    .AutoSize = True,
                    .Font = New Font("Segoe UI", 12, FontStyle.Regular, GraphicsUnit.Point)
                }
                wifiShareDialog.Controls.Add(wifiSharingActiveLabel)

                ' A MaximumSize of 480 wide and 0 high lets AutoSize wrap long adapter names onto
                ' more lines at a fixed width.
                Dim wifiSharingSubtitleLabel As New Label() With {
                    .Text = $"This PC is now sharing the {adapterName} connection over Wi-Fi",
                    .Left = 20,
                    .Top = 80,
                    .AutoSize = True,
                    .MaximumSize = New Size(wifiShareDialog.Width - 40, 0),
                    .Font = New Font(dlgFont.FontFamily, 9, FontStyle.Regular, GraphicsUnit.Point)
                }
                wifiShareDialog.Controls.Add(wifiSharingSubtitleLabel)

                ' ── QR code + fallback credentials panel ──────────────────────────────────────
                Dim wifiCredentialPanel As New Panel() With {
                    .Left = 20,
                    .Top = 120,
                    .Width = wifiShareDialog.Width - 40,
                    .Height = 360,
                    .BackColor = Color.White
                }
                wifiShareDialog.Controls.Add(wifiCredentialPanel)
                Dim wifiScanLabel As New Label() With {
                    .Text = "Scan the QR code",
                    .Left = 15,
                    .Top = 15,
                    .AutoSize = True,
                    .Font = New Font(dlgFont.FontFamily, 9.5, FontStyle.Bold, GraphicsUnit.Point)
                }
                wifiCredentialPanel.Controls.Add(wifiScanLabel)

                ' ── QR code holding the network credentials ─
                Dim wifiQrPayload = $"WIFI:T:WPA;S:{EscapeWifiQr(ssid)};P:{EscapeWifiQr(password)};;"
                ' Drawn at 200 px, the same as the picture box, so Zoom doesn't rescale it.
                Dim wifiQrBitmap = GenerateQrCodeBitmap(wifiQrPayload, 200)

                Dim wifiQrPictureBox As New PictureBox() With {
                    .Image = wifiQrBitmap,
                    .SizeMode = PictureBoxSizeMode.Zoom,
                    .Width = 200,
                    .Height = 200,
                    .Left = 15,
                    .Top = 45,
                    .BackColor = Color.White
                }
                ' The bitmap stays alive while the dialog is shown and is disposed only after
                ' ShowDialog returns.
                wifiCredentialPanel.Controls.Add(wifiQrPictureBox)
                Dim wifiCredsFallbackLabel As New Label() With {
                    .Text = "Or use the credentials",
                    .Left = 15,
                    .Top = 255,
                    .AutoSize = True,
                    .Font = New Font(dlgFont.FontFamily, 9.5, FontStyle.Bold, GraphicsUnit.Point)
                }
                wifiCredentialPanel.Controls.Add(wifiCredsFallbackLabel)
                Dim wifiNetworkNameLabel As New Label() With {
                    .Text = "Network name",
                    .Left = 15,
                    .Top = 285,
                    .AutoSize = True,
                    .Font = New Font(dlgFont.FontFamily, 9.5, FontStyle.Regular, GraphicsUnit.Point)
                }
                wifiCredentialPanel.Controls.Add(wifiNetworkNameLabel)
                ' A read-only, borderless text box looks like a label but still lets the user
                ' select and copy the SSID.
                Dim wifiSsidBox As New TextBox() With {
                    .Text = ssid,
                    .Left = 215,
                    .Top = 285,
                    .Width = 180,
                    .ReadOnly = True,
                    .BorderStyle = BorderStyle.None,
                    .BackColor = Color.White,
                    .TextAlign = HorizontalAlignment.Left,
                    .Font = New Font(dlgFont.FontFamily, 9.5, FontStyle.Regular, GraphicsUnit.Point)
                }
                wifiCredentialPanel.Controls.Add(wifiSsidBox)
                Dim wifiPasswordLabel As New Label() With {
                    .Text = "Password",
                    .Left = 15,
                    .Top = 320,
                    .AutoSize = True,
                    .Font = New Font(dlgFont.FontFamily, 9.5, FontStyle.Regular, GraphicsUnit.Point)
                }
                wifiCredentialPanel.Controls.Add(wifiPasswordLabel)
                Dim wifiPasswordBox As New TextBox() With {
                    .Text = password,
                    .Left = 215,
                    .Top = 320,
                    .Width = 180,
                    .ReadOnly = True,
                    .BorderStyle = BorderStyle.None,
                    .BackColor = Color.White,
                    .UseSystemPasswordChar = True,
                    .TextAlign = HorizontalAlignment.Left,
                    .Font = New Font(dlgFont.FontFamily, 9.5, FontStyle.Regular, GraphicsUnit.Point)
                }
                wifiCredentialPanel.Controls.Add(wifiPasswordBox)
                ' Wire peek button to toggle UseSystemPasswordChar (now that wifiPasswordBox is defined)
                Dim wifiPasswordPeekButton As New Button() With {
                    .Text = ChrW(&HE18B),
                    .Left = 405,
                    .Top = 316,
                    .Width = 28,
                    .Height = 28,
                    .FlatStyle = FlatStyle.Flat,
                    .Font = New Font("Segoe MDL2 Assets", 11),
                    .Cursor = Cursors.Hand
                }
                wifiPasswordPeekButton.FlatAppearance.BorderSize = 0
                ' Toggles masking only. The box always holds the real password.
                AddHandler wifiPasswordPeekButton.Click, Sub(s, e) wifiPasswordBox.UseSystemPasswordChar = Not wifiPasswordBox.UseSystemPasswordChar
                wifiCredentialPanel.Controls.Add(wifiPasswordPeekButton)
                Dim wifiPasswordCopyButton As New Button() With {
                    .Text = ChrW(&HE8C8),
                    .Left = 437,
                    .Top = 316,
                    .Width = 28,
                    .Height = 28,
                    .FlatStyle = FlatStyle.Flat,
                    .Font = New Font("Segoe MDL2 Assets", 11),
                    .Cursor = Cursors.Hand
                }
                wifiPasswordCopyButton.FlatAppearance.BorderSize = 0
                ' Copies the password parameter itself, whether or not the box is masked.
                AddHandler wifiPasswordCopyButton.Click, Sub(s, e) Clipboard.SetText(password)
                wifiCredentialPanel.Controls.Add(wifiPasswordCopyButton)

                ' ── Additional instructions ───────────────────────────────────────────────────────
                Dim wifiSharingInstructionsLabel As New Label() With {
                    .Text = "You can close this window. The hotspot will remain active in the background.",
                    .Left = 20,
                    .Top = 510,
                    .AutoSize = True,
                    .MaximumSize = New Size(wifiShareDialog.Width - 40, 0),
                    .Font = New Font(dlgFont.FontFamily, 9, FontStyle.Regular, GraphicsUnit.Point)
                }
                wifiShareDialog.Controls.Add(wifiSharingInstructionsLabel)

                ' "Stop sharing" — left corner, anchored bottom-left for viewport resilience
                Dim stopSharingButton As New Button() With {
                    .Text = "Stop sharing",
                    .Left = 20,
                    .Top = (wifiShareDialog.ClientSize.Height - 48),
                    .Width = 110,
                    .Height = 32,
                    .FlatStyle = FlatStyle.Flat,
                    .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left ' ← bottom-left
                }
                stopSharingButton.FlatAppearance.BorderSize = 1
                AddHandler stopSharingButton.Click, AddressOf DialogStopSharingButton_Click
                wifiShareDialog.Controls.Add(stopSharingButton)

                ' "Close" — right corner, anchored bottom-right for viewport resilience
                Dim wifiCloseButton As New Button() With {
                    .Text = "Close",
                    .Left = wifiShareDialog.ClientSize.Width - 100,
                    .Top = (wifiShareDialog.ClientSize.Height - 48),
                    .Width = 80,
                    .Height = 32,
                    .FlatStyle = FlatStyle.Flat,
                    .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right ' ← bottom-right
                }
                wifiCloseButton.FlatAppearance.BorderSize = 1
                AddHandler wifiCloseButton.Click, AddressOf DialogCloseButton_Click
                wifiShareDialog.Controls.Add(wifiCloseButton)

                ' Escape key closes the form without stopping sharing
                wifiShareDialog.KeyPreview = True
                AddHandler wifiShareDialog.KeyDown, Sub(s, e)
                                                        If e.KeyCode = Keys.Escape Then
                                                            ' Cancel is not OK, so after ShowDialog returns, the
                                                            ' background-sharing balloon appears if sharing is
                                                            ' still active.
                                                            wifiShareDialog.DialogResult = DialogResult.Cancel
                                                            wifiShareDialog.Close()
                                                        End If
                                                    End Sub

                ' Apply rounded corners (Windows 11 native DWM attribute + fallback)
                Try
                    ' Reading Handle creates the window before ShowDialog. If the DWM call throws,
                    ' ApplyRoundedCorners clips the window to a region with an 8-px radius
                    ' instead.
                    Dim wifiCornerPref As Integer = DWMWCP_ROUND
                    DwmSetWindowAttribute(wifiShareDialog.Handle, DWMWA_WINDOW_CORNER_PREFERENCE, wifiCornerPref, CUInt(Marshal.SizeOf(GetType(Integer))))
                Catch
                    ApplyRoundedCorners(wifiShareDialog, 8)
                End Try

                ' Shown fires after layout, so centring uses the final size on the screen the
                ' dialog opened on.
                AddHandler wifiShareDialog.Shown, AddressOf WifiHandleCenterForm
                ' A static event keeps a reference to this handler; WifiCleanupAccentBars removes
                ' it on FormClosed, so each opening leaves no subscription behind.
                AddHandler Microsoft.Win32.SystemEvents.UserPreferenceChanged, AddressOf WifiUserPreferenceChanged
                AddHandler wifiShareDialog.FormClosed, AddressOf WifiCleanupAccentBars
                AddHandler wifiShareDialog.Load, AddressOf DialogLoad
                ' Focus starts on Close, so pressing Enter closes the dialog rather than stopping
                ' sharing.
                wifiShareDialog.ActiveControl = wifiCloseButton

                ' Blocks until the dialog closes; everything below runs after that.
                wifiShareDialog.ShowDialog()
                ' The close glyph, the Close button and Escape all end without OK, so any of them
                ' shows the tip while _isWifiSharingActive is still set.
                If wifiShareDialog.DialogResult <> DialogResult.OK AndAlso _isWifiSharingActive Then

                    NotifyIcon1.ShowBalloonTip(1000, "Wi-Fi sharing", "Wi-Fi sharing is still active in the background", ToolTipIcon.None)

                End If

                ' The picture box only shows this bitmap, so it is disposed here once the dialog
                ' has closed.
                wifiQrBitmap.Dispose()
            End Using

        Finally
            _activeWifiShareDialog = Nothing
            _isWifiShareDialogOpen = False
        End Try
    End Sub

    ''' <summary>
    ''' Draws the QR with error-correction level M, scaled to whole pixels per module so that module
    ''' edges stay sharp. The whole-pixel scale comes from fitting ModuleMatrix.Count modules into
    ''' pixelSize − 20; for example, 200 px and a count of 37 give 180 \ 37 = 4.
    ''' </summary>
    Private Function GenerateQrCodeBitmap(content As String, pixelSize As Integer) As Bitmap
        Using qrGenerator As New QRCoder.QRCodeGenerator()
            Dim qrCodeData = qrGenerator.CreateQrCode(content, QRCoder.QRCodeGenerator.ECCLevel.M)
            Using qrCode = New QRCoder.QRCode(qrCodeData)
                Dim margin = 20
                Dim drawingSize = pixelSize - margin
                ' Max keeps the scale at least 1 even when the matrix count is larger than 180.
                Dim pixelsPerModule = Math.Max(1, drawingSize \ qrCodeData.ModuleMatrix.Count)
                ' Quiet zones are not drawn; the white border comes from the cleared canvas around
                ' the code.
                Dim qrCodeBitmap = qrCode.GetGraphic(pixelsPerModule, Color.Black, Color.White, False)
                Dim canvas = New Bitmap(pixelSize, pixelSize)
                Using g = Graphics.FromImage(canvas)
                    g.Clear(Color.White)
                    ' Centres the code on the canvas; for example, a 120-px code on a 200-px
                    ' canvas gives ox = oy = 40.
                    Dim ox = (pixelSize - qrCodeBitmap.Width) \ 2
                    Dim oy = (pixelSize - qrCodeBitmap.Height) \ 2
                    g.DrawImageUnscaled(qrCodeBitmap, ox, oy)
                End Using
                ' The intermediate image is disposed here; the caller owns the returned canvas.
                qrCodeBitmap.Dispose()
                Return canvas
            End Using
        End Using
    End Function

    Private Function EscapeWifiQr(value As String) As String
        ' Backslash is escaped first, so the backslashes added by the later replacements aren't
        ' doubled. For example, a;b\c becomes a\;b\\c.
        Return value _
            .Replace("\", "\\") _
            .Replace("""", "\""") _
            .Replace(";", "\;") _
            .Replace(",", "\,") _
            .Replace(":", "\:")
    End Function

    ''' <summary>
    ''' Builds a rounded rectangle from four quarter arcs of diameter 2r at the corners, joined by
    ''' CloseFigure, and clips the control to it. With r = 8 on a 520 × 630 window, the arcs are 16
    ''' × 16 at (0,0), (504,0), (504,614) and (0,614).
    ''' </summary>
    Private Sub ApplyRoundedCorners(control As Control, radius As Integer)
        Dim updatePath As Action =
            Sub()
                Dim r = radius
                Dim w = control.Width
                Dim h = control.Height
                Dim path As New GraphicsPath()
                path.AddArc(0, 0, r * 2, r * 2, 180, 90)
                path.AddArc(w - r * 2, 0, r * 2, r * 2, 270, 90)
                path.AddArc(w - r * 2, h - r * 2, r * 2, r * 2, 0, 90)
                path.AddArc(0, h - r * 2, r * 2, r * 2, 90, 90)
                path.CloseFigure()
                control.Region = New Region(path)
            End Sub
        updatePath.Invoke()
        ' Rebuilds the region on every resize, so the clip keeps following the control's current
        ' size.
        AddHandler control.Resize, Sub(s, e) updatePath.Invoke()
    End Sub

    ' Draws the close glyph, a thin X, on the empty close label of the drawn title bar.
    Private Sub WifiClosePaint(sender As Object, e As PaintEventArgs)
        Dim closeLabel = DirectCast(sender, Control)
        ' For the 46 × 30 close label the centre is (23,15), so the lines run (18,10)–(28,20) and
        ' (18,20)–(28,10), a 10-px X.
        Dim cx = closeLabel.Width \ 2
        Dim cy = closeLabel.Height \ 2
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        Using glyphPen As New Pen(closeLabel.ForeColor, 1)
            e.Graphics.DrawLine(glyphPen, cx - 5, cy - 5, cx + 5, cy + 5)
            e.Graphics.DrawLine(glyphPen, cx - 5, cy + 5, cx + 5, cy - 5)
        End Using
    End Sub

    ' Closes the dialog only; sharing goes on in the background.
    Private Sub DialogCloseButton_Click(sender As Object, e As EventArgs)
        ' Does nothing when no dialog is open. Close leaves DialogResult unset, so a modal form
        ' returns Cancel.
        _activeWifiShareDialog?.Close()
    End Sub

    ' StopWifiSharing closes the dialog with OK once sharing has stopped.
    Private Async Sub DialogStopSharingButton_Click(sender As Object, e As EventArgs)
        ' The Await hands the UI thread back to the message loop while sharing is stopped.
        Await StopWifiSharing()
    End Sub

    ' Centres the dialog on the screen it is shown on.
    Private Sub WifiHandleCenterForm(sender As Object, e As EventArgs)
        Dim dialog = DirectCast(sender, Form)
        ' Screen.FromControl picks the screen holding most of the dialog; WorkingArea leaves out
        ' the taskbar. For example, a 1920 × 1040 area at (0,0) gives (700, 205).
        Dim area = Screen.FromControl(dialog).WorkingArea
        dialog.Location = New Point(area.Left + (area.Width - dialog.Width) \ 2, area.Top + (area.Height - dialog.Height) \ 2)
    End Sub

    ' Colours the open dialog's drawn title bar with Windows' accent colour, or the product colour
    ' when Windows has none (DWM keeps it as 0xAABBGGRR).
    Private Sub ApplyAccentBars()
        Dim dialog = _activeWifiShareDialog
        If dialog Is Nothing OrElse dialog.IsDisposed Then Return
        Dim accent As Color = ColorTranslator.FromHtml("#f000b0")
        Try
            ' If the key or the value is missing, or anything throws, the fallback colour set
            ' above stays.
            Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\DWM")
                Dim value = key?.GetValue("AccentColor")
                If value IsNot Nothing Then
                    Dim abgr = CInt(value)
                    ' Alpha is dropped. For example, abgr = &H00332211 gives red &H11, green &H22
                    ' and blue &H33.
                    accent = Color.FromArgb(abgr And &HFF, (abgr >> 8) And &HFF, (abgr >> 16) And &HFF)
                End If
            End Using
        Catch
        End Try
        ' Only panels docked to the top of the dialog itself are recoloured, which is the drawn
        ' title bar; the undocked white credentials panel keeps its colour.
        For Each bar In dialog.Controls.OfType(Of Panel)().Where(Function(p) p.Dock = DockStyle.Top)
            bar.BackColor = accent
        Next
    End Sub

    ' Applies the accent again when Windows' colours change while the dialog is open.
    Private Sub WifiUserPreferenceChanged(sender As Object, e As Microsoft.Win32.UserPreferenceChangedEventArgs)
        Dim dialog = _activeWifiShareDialog
        If dialog Is Nothing OrElse dialog.IsDisposed Then Return
        ' UserPreferenceChanged can arrive on another thread, so BeginInvoke posts the update to
        ' the dialog's thread without waiting.
        If dialog.InvokeRequired Then
            dialog.BeginInvoke(New Action(AddressOf ApplyAccentBars))
        Else
            ApplyAccentBars()
        End If
    End Sub

    Private Sub WifiCleanupAccentBars(sender As Object, e As FormClosedEventArgs)
        ' Removes the subscription added when the dialog was built, so each opening adds exactly
        ' one and none remains after closing.
        RemoveHandler Microsoft.Win32.SystemEvents.UserPreferenceChanged, AddressOf WifiUserPreferenceChanged
    End Sub

    ' Applies the light or dark colours that Windows' app theme asks for, then the accent bars.
    Private Sub DialogLoad(sender As Object, e As EventArgs)
        ' Controls that set no colours of their own inherit the BackColor and ForeColor chosen
        ' here.
        Dim dialog = DirectCast(sender, Form)
        If IsDarkModeEnabled() Then
            dialog.BackColor = Color.FromArgb(32, 32, 32)
            dialog.ForeColor = Color.White
        Else
            dialog.BackColor = Color.FromArgb(243, 243, 243)
            dialog.ForeColor = Color.Black
        End If
        ' Load runs before the dialog is visible, and _activeWifiShareDialog is already set, so
        ' the bar has its accent colour on the first paint.
        ApplyAccentBars()
    End Sub

End Class
