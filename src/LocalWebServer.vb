Imports System.Net
Imports System.Text
Imports System.Threading
Imports WinFormsApp1.Pages

''' <summary>
''' Runs a small HTTP server on the loopback interface that serves the dashboard page, its web-app
''' manifest, icon and offline service worker, a few JSON or text APIs, and `/sys/` routes that open
''' Windows settings or security screens. `Start` opens the listener and starts a background thread
''' whose `ListenLoop` blocks on each incoming request and hands it to `ProcessRequest` on the
''' thread pool. `ProcessRequest` picks the response by exact path match, writes it as UTF-8 and
''' always closes the response. `Stop` closes the listener, which ends the loop. Routes that start
''' programs require the shared `RequestToken` in the query string.
''' </summary>
Public Class LocalWebServer
    Private ReadOnly _listener As HttpListener
    Private _listenThread As Thread
    ' Handed only to the dashboard's own pages, which another site cannot read, so a request that
    ' starts a program must carry it.
    Public Shared ReadOnly RequestToken As String = Guid.NewGuid().ToString("N")

    Public Sub New(port As Integer)
        _listener = New HttpListener()
        _listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        _listener.Prefixes.Add($"http://localhost:{port}/")
    End Sub

    Public Sub Start()
        ' If the listener fails to start, for example because the port is taken, no listening
        ' thread is created and the failure is shown to the user instead of thrown.
        Try
            _listener.Start()
            _listenThread = New Thread(AddressOf ListenLoop)
            ' As a background thread, it does not keep the process alive after the application's
            ' foreground threads exit.
            _listenThread.IsBackground = True
            _listenThread.Start()
        Catch ex As Exception
            MessageBox.Show($"Web server failed to start on {_listener.Prefixes.FirstOrDefault}. {ex.Message}" & vbCrLf & vbCrLf & "Note: Binding to all IPs usually requires running the application as Administrator, or adding a URL ACL via 'netsh http add urlacl'.", "Web Server Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub ListenLoop()
        ' `GetContext` blocks until a request arrives. After `Stop` closes the listener, the
        ' pending call throws, the empty `Catch` absorbs it, and `IsListening` is then false, so
        ' the loop ends.
        While _listener.IsListening
            Try
                Dim context As HttpListenerContext = _listener.GetContext()
                ' Each request runs on the thread pool, so several requests can be processed at
                ' the same time while the loop goes back to waiting.
                Task.Run(Sub() ProcessRequest(context))
            Catch
            End Try
        End While
    End Sub

    Private Sub ProcessRequest(context As HttpListenerContext)
        Try
            ' `AbsolutePath` excludes the query string, so `/sys/firewall?token=abc` yields
            ' `/sys/firewall`, and the token is read separately from `QueryString`. The route
            ' comparisons below are exact and case-sensitive, so `/SYS/firewall` falls through to
            ' the dashboard page.
            Dim path As String = context.Request.Url.AbsolutePath
            Dim content As String = ""
            Dim contentType As String = "text/html"
            If (path = "/api/restart-admin" OrElse path.StartsWith("/sys/")) AndAlso context.Request.QueryString("token") <> RequestToken Then
                ' Returning here still passes through the `Finally` block, which closes the
                ' response, so the client receives an empty 403 and nothing below runs.
                context.Response.StatusCode = 403
                Return
            End If

            If path = "/api/network-data" Then
                Dim data = New With {
                    .sent = NetworkStatsStore.SendBuffer,
                    .received = NetworkStatsStore.RecvBuffer
                }
                content = System.Text.Json.JsonSerializer.Serialize(data)
                contentType = "application/json"
            ElseIf path = "/api/restart-admin" Then
                Try
                    SslPage.RestartAsAdmin()
                    content = "{""success"": true}"
                    contentType = "application/json"
                Catch ex As Exception
                    ' The message is embedded by hand into a JSON string, with only its double
                    ' quotes escaped, and is sent with status 500.
                    content = "{""success"": false, ""error"": """ & ex.Message.Replace("""", "\""") & """}"
                    contentType = "application/json"
                    context.Response.StatusCode = 500
                End Try
            ElseIf path = "/api/public-ip" Then
                content = MyComputerPage.GetPublicIPAddress()
                contentType = "text/plain"
            ElseIf path = "/icon.svg" Then
                ' The icon is returned as a literal SVG document. Its first and third groups
                ' differ from the second only in their styling classes, and the first group is
                ' assigned `st0`, which is `display:none`.
                content = "<?xml version='1.0' encoding='utf-8'?>
                <svg version='1.1' xmlns='http://www.w3.org/2000/svg' xmlns:xlink='http://www.w3.org/1999/xlink' x='0px' y='0px'
                    viewBox='0 0 241.5 161.4' style='enable-background:new 0 0 241.5 161.4;' xml:space='preserve'>
                <style type='text/css'>
                    .st0{display:none;}
                    .st1{display:inline;}
                    .st2{display:inline;fill:none;stroke:#EF4136;stroke-width:0.25;stroke-miterlimit:10;}
                </style>
                <g id='Layer_1' class='st0'>
                    <path  style='fill:#f000b0;' class='st1' d='M32.9,0.9c-11.4,2.3-22.5,10.5-28,20.7c-12.2,22.9-0.7,50,24.7,58.1c4.4,1.4,16.8,1.4,21.1,0
                        c13.9-4.4,25.7-16.1,28.5-28.2c0.4-1.5,1.2-2.8,1.8-2.8c0.6,0,4.5,3.4,8.6,7.5c4.1,4.1,7.9,7.5,8.5,7.5c1.6,0,10.5-9.3,10.5-11
                        c0-0.8-9.8-11.2-21.8-23.1C63.3,6.4,58.9,3.2,47.2,1C40.6-0.3,38.9-0.3,32.9,0.9L32.9,0.9z M50.7,19.7c13.6,6.7,17.6,22.9,8.6,34.9
                        c-4,5.2-7.8,7.8-14.3,9.4c-4.6,1.2-5.9,1.1-10.9-0.4c-21.5-6.8-23.6-34.6-3.2-44.4C37,16.1,43.9,16.3,50.7,19.7L50.7,19.7z'/>
                    <path style='fill:#f000b0;' class='st1' d='M192.7,1.3C180.5,4,179.1,5.2,132,52.2c-41.1,41.1-44.4,44.7-47.5,51.2c-2.8,5.8-3.4,8.4-3.7,15.4
                        c-0.6,13,2.8,22,11.4,30.7c21.9,22.1,59,12.1,67.5-18.2c0.6-2.2,1-7.9,0.8-12.5c-0.4-10.3-4-18.5-11.6-26.9l-5-5.5l-5.5,5
                        c-3,2.8-5.6,5.6-5.6,6.3c-0.1,0.7,1.9,3.5,4.4,6.3c9.9,11,10,23.6,0.1,33.4c-10.2,10.1-22.9,10.1-33,0c-7.6-7.6-9.4-15.9-5.5-25.2
                        c1.7-3.9,10.1-13,44.8-47.7c46-46.2,47.8-47.6,57.8-47.6c8.5,0,17.8,6.3,21.5,14.5c5.6,12.4-1.8,27.9-15.4,32.1
                        c-5,1.6-6.3,1.6-11,0.5c-5.7-1.4-9.4-3.6-14.6-8.8l-3.4-3.4l-5.9,5.8l-5.9,5.8l5,5c8.2,8.3,18.1,12.5,29.5,12.5
                        c11.4,0,20.1-3.5,28.2-11.6c23.3-23,10.9-62.2-21.6-68.4C201.2-0.3,199.7-0.3,192.7,1.3L192.7,1.3z'/>
                    <line class='st2' x1='167.9' y1='-12.5' x2='55.8' y2='99.6'/>
                    <polygon class='st1' points='120,34.3 154.8,-0.7 133.5,-0.7 120,11.3 106.6,-0.7 85.5,-0.7 	'/>
                </g>
                <g id='Layer_2'>
                    <path style='fill:#f000b0;'  d='M108.6,51.4l-39-39C62.3,4.8,52,0,40.5,0C18.2,0,0,18.2,0,40.5s18.2,40.5,40.5,40.5c20.1,0,36.8-14.6,40-33.8l16.1,16.1
                        L108.6,51.4z M64.1,40.5c0,13-10.6,23.5-23.5,23.5S17,53.5,17,40.5S27.6,17,40.5,17c6.3,0,12.1,2.5,16.3,6.6l0,0l1.1,1.1
                        C61.7,28.8,64.1,34.4,64.1,40.5z'/>
                    <path style='fill:#f000b0;' d='M229.7,11.9c-15.8-15.8-41.5-15.8-57.3,0C167,17.2,93,91.3,92.1,92.2l0,0c-15.8,15.8-15.8,41.5,0,57.3
                        c7.7,7.7,17.8,11.9,28.7,11.9s21-4.2,28.7-11.9c15.8-15.8,15.8-41.5,0-57.3c-1.2-1.2-2.8-2.8-4.6-4.6l-12,12
                        c1.8,1.8,3.4,3.3,4.6,4.6c9.2,9.2,9.2,24.1,0,33.3c-4.4,4.4-10.4,6.9-16.6,6.9s-12.2-2.4-16.6-6.9c-9.1-9.1-9.2-23.8-0.3-33
                        l80.8-80.9l0,0c9.2-8.8,23.9-8.7,32.9,0.3c9.2,9.2,9.2,24.1,0,33.3c-4.4,4.4-10.4,6.9-16.6,6.9c-6.3,0-12.2-2.4-16.6-6.9l0,0
                        c-1.3-1.3-2.8-2.8-4.6-4.5l-12,12c1.7,1.7,3.3,3.2,4.6,4.5c7.7,7.7,17.8,11.9,28.7,11.9c10.8,0,21-4.2,28.7-11.9
                        C245.5,53.4,245.5,27.7,229.7,11.9z'/>
                </g>
                <g id='Layer_3'>
                    <polygon  style='fill:#f000b0;' points='155.3,0 131.3,0 120.2,11.1 109.1,0 85.1,0 120.2,35.1 	'/>
                </g>
                </svg>"
                contentType = "image/svg+xml"
            ElseIf path = "/manifest.json" Then
                ' The array is declared as `Object`, so the serializer writes each element by its
                ' runtime type. This is why the first entry has no `type` field while the other
                ' two do. The 192 and 512 entries take their `src` values from shared `MailPage`
                ' fields.
                Dim icons(2) As Object
                icons(0) = New With {
                    .src = "/icon.svg",
                    .sizes = "any"
                }
                icons(1) = New With {
                    .src = MailPage.NorsalorAppIcon,
                    .sizes = "192x192",
                    .type = "image/png"
                }
                icons(2) = New With {
                    .src = MailPage.TalreTorMarrowIcon,
                    .sizes = "512x512",
                    .type = "image/png"
                }

                ' The serializer keeps the anonymous type's property names as written, which
                ' produces the `short_name`, `start_url` and `background_color` keys that the
                ' manifest format expects.
                Dim manifest = New With {
                    .name = "VPN Edge",
                    .short_name = "VPN Edge",
                    .start_url = "/",
                    .display = "standalone",
                    .background_color = "#f000b0",
                    .theme_color = "#f000b0",
                    .description = "TalreTor VPN Edge",
                    .icons = icons
                }
                content = System.Text.Json.JsonSerializer.Serialize(manifest)
                contentType = "application/manifest+json"
            ElseIf path = "/service-worker.js" Then
                ' This page is what the service worker shows when the server cannot be reached.
                ' Its meta refresh reloads it every 15 seconds, so the real dashboard returns once
                ' the server answers again.
                Dim offlineHtml As String = "<!DOCTYPE html>
<html lang='en'>
<head>
    <meta charset='UTF-8'>
    <meta name='viewport' content='width=device-width, initial-scale=1.0'>
    <meta http-equiv=""refresh"" content=""15"">
    <title>VPN Edge</title>
    <style>
        body { font-family: 'Segoe UI', sans-serif; background: #f3f3f3; color: #333; display: flex; flex-direction: column; align-items: center; justify-content: center; height: 100vh; margin: 0; text-align: center; user-select: none; -webkit-user-select: none; }
        h1 { color: #000; font-size: 24px; margin-top: 0; }
        p { color: #666; font-size: 14px; margin: 0;}
        .about-links { display: flex; gap: 20px; flex-wrap: wrap; align-items: center; justify-content: center; margin-top: 20px; }
        .about-link-item { color: #f000b0; text-decoration: none; font-weight: 500; font-size: 12px; position: relative; display: inline-block; padding-bottom: 2px; cursor: pointer; }
        .about-link-item::after { content: ''; position: absolute; width: 0; height: 2px; bottom: 0; left: 0; background-color: #f000b0; transition: width 0.3s ease-in-out; }
        .about-link-item:hover::after { width: 100%; }
    </style>
</head>
<body>
    <h1>VPN Edge Service is not running</h1>
    <div style='display: flex; flex-direction: column; gap: 4px; margin-bottom: 24px;'>
        <p style='font-size: 12px;'>The application was unable to connect, because the VPN Edge Service is currently not running on your system.</p>
        <p style='font-size: 12px;'>If the issue persists, contact your system administrator or support team.</p>
    </div>
    <div class='about-links'>
        <a onclick='window.location.reload()' class='about-link-item'>Refresh</a>
    </div>
</body>
</html>"
                ' Encoding the page as Base64 lets it sit inside a single-quoted JavaScript
                ' literal even though it contains quotes and newlines. On the script side, `atob`
                ' followed by `escape`/`decodeURIComponent` turns the UTF-8 bytes back into text.
                Dim offlineHtmlBase64 As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(offlineHtml))
                ' In this interpolated string, doubled braces produce literal JavaScript braces
                ' and only `{offlineHtmlBase64}` is substituted. The worker activates at once and
                ' claims open pages. It intercepts only navigation requests, passing them to the
                ' network and answering with the offline page when the fetch fails.
                content = $"
const CACHE_NAME = 'vpnedge-offline-v2';
const OFFLINE_HTML_BASE64 = '{offlineHtmlBase64}';

// Base64 decode
const OFFLINE_HTML = decodeURIComponent(escape(self.atob(OFFLINE_HTML_BASE64)));

self.addEventListener('install', (event) => {{
    self.skipWaiting();
}});

self.addEventListener('activate', (event) => {{
    event.waitUntil(self.clients.claim());
}});

self.addEventListener('fetch', (event) => {{
    if (event.request.mode === 'navigate') {{
        event.respondWith(
            fetch(event.request)
                .catch(() => {{
                    return new Response(OFFLINE_HTML, {{
                        headers: {{ 'Content-Type': 'text/html' }}
                    }});
                }})
        );
    }}
}});
"
                contentType = "application/javascript"
            ElseIf path = "/sys/vpn-settings" Then
                ' The settings URI is passed to explorer.exe as an argument rather than
                ' shell-executed directly as in `RunUri`. Launch failures are swallowed, so the
                ' response is "OK" either way.
                RunCommand("explorer.exe", "ms-settings:network-vpn")
                content = "OK"
                contentType = "text/plain"
            ElseIf path = "/sys/show-available-networks" Then
                RunCommand("explorer.exe", "ms-availablenetworks:")
                content = "OK"
                contentType = "text/plain"
            ElseIf path = "/sys/net-status" Then
                ' Like the other `/sys/` routes, this one replies "OK" as soon as the launch is
                ' attempted, not after the screen has opened.
                RunUri("ms-settings:network-status")
                content = "OK"
                contentType = "text/plain"
            ElseIf path = "/sys/firewall" Then
                RunUri("windowsdefender://network/")
                content = "OK"
                contentType = "text/plain"
            ElseIf path = "/sys/virus" Then
                RunUri("windowsdefender://threat/")
                content = "OK"
                contentType = "text/plain"
            ElseIf path = "/sys/dev-health" Then
                RunUri("windowsdefender://perfhealth/")
                content = "OK"
                contentType = "text/plain"
            ElseIf path = "/sys/security" Then
                RunUri("windowsdefender:")
                content = "OK"
                contentType = "text/plain"
            ElseIf path = "/sys/about" Then
                RunUri("ms-settings:about")
                content = "OK"
                contentType = "text/plain"
            Else
                ' Any path not listed above, including `/` and unknown or mis-cased routes,
                ' receives the full dashboard as text/html with status 200.
                content = HtmlPageGenerator.GenerateFullPage()
            End If

            ' The content length is the UTF-8 byte count, not the character count. For example,
            ' "é" is one character but two bytes, so the length is taken from `buffer`.
            Dim buffer As Byte() = Encoding.UTF8.GetBytes(content)
            context.Response.ContentType = contentType
            context.Response.ContentEncoding = Encoding.UTF8
            context.Response.ContentLength64 = buffer.Length
            context.Response.OutputStream.Write(buffer, 0, buffer.Length)
        Catch ex As Exception
            ' If the response body was already partly written, this status change cannot reach the
            ' client. The `Finally` block still closes the response, so the connection is never
            ' left open.
            context.Response.StatusCode = 500
        Finally
            context.Response.Close()
        End Try
    End Sub

    Public Sub [Stop]()
        ' Closing the listener makes the blocked `GetContext` in `ListenLoop` throw, which ends
        ' the listening thread.
        If _listener IsNot Nothing Then _listener.Close()
    End Sub

    Private Sub RunCommand(fileName As String, arguments As String)
        Try
            Dim startInfo As New ProcessStartInfo With {
            .FileName = fileName,
            .Arguments = arguments,
            .UseShellExecute = True
        }
            Process.Start(startInfo)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RunUri(uri As String)
        Try
            Dim startInfo As New ProcessStartInfo With {
            .FileName = uri,
            .UseShellExecute = True
        }
            Process.Start(startInfo)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OpenAdapterStatus(adapterName As String)
        Dim t As New Thread(Sub()
                                Try
                                    ' The Shell COM object is created by ProgID and called
                                    ' late-bound, because `Activator.CreateInstance` returns
                                    ' `Object`. If the ProgID is not registered, the method
                                    ' returns without doing anything.
                                    Dim oShell As Type = Type.GetTypeFromProgID("Shell.Application")
                                    If oShell Is Nothing Then Return

                                    Dim folder = Activator.CreateInstance(oShell).NameSpace("::{7007ACC7-3202-11D1-AAD2-00805FC1270E}")
                                    If folder Is Nothing Then Return

                                    ' Items are matched by exact display name, and only the first
                                    ' match has its default verb invoked. A name that matches no
                                    ' item does nothing.
                                    For Each item In folder.Items()
                                        If item.Name = adapterName Then
                                            item.InvokeVerb()
                                            Exit For
                                        End If
                                    Next
                                Catch ex As Exception
                                End Try
                            End Sub)
        ' Shell COM objects expect a single-threaded apartment, so the work runs on a dedicated
        ' STA thread instead of the caller's or a pool thread.
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
    End Sub
End Class
