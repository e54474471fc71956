Imports System.Net

Namespace Pages
''' <summary>
''' Builds the TLS/SSL page: whether this PC's traffic is protected by the VPN tunnel, and a button
''' that restarts the program as administrator.
''' </summary>
Public Module SslPage
    ''' <summary>
    ''' Traffic counts as protected only for the exact VPN text that Form1 writes into
    ''' connectiontype.
    ''' </summary>
    Public Function Generate(connectionType As String) As String
        Dim isProtected As Boolean = connectionType = "Local system uses a VPN to connect to the Internet"
        Dim protectionText As String = If(isProtected, "Protected: traffic is encrypted by the VPN Edge tunnel", "Not protected: traffic leaves this PC outside the VPN Edge tunnel")

        Return $"
        <h1>
            <svg class=""page-icon"" width=""32"" height=""32"" version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
                viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
                <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" d=""
                    M24,45.5c14.848-6.254,17.5-16.487,17.5-22.741c0-6.112,0-12.259,0-12.259c-9.711,0-17.5-7-17.5-7s-7.789,7-17.5,7
                    c0,0,0,6.148,0,12.259C6.5,29.013,9.152,39.246,24,45.5z""/>
            </svg>
            TLS/SSL
        </h1>

        <div class=""settings-group"">
            <h2>Connection protection</h2>
            <div class=""card"">

                <div class=""settings-row"">
                    <div class=""settings-label"">
                        <div class=""settings-label-title"">Traffic protection</div>
                        <div class=""settings-label-subtitle"">{WebUtility.HtmlEncode(connectionType)}</div>
                    </div>
                    <div class=""settings-value"">
                        <div>{protectionText}</div>
                    </div>
                </div>

                <div class=""settings-row no-border"">
                    <div class=""settings-label"">
                        <div class=""settings-label-title"">Administrator rights</div>
                        <div class=""settings-label-subtitle"">Restart VPN Edge with administrator rights</div>
                    </div>
                    <div class=""settings-value"">
                        <button onclick=""restartAsAdmin()"">Restart as administrator</button>
                    </div>
                </div>

            </div>
        </div>

        <script>
            function restartAsAdmin() {{
                fetch('/api/restart-admin?token={LocalWebServer.RequestToken}')
                    .then(response => response.json())
                    .then(result => {{ if (!result.success) alert(result.error); }})
                    .catch(err => console.error(err));
            }}
        </script>
        "
    End Function

    ''' <summary>
    ''' Starts this program again elevated, then closes this instance on its own UI thread. Throws
    ''' when the elevated start fails or is refused, and this instance then keeps running.
    ''' </summary>
    Public Sub RestartAsAdmin()
        Process.Start(New ProcessStartInfo(Application.ExecutablePath) With {
            .UseShellExecute = True,
            .Verb = "runas"
        })
        Dim mainForm As Form = Application.OpenForms.OfType(Of Form1)().FirstOrDefault()
        If mainForm IsNot Nothing Then mainForm.BeginInvoke(New Action(AddressOf mainForm.Close))
    End Sub
End Module
End Namespace
