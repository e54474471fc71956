' Stand-in for the VPN provider's "what is my IP" service: https://service.example/telemetry/telemetry.php
' and https://vpnprovider.example/telemetry/telemetry.php answer each GET with the caller's address as
' the server sees it. Its setup, which needs root, points the provider's names at this machine in
' /etc/hosts, makes a CA and a certificate for those names with openssl (kept in /var/lib/vpn-edge-telemetry)
' and makes the system and Mono trust the CA. Then it serves HTTPS on 127.0.0.1:443 until it is stopped.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

''' <summary>
''' Main runs SetUp once before it listens: openssl makes certificates only while server.pfx is
''' missing, the CA is recopied and trust refreshed only when the installed copy differs, and the
''' hosts line is appended only if absent, so reruns change nothing. A failing setup program throws
''' from Run and stops start-up. Each accepted connection then goes to the thread pool, where Answer
''' reads up to the blank line ending the request head and ignores path and headers.
''' </summary>
Module Telemetry
    Private ReadOnly HostNames As String() = {"service.example", "vpnprovider.example", "gateway.vpnprovider.example"}
    Private Const StateFolder As String = "/var/lib/vpn-edge-telemetry"
    Private Const TrustedCaFile As String = "/usr/local/share/ca-certificates/vpn-edge-telemetry-ca.crt"
    Private Const PfxPassword As String = "telemetry"

    Sub Main()
        Dim certificate = SetUp()
        Dim listener As New TcpListener(IPAddress.Loopback, 443)
        listener.Start()
        Console.WriteLine("Telemetry stand-in serving https://" & String.Join(", https://", HostNames) & " on 127.0.0.1:443")
        Do
            Dim client = listener.AcceptTcpClient()
            ThreadPool.QueueUserWorkItem(Sub() Answer(client, certificate))
        Loop
    End Sub

    Private Function SetUp() As X509Certificate2
        Directory.CreateDirectory(StateFolder)
        Dim pfxPath = Path.Combine(StateFolder, "server.pfx")
        If Not File.Exists(pfxPath) Then MakeCertificates()

        Dim caPath = Path.Combine(StateFolder, "ca.crt")
        If Not File.Exists(TrustedCaFile) OrElse File.ReadAllText(TrustedCaFile) <> File.ReadAllText(caPath) Then
            File.Copy(caPath, TrustedCaFile, True)
            Run("update-ca-certificates", "")
            Run("cert-sync", "/etc/ssl/certs/ca-certificates.crt")
        End If

        Dim hostsLine = "127.0.0.1 " & String.Join(" ", HostNames)
        If Not File.ReadAllLines("/etc/hosts").Contains(hostsLine) Then File.AppendAllText("/etc/hosts", hostsLine & vbLf)

        Return New X509Certificate2(pfxPath, PfxPassword)
    End Function

    Private Sub MakeCertificates()
        Dim inState = Function(name As String) Path.Combine(StateFolder, name)
        File.WriteAllText(inState("server.ext"),
            "subjectAltName=" & String.Join(",", HostNames.Select(Function(h) "DNS:" & h)) & vbLf &
            "extendedKeyUsage=serverAuth" & vbLf)
        Run("openssl", $"req -x509 -newkey rsa:2048 -nodes -days 3650 -subj ""/CN=VPN Edge telemetry stand-in CA"" -addext basicConstraints=critical,CA:TRUE -addext keyUsage=critical,keyCertSign,cRLSign -keyout {inState("ca.key")} -out {inState("ca.crt")}")
        Run("openssl", $"req -newkey rsa:2048 -nodes -subj /CN={HostNames(0)} -keyout {inState("server.key")} -out {inState("server.csr")}")
        Run("openssl", $"x509 -req -days 825 -in {inState("server.csr")} -CA {inState("ca.crt")} -CAkey {inState("ca.key")} -CAcreateserial -extfile {inState("server.ext")} -out {inState("server.crt")}")
        ' Mono reads only the older PKCS#12 encryption.
        Run("openssl", $"pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg SHA1 -passout pass:{PfxPassword} -inkey {inState("server.key")} -in {inState("server.crt")} -out {inState("server.pfx")}")
    End Sub

    Private Sub Run(program As String, arguments As String)
        Using setupStep = Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False})
            setupStep.WaitForExit()
            If setupStep.ExitCode <> 0 Then Throw New InvalidOperationException($"{program} {arguments} failed with exit code {setupStep.ExitCode}")
        End Using
    End Sub

    ' One request a connection: a GET gets the caller's address, anything else 405.
    Private Sub Answer(client As TcpClient, certificate As X509Certificate2)
        Try
            Using client
                Using tls As New SslStream(client.GetStream())
                    tls.AuthenticateAsServer(certificate, False, SslProtocols.Tls12, False)
                    Dim head As New StringBuilder()
                    Dim buffer(0) As Byte
                    Do While Not head.ToString().EndsWith(vbCrLf & vbCrLf) AndAlso tls.Read(buffer, 0, 1) = 1
                        head.Append(ChrW(buffer(0)))
                    Loop
                    Dim isGet = head.ToString().StartsWith("GET ")
                    Dim body = If(isGet, DirectCast(client.Client.RemoteEndPoint, IPEndPoint).Address.ToString(), "")
                    Dim status = If(isGet, "200 OK", "405 Method Not Allowed")
                    Dim response = Encoding.ASCII.GetBytes($"HTTP/1.1 {status}{vbCrLf}Content-Type: text/plain{vbCrLf}Content-Length: {body.Length}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}{body}")
                    tls.Write(response, 0, response.Length)
                End Using
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("Telemetry stand-in: " & ex.Message)
        End Try
    End Sub
End Module
