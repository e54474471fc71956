Imports System.Reflection

Public Class WifiSharingRuleTests
    ''' <summary>
    ''' Finds a non-public instance method of Form1 by name through reflection, runs it on target
    ''' and casts its result to T; a misspelt name makes GetMethod return Nothing, so the Invoke
    ''' throws.
    ''' </summary>
    Private Shared Function CallPrivate(Of T)(target As Object, name As String, ParamArray args As Object()) As T
        Return DirectCast(GetType(Form1).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args), T)
    End Function

    <Test>
    Public Sub GeneratedPasswordsAreTwelveUniformlyPickedSymbols()
        ' A bare Form1 is enough here, since these private helpers are called directly and Main
        ' never runs.
        Dim form As New Form1()
        Dim counts As New Dictionary(Of Char, Integer)
        For i = 1 To 3000
            Dim password = CallPrivate(Of String)(form, "GenerateWifiPassword")
            StringAssert.IsMatch("^[A-Z0-9]{12}$", password)
            For Each symbol In password
                counts(symbol) = If(counts.ContainsKey(symbol), counts(symbol), 0) + 1
            Next
        Next
        ' 36,000 picks give each of the 36 symbols about 1,000; a modulo bias gives the first four
        ' about 1,140.
        Assert.That(counts.Count, [Is].EqualTo(36))
        ' Each count is binomial with a standard deviation near 31, so 880 to 1120 allows about
        ' four deviations yet excludes the biased 1,140.
        Assert.That(counts.Values, [Is].All.InRange(880, 1120))
    End Sub

    <Test>
    Public Sub QrCodeFieldsEscapeTheirSpecialCharactersOnce()
        Dim form As New Form1()
        Assert.That(CallPrivate(Of String)(form, "EscapeWifiQr", "a;b"), [Is].EqualTo("a\;b"))
        ' Both characters are escaped exactly once: the backslash becomes \\ and the semicolon
        ' becomes \;, giving \\\;.
        Assert.That(CallPrivate(Of String)(form, "EscapeWifiQr", "\;"), [Is].EqualTo("\\\;"))
        Assert.That(CallPrivate(Of String)(form, "EscapeWifiQr", "PC:""1"",2"), [Is].EqualTo("PC\:\""1\""\,2"))
        ' Characters outside the special set, such as the hyphen, pass through unchanged.
        Assert.That(CallPrivate(Of String)(form, "EscapeWifiQr", "VPNEDGE-HOST"), [Is].EqualTo("VPNEDGE-HOST"))
    End Sub
End Class
