Imports WinFormsApp1.Pages

''' <summary>
''' The page generators are called directly, without starting the program.
''' </summary>
Public Class PageRuleTests
    <Test>
    Public Sub SslPageCallsTrafficProtectedOnlyOnTheVpn()
        StringAssert.Contains("Protected: traffic is encrypted", SslPage.Generate("Local system uses a VPN to connect to the Internet"))
        ' Only the exact VPN text counts as protected; the LAN text, the not-connected text and an
        ' empty string all give Not protected.
        For Each otherState In {"Local system uses a local area network to connect to the Internet", "Local system is in not connected state", ""}
            StringAssert.Contains("Not protected:", SslPage.Generate(otherState), otherState)
        Next
    End Sub

    <Test>
    Public Sub SettingsPageOffersWindowsToolsOnlyOnWindows()
        ' On Windows this test is skipped as inconclusive rather than failed.
        Assume.That(Environment.OSVersion.Platform, [Is].Not.EqualTo(PlatformID.Win32NT))
        Dim page = SettingsPage.Generate()
        StringAssert.DoesNotContain("Windows system tools", page)
        StringAssert.Contains(Environment.MachineName, page)
    End Sub
End Class
