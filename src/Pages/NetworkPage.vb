' Builds, with a StringBuilder, an HTML fragment for a live adapter-traffic page: a scoped font
' rule, a heading with an inline SVG icon, an outbound and an inbound card that each hold two stat
' spans and an empty chart div, and a script that fills them. The script loads Google Charts and
' creates one LineChart per card. It then polls /api/network-data once a second, but only while
' the element with id network is at least 10% visible. Each response's sent and received arrays
' are drawn as 60 one-second points and summarised into the current and average labels. Generate
' keeps no state, so each call returns the same markup.
Imports System.Text

Namespace Pages
Public Module NetworkPage
    ''' <summary>
    ''' Returns the whole fragment as one string; no live value is filled in here, so every number
    ''' on the page arrives later through the script's fetch calls.
    ''' </summary>
    Public Function Generate() As String
        Dim html As New StringBuilder()

        html.AppendLine("<style>")
        html.AppendLine("/* Force Segoe UI Variable on all text elements inside charts */")
        ' Google Charts draws its axis labels as SVG text elements, so this selector reaches them
        ' inside either chart container; !important lets the listed font stack win over the font
        ' the chart library assigns to that text.
        html.AppendLine(".chart-container svg text {")
        html.AppendLine("font-family: ""Segoe UI Variable Text"", ""Segoe UI Variable"", ""Segoe UI"", ""Tahoma"", ""Arial"" !important;")
        html.AppendLine("}")
        html.AppendLine("</style>")

        html.AppendLine("<h1>")
        ' Append rather than AppendLine leaves no break after the SVG, so the heading text follows
        ' the icon directly; the multi-line literal keeps its own line breaks and indentation,
        ' which HTML treats as whitespace. The strokes use currentColor, so the icon follows the
        ' heading's text color.
        html.Append("<svg class=""page-icon"" width=""32"" height=""32"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
                    viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
                    <polyline style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""
                            7.5,7.5 7.5,40.5 40.5,40.5 ""/>
                    <polyline style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""
                            13.5,27.5 18,20.5 22.5,26.5 28.5,16.5 33,22.5 40.5,10.5 ""/>
            </svg>")
        html.AppendLine("    Adapter activity")
        html.AppendLine("</h1>")

        ' --- Upload Adapter Section ---
        html.AppendLine("<div class=""settings-group"">")
        html.AppendLine("    <h2>Adapter outbound activity</h2>")
        html.AppendLine("    <div class=""card"">")
        html.AppendLine("        <div class=""chart-stats"" style=""margin-bottom: 24px;"">")
        ' updateChart finds these spans as prefix + '-current' and prefix + '-avg' with prefix
        ' 'send'; the '0 Bytes/sec' text shows only until the first successful update replaces it
        ' with formatBytes output such as '0 B/s'.
        html.AppendLine("            <span>Current: <span class=""stat-val"" id=""send-current"">0 Bytes/sec</span></span>")
        html.AppendLine("            <span>| Average: <span class=""stat-val"" id=""send-avg"">0 Bytes/sec</span></span>")
        html.AppendLine("        </div>")
        html.AppendLine("        <div class=""chart-container"">")
        ' initCharts binds sendChart to this id; the 200px inline height matches the height option
        ' passed at draw time.
        html.AppendLine("            <div id=""chart-send"" style=""width: 100%; height: 200px;""></div>")
        html.AppendLine("        </div>")
        html.AppendLine("    </div>")
        html.AppendLine("</div>")

        ' --- Download Adapter Section ---
        html.AppendLine("<div class=""settings-group"">")
        html.AppendLine("    <h2>Adapter inbound activity</h2>")
        html.AppendLine("    <div class=""card"">")
        html.AppendLine("        <div class=""chart-stats"" style=""margin-bottom: 24px;"">")
        ' Same id scheme as the outbound card, with the prefix 'recv', which is the spelling
        ' fetchAndUpdateCharts passes for this card rather than 'receive'.
        html.AppendLine("            <span>Current: <span class=""stat-val"" id=""recv-current"">0 Bytes/sec</span></span>")
        html.AppendLine("            <span>| Average: <span class=""stat-val"" id=""recv-avg"">0 Bytes/sec</span></span>")
        html.AppendLine("        </div>")
        html.AppendLine("        <div class=""chart-container"">")
        ' receiveChart is bound to this div by initCharts.
        html.AppendLine("            <div id=""chart-receive"" style=""width: 100%; height: 200px;""></div>")
        html.AppendLine("        </div>")
        html.AppendLine("    </div>")
        html.AppendLine("</div>")

        ' setOnLoadCallback defers initCharts until the corechart package has loaded, which is why
        ' the charts are created there and not while the script is parsed.
        html.AppendLine("<script type=""text/javascript"" src=""https://www.gstatic.com/charts/loader.js""></script>")
        html.AppendLine("<script>")
        html.AppendLine("    google.charts.load('current', {'packages':['corechart']});")
        html.AppendLine("    google.charts.setOnLoadCallback(initCharts);")

        ' Shared state for the script: the two chart objects, the fixed window of 60 one-second
        ' points, whether the observed element is on screen, and the single timer handle that
        ' keeps at most one poll pending.
        html.AppendLine("    let sendChart, receiveChart;")
        html.AppendLine("    const MAX_POINTS = 60;")
        html.AppendLine("    let isNetworkActive = false;")
        html.AppendLine("    let updateTimeoutId = null;")

        html.AppendLine("    function initCharts() {")
        html.AppendLine("        sendChart = new google.visualization.LineChart(document.getElementById('chart-send'));")
        html.AppendLine("        receiveChart = new google.visualization.LineChart(document.getElementById('chart-receive'));")
        ' The observer is set up only after both charts exist, so a poll can never reach
        ' updateChart with an undefined chart.
        html.AppendLine("        setupVisibilityObserver();")
        html.AppendLine("    }")

        html.AppendLine("    function setupVisibilityObserver() {")
        html.AppendLine("        const targetNode = document.getElementById('network');")
        ' When no element with id network exists, no observer is created and polling never starts.
        html.AppendLine("        if (!targetNode) return;")
        html.AppendLine("        const observer = new IntersectionObserver((entries) => {")
        html.AppendLine("            entries.forEach(entry => {")
        ' Comparing the old and new flag starts the loop only on a hidden-to-visible change, so
        ' repeated visible entries never launch a second loop; going hidden only clears the flag,
        ' and the running loop stops at its next check.
        html.AppendLine("                const wasActive = isNetworkActive;")
        html.AppendLine("                isNetworkActive = entry.isIntersecting;")
        html.AppendLine("                if (isNetworkActive && !wasActive) scheduleNextUpdate();")
        html.AppendLine("            });")
        ' A threshold of 0.1 fires the callback when about 10% of the element enters or leaves the
        ' viewport.
        html.AppendLine("        }, { threshold: 0.1 });")
        html.AppendLine("        observer.observe(targetNode);")
        html.AppendLine("    }")

        html.AppendLine("    async function scheduleNextUpdate() {")
        html.AppendLine("        if (!isNetworkActive) return;")
        ' Waiting for the fetch before arming the timer makes the 1000 ms delay count from the end
        ' of each update, so a slow response stretches the interval instead of overlapping
        ' requests; fetchAndUpdateCharts catches its own errors, so the loop survives a failed
        ' request.
        html.AppendLine("        await Promise.all([fetchAndUpdateCharts()]);")
        ' Re-checking the flag after the await stops the loop if the element left view during the
        ' fetch; clearTimeout drops any earlier timer so only one stays armed.
        html.AppendLine("        if (isNetworkActive) {")
        html.AppendLine("            clearTimeout(updateTimeoutId);")
        html.AppendLine("            updateTimeoutId = setTimeout(scheduleNextUpdate, 1000);")
        html.AppendLine("        }")
        html.AppendLine("    }")

        html.AppendLine("    async function fetchAndUpdateCharts() {")
        html.AppendLine("        try {")
        ' Expects a JSON object with sent and received arrays of per-second byte counts; a network
        ' error, a non-JSON body or a missing array throws inside the try, the rest of that update
        ' is skipped, and the error is only logged.
        html.AppendLine("            const response = await fetch('/api/network-data');")
        html.AppendLine("            const data = await response.json();")
        html.AppendLine("            updateChart(sendChart, data.sent, 'Send', 'send');")
        html.AppendLine("            updateChart(receiveChart, data.received, 'Receive', 'recv');")
        html.AppendLine("        } catch (error) { console.error('Chart fetch error:', error); }")
        html.AppendLine("    }")

        html.AppendLine("    function updateChart(chart, samples, label, prefix) {")
        ' Colors are read from the media query on every redraw, so a switch between the light and
        ' dark scheme shows at the next one-second update.
        html.AppendLine("        const isDarkMode = window.matchMedia('(prefers-color-scheme: dark)').matches;")
        html.AppendLine("        const textColor = isDarkMode ? '#ffffff' : '#1f1f1f';")
        html.AppendLine("        const gridColor = isDarkMode ? '#333333' : '#e5e5e5';")
        html.AppendLine("        const bgColor = isDarkMode ? '#2b2b2b' : '#ffffff';")

        html.AppendLine("        const dt = new google.visualization.DataTable();")
        html.AppendLine("        dt.addColumn('string', 'Time');")
        html.AppendLine("        dt.addColumn('number', label + ' (Bytes/sec)');")
        html.AppendLine("        const now = new Date();")
        html.AppendLine("        const rows = []; let maxVal = 0;")
        ' Row i is labeled (MAX_POINTS - 1 - i) seconds before now, so i = 0 is 59 s ago and i =
        ' 59 is now; the oldest sample is expected first. Missing or falsy entries become 0 and
        ' negatives clamp to 0, so ten samples draw ten values followed by 50 zeros.
        html.AppendLine("        for (let i = 0; i < MAX_POINTS; i++) {")
        html.AppendLine("            const t = new Date(now.getTime() - (MAX_POINTS - 1 - i) * 1000);")
        html.AppendLine("            let v = Math.max(0, samples[i] || 0);")
        html.AppendLine("            if (v > maxVal) maxVal = v;")
        html.AppendLine("            rows.push([formatTimeLabel(t), v]);")
        html.AppendLine("        }")
        html.AppendLine("        dt.addRows(rows);")

        ' When every point is 0, the axis is pinned to 0–10 so the flat line still has a scale;
        ' otherwise null lets the chart pick the top from the data.
        html.AppendLine("        const viewMax = maxVal > 0 ? null : 10;")
        html.AppendLine("        const options = {")
        html.AppendLine("            curveType: 'none',")
        html.AppendLine("            legend: { position: 'none' },")
        html.AppendLine("            tooltip: { trigger: 'none' },")
        html.AppendLine("            vAxis: {")
        html.AppendLine("                viewWindow: { min: 0, max: viewMax },")
        html.AppendLine("                title: 'Bytes/sec',")
        html.AppendLine("                gridlines: { color: gridColor },")
        html.AppendLine("                baselineColor: gridColor,")
        html.AppendLine("                format: 'short',")
        html.AppendLine("                titleTextStyle: { color: textColor, fontName: 'Segoe UI Variable', fontSize: 12, italic: false },")
        html.AppendLine("                textStyle: { color: textColor, fontName: 'Segoe UI Variable' }")
        html.AppendLine("            },")
        html.AppendLine("            hAxis: {")
        html.AppendLine("                slantedText: false,")
        html.AppendLine("                textStyle: { color: textColor, fontSize: 11, fontName: 'Segoe UI Variable' },")
        html.AppendLine("                gridlines: { color: 'transparent' },")
        html.AppendLine("                baselineColor: gridColor,")
        ' With 60 rows, showing every 15th label leaves four time labels on the axis.
        html.AppendLine("                showTextEvery: 15")
        html.AppendLine("            },")
        html.AppendLine("            height: 200,")
        ' The label doubles as the color key: 'Send' draws blue and any other label draws green.
        html.AppendLine("            series: { 0: { color: label === 'Send' ? '#0078d4' : '#107c10' } },")
        html.AppendLine("            backgroundColor: bgColor,")
        html.AppendLine("            chartArea: { left: 70, top: 10, width: '85%', height: '70%' },")
        html.AppendLine("            fontName: 'Segoe UI Variable, Segoe UI, system-ui, sans-serif'")
        html.AppendLine("        };")
        html.AppendLine("        chart.draw(dt, options);")

        ' Update Label UI
        html.AppendLine("        const current = samples[samples.length - 1] || 0;")
        ' The sum uses clamped samples but divides only by the count of positive ones, so idle
        ' seconds do not pull the average down: [0, 100, 300] gives 400 / 2 = 200. With no
        ' positive sample the divisor falls back to 1, giving 0.
        html.AppendLine("        const avg = samples.reduce((a, b) => a + Math.max(0, b), 0) / (samples.filter(x => x > 0).length || 1);")
        html.AppendLine("        document.getElementById(prefix + '-current').textContent = formatBytes(current) + '/s';")
        html.AppendLine("        document.getElementById(prefix + '-avg').textContent = formatBytes(avg) + '/s';")
        html.AppendLine("    }")

        ' Builds zero-padded local time, so 9:05:03 renders as 09:05:03.
        html.AppendLine("    function formatTimeLabel(d) { return d.getHours().toString().padStart(2,'0') + ':' + d.getMinutes().toString().padStart(2,'0') + ':' + d.getSeconds().toString().padStart(2,'0'); }")
        html.AppendLine("    function formatBytes(bytes) {")
        html.AppendLine("        if (bytes <= 0) return '0 B'; const k = 1024; const sizes = ['B', 'KB', 'MB', 'GB'];")
        ' The unit index is the whole part of the base-1024 logarithm: 1536 gives i = 1, then 1536
        ' / 1024 = 1.5 and the label is '1.5 KB'. The value is rounded to two decimals, and zero
        ' or negative input returns '0 B' before the logarithm is taken.
        html.AppendLine("        const i = Math.floor(Math.log(bytes) / Math.log(k));")
        html.AppendLine("        return Math.round(bytes / Math.pow(k, i) * 100) / 100 + ' ' + sizes[i];")
        html.AppendLine("    }")
        html.AppendLine("</script>")

        Return html.ToString()
    End Function
End Module
End Namespace
