Namespace Pages
''' <summary>
''' Builds the settings page as an HTML fragment. The host page supplies the settings-group, card,
''' settings-row and no-border styles and the --text-secondary variable.
''' </summary>
Public Module SettingsPage
    ''' <summary>
    ''' The machine name is read on each call, so a rename shows up the next time the page is
    ''' generated.
    ''' </summary>
    Public Function Generate() As String
        ' This is fixed text shown in the User ID row. No user value is read.
        Dim signinText As String = "Sign-in info managed by Windows VPN connection"
        ' Used only as display text in the Server address row. Nothing here connects to it.
        Dim edgeServer As String = "gateway.vpnhost.example"
        ' The local computer's NetBIOS name, shown in the Member hostname row.
        Dim hostname As String = System.Environment.MachineName

        ' Shared CSS for the invisible buttons
        Dim btnBase = "cursor:pointer; padding:8px; border:none; background:transparent; color:var(--text-secondary); border-radius:4px; display:flex; align-items:center; justify-content:center; transition: background 0.2s;"

        ' Common open-in-new icon
        Dim newIcon = "<svg width=""12"" height=""12"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" d=""M38.5,25.5v10c0,3.314-2.686,6-6,6h-20c-3.314,0-6-2.686-6-6v-20c0-3.314,2.686-6,6-6h10""/><line style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""23.5"" y1=""24.5"" x2=""41.5"" y2=""6.5""/><polyline style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""27.5,6.5 41.5,6.5 41.5,20.5 ""/></svg>"

        ' Generate Windows-Specific Tools if running on Windows
        Dim windowsToolsHtml As String = ""
        ' On any other OS, windowsToolsHtml stays empty and its placeholder below adds nothing to
        ' the page.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            ' This is an interpolated string, so a literal brace added here must be written twice.
            ' btnBase is placed inside a double-quoted style attribute, so it must never contain a
            ' double quote. newIcon is inserted as element content, so its quoted attributes are
            ' allowed. Each button only calls runCommand with a /sys/ path, and the local server
            ' must handle that path for the button to do anything.
            windowsToolsHtml = $"

                <div class=""settings-group"">
                    <h2>Windows system tools</h2>
                    <div class=""card"">

                        <div class=""settings-row"">
                            <div class=""settings-label"">
                                <div class=""settings-label-title"">VPN Settings</div>
                                <div class=""settings-label-subtitle"">Open VPN Settings</div>
                            </div>
                            <div class=""settings-value"">
                                <button onclick=""runCommand('/sys/vpn-settings')"" title=""Open VPN Settings"" style=""{btnBase}"">
                                    {newIcon}
                                </button>
                            </div>
                        </div>


                        <div class=""settings-row"">
                            <div class=""settings-label"">
                                <div class=""settings-label-title"">Available network</div>
                                <div class=""settings-label-subtitle"">Show available network</div>
                            </div>
                            <div class=""settings-value"">
                                <button onclick=""runCommand('/sys/show-available-networks')"" title=""Show available network"" style=""{btnBase}"">
                                    {newIcon}
                                </button>
                            </div>
                        </div>


                        <div class=""settings-row"">
                            <div class=""settings-label"">
                                <div class=""settings-label-title"">Network status</div>
                                <div class=""settings-label-subtitle"">Open Network status</div>
                            </div>
                            <div class=""settings-value"">
                                <button onclick=""runCommand('/sys/net-status')"" title=""Open Network status"" style=""{btnBase}"">
                                    {newIcon}
                                </button>
                            </div>
                        </div>

                        <div class=""settings-row"">
                            <div class=""settings-label"">
                                <div class=""settings-label-title"">Firewall</div>
                                <div class=""settings-label-subtitle"">Open Windows Defender Firewall</div>
                            </div>
                            <div class=""settings-value"">
                                <button onclick=""runCommand('/sys/firewall')"" title=""Open Firewall"" style=""{btnBase}"">
                                    {newIcon}
                                </button>
                            </div>
                        </div>

                        <div class=""settings-row"">
                            <div class=""settings-label"">
                                <div class=""settings-label-title"">Windows security</div>
                                <div class=""settings-label-subtitle"">Open Security overview</div>
                            </div>
                            <div class=""settings-value"">
                                <button onclick=""runCommand('/sys/security')"" title=""Open Security"" style=""{btnBase}"">
                                    {newIcon}
                                </button>
                            </div>
                        </div>

                        <div class=""settings-row"">
                            <div class=""settings-label"">
                                <div class=""settings-label-title"">Virus & Threat Protection</div>
                                <div class=""settings-label-subtitle"">Open Defender Antivirus settings</div>
                            </div>
                            <div class=""settings-value"">
                                <button onclick=""runCommand('/sys/virus')"" title=""Open Virus Protection"" style=""{btnBase}"">
                                    {newIcon}
                                </button>
                            </div>
                        </div>

                        <div class=""settings-row"">
                            <div class=""settings-label"">
                                <div class=""settings-label-title"">Device health</div>
                                <div class=""settings-label-subtitle"">Open Performance & Health</div>
                            </div>
                            <div class=""settings-value"">
                                <button onclick=""runCommand('/sys/dev-health')"" title=""Open Device Health"" style=""{btnBase}"">
                                    {newIcon}
                                </button>
                            </div>
                        </div>

                        <div class=""settings-row no-border"">
                            <div class=""settings-label"">
                                <div class=""settings-label-title"">About system</div>
                                <div class=""settings-label-subtitle"">Open System specifications</div>
                            </div>
                            <div class=""settings-value"">
                                <button onclick=""runCommand('/sys/about')"" title=""Open About system"" style=""{btnBase}"">
                                    {newIcon}
                                </button>
                            </div>
                        </div>
                    </div>
                </div>"
        End If

        ' Doubled braces in the script keep the JavaScript function body literal, while
        ' LocalWebServer.RequestToken is read once, when the page is generated, and written into
        ' the query string, so every runCommand call from this page sends that same value. Because
        ' the path is relative, runCommand('/sys/firewall') fetches /sys/firewall?token= followed
        ' by the token from the page's own origin. The response is ignored and a failed fetch is
        ' only logged to the console. The token, signinText, edgeServer, hostname and
        ' windowsToolsHtml are inserted exactly as they are, with no encoding. The runCommand
        ' script is part of this same fragment, so the Windows tool buttons depend on it.
        Dim html As String = $"
            <script>
                function runCommand(endpoint) {{
                    fetch(endpoint + '?token={LocalWebServer.RequestToken}').catch(err => console.error(err));
                }}
            </script>

            <h1>            
                <svg class=""page-icon"" width=""32"" height=""32"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
                            viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
                    <circle style=""fill:none;stroke:currentColor;stroke-width:3;stroke-miterlimit:10;"" cx=""24"" cy=""24"" r=""6.5""/>
                    <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linejoin:round;stroke-miterlimit:10;"" d=""M28.527,39.098
                            c0.156-1.425,0.982-2.69,2.223-3.407s2.75-0.799,4.062-0.222l2.668,1.174c1.921-2.048,3.39-4.523,4.224-7.28l-2.365-1.734
                            C38.183,26.781,37.5,25.434,37.5,24s0.683-2.781,1.839-3.629l2.365-1.734c-0.834-2.757-2.303-5.232-4.224-7.28l-2.668,1.174
                            c-1.312,0.577-2.821,0.495-4.062-0.222s-2.067-1.982-2.223-3.407l-0.318-2.902C26.855,5.684,25.45,5.5,24,5.5
                            s-2.855,0.184-4.209,0.499l-0.318,2.902c-0.156,1.425-0.982,2.69-2.223,3.407s-2.75,0.799-4.062,0.222l-2.668-1.174
                            c-1.921,2.048-3.39,4.523-4.224,7.28l2.365,1.734C9.817,21.219,10.5,22.566,10.5,24s-0.683,2.781-1.839,3.629l-2.365,1.734
                            c0.834,2.757,2.302,5.232,4.224,7.28l2.668-1.174c1.312-0.577,2.821-0.495,4.062,0.222s2.067,1.982,2.223,3.407l0.318,2.902
                            C21.145,42.316,22.55,42.5,24,42.5s2.855-0.184,4.209-0.499L28.527,39.098z""/>
                </svg>
                Settings
            </h1>
            
            <div class=""settings-group"">
                <h2>Secure connection parameters</h2>
                <div class=""card"">
                    <div class=""settings-row"">
                        <div class=""settings-label"">
                            <div class=""settings-label-title"">User ID</div>
                            <div class=""settings-label-subtitle"">This is the unique subscription identifier for the VPN Edge VPN</div>
                        </div>
                        <div class=""settings-value"">
                            <div>{signinText}</div>
                        </div>
                    </div>

                    <div class=""settings-row"">
                        <div class=""settings-label"" style=""padding-left: 24px;"">
                            <div class=""settings-label-title"">Validity</div>
                            <div class=""settings-label-subtitle"">Indicates the validity period of the subscription</div>
                        </div>
                        <div class=""settings-value"">
                            <div>No expiration</div>
                        </div>
                    </div>

                    <div class=""settings-row"">
                        <div class=""settings-label"" style=""padding-left: 24px;"">
                            <div class=""settings-label-title"">Data transfer</div>
                            <div class=""settings-label-subtitle"">Indicates the amount of data transfer included in the subscription</div>
                        </div>
                        <div class=""settings-value"">
                            <div>Unlimited data transfer</div>
                        </div>
                    </div>

                    <div class=""settings-row"">
                        <div class=""settings-label"" style=""padding-left: 24px;"">
                            <div class=""settings-label-title"">Throughput control</div>
                            <div class=""settings-label-subtitle"">Defines the maximum allowed network throughput for the subscription</div>
                        </div>
                        <div class=""settings-value"">
                            <div>No bandwidth limitation, inbound or outbound</div>
                        </div>
                    </div>

                    <div class=""settings-row"">
                        <div class=""settings-label"">
                            <div class=""settings-label-title"">Server address</div>
                            <div class=""settings-label-subtitle"">Specifies the server address, provided as either an FQDN or an IP address</div>
                        </div>
                        <div class=""settings-value"">
                            <div>{edgeServer}</div>
                        </div>
                    </div>

                    <div class=""settings-row no-border"">
                        <div class=""settings-label"">
                            <div class=""settings-label-title"">Member hostname</div>
                            <div class=""settings-label-subtitle"">The hostname of the member machine</div>
                        </div>
                        <div class=""settings-value"">
                            <div>{hostname}</div>
                        </div>
                    </div>


                </div>
            </div>

            {windowsToolsHtml}

            <p>VPN Edge use 10.10.0.0/16 IPv4 addresses as VPN address as an unique IP address to each VPN Edge Adapter in the range of 10.10.0.0/16 subnet.<br><br>"

        ' The Windows tools group, when present, is placed after the connection parameters group
        ' and before the closing address note.
        Return html
    End Function
End Module
End Namespace
