Imports System.Net.Http
Imports System.Text.Json

''' <summary>
''' The program starts once for the whole fixture; none of these tests changes its state, they only
''' read its HTTP answers.
''' </summary>
<TestFixture, NonParallelizable>
Public Class DashboardTests
    <OneTimeSetUp>
    Public Sub StartProgram()
        TrayProgram.Start()
    End Sub

    <OneTimeTearDown>
    Public Sub StopProgram()
        TrayProgram.Stop()
    End Sub

    <Test>
    Public Sub DashboardHoldsAllNineSectionsOnBothAddresses()
        ' Each check runs against both the Dashboard address and localhost:10239, so both must
        ' serve the same page.
        For Each address In {Dashboard, "http://localhost:10239"}
            Dim page = Http.GetStringAsync(address & "/").Result
            For Each section In {"mycomputer", "settings", "map", "ssl", "network", "mfa", "privacy", "about", "sustainability"}
                ' The address is the failure message, naming which of the two lacks the section.
                StringAssert.Contains($"<section id=""{section}"" class=""page-section"">", page, address)
            Next
            StringAssert.Contains("Restart as administrator", page)
        Next
    End Sub

    <Test>
    Public Sub ManifestAndNetworkDataAnswerJson()
        Using manifest = JsonDocument.Parse(Http.GetStringAsync(Dashboard & "/manifest.json").Result)
            Dim icons = manifest.RootElement.GetProperty("icons").EnumerateArray().ToList()
            ' The sizes must come in this order, since the next check takes the third icon, the
            ' 512x512 one, and expects its image inline as a PNG data URI.
            Assert.That(icons.Select(Function(i) i.GetProperty("sizes").GetString()), [Is].EqualTo({"any", "192x192", "512x512"}))
            StringAssert.StartsWith("data:image/png;base64,", icons(2).GetProperty("src").GetString())
        End Using
        Using networkData = JsonDocument.Parse(Http.GetStringAsync(Dashboard & "/api/network-data").Result)
            ' Both series must hold exactly 60 values.
            Assert.That(networkData.RootElement.GetProperty("sent").GetArrayLength(), [Is].EqualTo(60))
            Assert.That(networkData.RootElement.GetProperty("received").GetArrayLength(), [Is].EqualTo(60))
        End Using
    End Sub

    <Test>
    Public Sub EndpointsAnswerWithTheirContentTypes()
        ' Each pair is a path and its expected media type; MediaType leaves out any charset
        ' parameter, so text/plain with a charset still matches.
        For Each endpoint In {("/icon.svg", "image/svg+xml"), ("/service-worker.js", "application/javascript"), ("/api/public-ip", "text/plain")}
            Using response = Http.GetAsync(Dashboard & endpoint.Item1).Result
                Assert.That(response.IsSuccessStatusCode, endpoint.Item1)
                Assert.That(response.Content.Headers.ContentType.MediaType, [Is].EqualTo(endpoint.Item2), endpoint.Item1)
            End Using
        Next
    End Sub

    <Test>
    Public Sub SystemToolsStartOnlyWithThePagesToken()
        Dim page = Http.GetStringAsync(Dashboard & "/").Result
        ' The token is read from the page's restart-admin link: the word characters between token=
        ' and the closing quote.
        Dim token = Text.RegularExpressions.Regex.Match(page, "restart-admin\?token=(\w+)'").Groups(1).Value
        Using response = Http.GetAsync(Dashboard & "/sys/about?token=" & token).Result
            Assert.That(response.Content.ReadAsStringAsync().Result, [Is].EqualTo("OK"))
        End Using
        ' A page of another site cannot read the token.
        Using response = Http.GetAsync(Dashboard & "/sys/about").Result
            ' The same request without the token gets 403 Forbidden.
            Assert.That(response.StatusCode, [Is].EqualTo(Net.HttpStatusCode.Forbidden))
        End Using
    End Sub
End Class
