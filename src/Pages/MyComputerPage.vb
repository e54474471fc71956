Imports System.Management
Imports System.Net
Imports System.Net.Sockets

Namespace Pages
''' <summary>
''' Builds the "This PC" page as one HTML fragment with a status card, a network map, a
''' blocked-resource list and system details. The fragment has no html or head element. It relies on
''' the host page for the card, settings-group, text1 and text2-sub classes and for the CSS
''' variables it reads (--text-primary, --text-reverse, --accent, --radius, --border).
''' </summary>
Public Module MyComputerPage
    ''' <summary>
    ''' Runs synchronously and does all of its network work before returning: an HTTP request with a
    ''' 5 second timeout, a DNS lookup, a UDP socket connect and two adapter scans. The caller can
    ''' block for several seconds when the network is slow or absent. Each helper below catches its
    ''' own exceptions and returns a status string instead, so a missing network still produces a
    ''' page.
    ''' </summary>
    Public Function Generate() As String
        ' Get System Info
        Dim machineName As String = Environment.MachineName
        ' Rendered into the details card as it comes back from the runtime, with no encoding.
        Dim osName As String = System.Runtime.InteropServices.RuntimeInformation.OSDescription
        ' The enum name is lower-cased only at render time. For example, Architecture.X64 becomes
        ' "X64" here and is shown as "x64".
        Dim osArch As String = System.Runtime.InteropServices.RuntimeInformation.OSArchitecture.ToString()
        ' Its only caller on this page is the "Local IP address" field. The label-G script that
        ' would also use it sits inside a block comment.
        Dim localIp As String = GetLocalIPAddress()
        ' This value drives most of the page's branching, both here and in the embedded script.
        ' Only the exact text "Not connected" counts as "no adapter". "Disconnected", "No IP
        ' Assigned" and "Error: ..." all take the same script branches as a real address, so they
        ' appear as label-E text.
        Dim talreTorVpnIp As String = GetTalreTorVpnIp()
        ' The result is used raw in the page, HTML-encoded for the details card, and
        ' JavaScript-encoded for label D and the reload poll. On any failure it is the "Unknown /
        ' Offline" sentinel.
        Dim publicIp As String = GetPublicIPAddress()
        ' Resolved on every build, even though its value is used only when the adapter is missing.
        ' A failed lookup adds its own delay to the page build and then yields "Unknown".
        Dim edgeDomainIp As String = GetEdgeDomainIp()

        ' Label B shows the resolved edge gateway address when no VPN adapter exists. In every
        ' other state, including "Disconnected" and "Error: ...", it shows the public address.
        Dim displayPublicIp As String = If(talreTorVpnIp = "Not connected", edgeDomainIp, publicIp)
        ' HTML-encoded because this text goes into element content in the details card. The
        ' sentinel "Unknown / Offline" contains no markup characters, so it renders unchanged.
        Dim publicIpHtml As String = WebUtility.HtmlEncode(publicIp)
        ' Encoded for use inside a single-quoted JavaScript literal. For a plain IPv4 string the
        ' encoding changes nothing, so the reload poll can compare it character for character with
        ' what the endpoint returns.
        Dim publicIpJs As String = System.Web.HttpUtility.JavaScriptStringEncode(publicIp)
        ' Written into the second tspan of label B, which is placed 1.2em below the gateway host
        ' name line.
        Dim displayPublicIpJs As String = System.Web.HttpUtility.JavaScriptStringEncode(displayPublicIp)
        ' The adapter status, which can be an error message, encoded in the same way for the script.
        Dim talreTorVpnIpJs As String = System.Web.HttpUtility.JavaScriptStringEncode(talreTorVpnIp)
        ' Only an IP address is shown as connected. The exact
        ' text "Not connected" shows the ready message. Every other status string, such as
        ' "Disconnected" or "No IP Assigned", is shown to the user as it stands.
        Dim vpnStatusText As String = If(IPAddress.TryParse(talreTorVpnIp, Nothing), "Connected to VPN Edge server", If(talreTorVpnIp = "Not connected", "Ready to connect to VPN Edge server", talreTorVpnIp))

        Dim allAdapterIPs As String = GetAllAdapterIPs()

        ' The Category and Name members are combined below for display only. Nothing else on the
        ' page reads them.
        Dim envInfo = GetRuntimeEnvironment.Detect()
        ' Rendered as "Category (Name)", the category followed by the name in parentheses.
        Dim envDisplay As String = $"{envInfo.Category} ({envInfo.Name})"

        ' Plain, non-interpolated string, so braces here are literal and only quotes are doubled.
        ' The embedded script looks elements up by id: node-A to node-G, node-FA and node-FB get
        ' their contents replaced, label-B, label-D and label-E are rewritten, and the line-AB to
        ' line-EF segments are animated. Renaming one of these ids makes the script skip that
        ' element silently, because every lookup is null-checked or filtered.
        Dim networkMapSVG As String = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no""?>
<svg
   viewBox=""0 0 870 207""
   width=""870""
   height=""207""
   font-family=""sans-serif""
   version=""1.1""
   id=""svg69""
   sodipodi:docname=""network.svg""
   inkscape:version=""1.4.2 (f4327f4, 2025-05-13)""
   xmlns:inkscape=""http://www.inkscape.org/namespaces/inkscape""
   xmlns:sodipodi=""http://sodipodi.sourceforge.net/DTD/sodipodi-0.dtd""
   xmlns=""http://www.w3.org/2000/svg""
   xmlns:svg=""http://www.w3.org/2000/svg"">
  <defs
     id=""defs1"">
    <inkscape:path-effect
       effect=""bspline""
       id=""path-effect3""
       is_visible=""true""
       lpeversion=""1.3""
       weight=""33.333333""
       steps=""2""
       helper_size=""0""
       apply_no_weight=""true""
       apply_with_weight=""true""
       only_selected=""false""
       uniform=""false"" />
    <inkscape:path-effect
       effect=""bspline""
       id=""path-effect2""
       is_visible=""true""
       lpeversion=""1.3""
       weight=""33.333333""
       steps=""2""
       helper_size=""0""
       apply_no_weight=""true""
       apply_with_weight=""true""
       only_selected=""false""
       uniform=""false"" />
    <inkscape:path-effect
       effect=""bspline""
       id=""path-effect1""
       is_visible=""true""
       lpeversion=""1.3""
       weight=""33.333333""
       steps=""2""
       helper_size=""0""
       apply_no_weight=""true""
       apply_with_weight=""true""
       only_selected=""false""
       uniform=""false"" />
  </defs>
  <sodipodi:namedview
     id=""namedview1""
     pagecolor=""#ffffff""
     bordercolor=""#000000""
     borderopacity=""0.25""
     inkscape:showpageshadow=""2""
     inkscape:pageopacity=""0.0""
     inkscape:pagecheckerboard=""0""
     inkscape:deskcolor=""#d1d1d1""
     inkscape:zoom=""0.88177505""
     inkscape:cx=""335.68652""
     inkscape:cy=""-45.363044""
     inkscape:window-width=""1920""
     inkscape:window-height=""991""
     inkscape:window-x=""-9""
     inkscape:window-y=""-9""
     inkscape:window-maximized=""1""
     inkscape:current-layer=""node-group-B""
     showgrid=""false""
     showguides=""true"">
    <inkscape:grid
       id=""grid1""
       units=""px""
       originx=""0""
       originy=""0""
       spacingx=""1""
       spacingy=""1""
       empcolor=""#0099e5""
       empopacity=""0.30196078""
       color=""#0099e5""
       opacity=""0.14901961""
       empspacing=""5""
       enabled=""true""
       visible=""false"" />
  </sodipodi:namedview>
  <!-- ============================= -->
  <!-- ÖSSZEKÖTŐ VONALAK              -->
  <!-- minden pici vonalka önálló     -->
  <!-- <line>, kapcsolatonként        -->
  <!-- egy <g>-be csoportosítva       -->
  <!-- ============================= -->
  <g
     id=""line-B-C""
     transform=""translate(-37.9,12)"">
    <line
       x1=""264""
       y1=""90""
       x2=""272""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-BC-1"" />
    <line
       x1=""281""
       y1=""90""
       x2=""289""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-BC-2"" />
    <line
       x1=""298""
       y1=""90""
       x2=""306""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-BC-3"" />
    <line
       x1=""315""
       y1=""90""
       x2=""323""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-BC-4"" />
  </g>
  <g
     id=""line-C-D""
     transform=""translate(-43,12)"">
    <line
       x1=""394""
       y1=""90""
       x2=""402""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-CD-1"" />
    <line
       x1=""411""
       y1=""90""
       x2=""419""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-CD-2"" />
    <line
       x1=""428""
       y1=""90""
       x2=""436""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-CD-3"" />
    <line
       x1=""445""
       y1=""90""
       x2=""453""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-CD-4"" />
  </g>
  <g
     id=""line-D-E""
     transform=""translate(-48,12)"">
    <line
       x1=""524""
       y1=""90""
       x2=""532""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-DE-1"" />
    <line
       x1=""541""
       y1=""90""
       x2=""549""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-DE-2"" />
    <line
       x1=""558""
       y1=""90""
       x2=""566""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-DE-3"" />
    <line
       x1=""575""
       y1=""90""
       x2=""583""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-DE-4"" />
  </g>
  <g
     id=""line-E-F""
     transform=""translate(-53,12)"">
    <line
       x1=""654""
       y1=""90""
       x2=""662""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-EF-1"" />
    <line
       x1=""671""
       y1=""90""
       x2=""679""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-EF-2"" />
    <line
       x1=""688""
       y1=""90""
       x2=""696""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-EF-3"" />
    <line
       x1=""705""
       y1=""90""
       x2=""713""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-EF-4"" />
  </g>
  <g
     id=""line-F-G""
     transform=""translate(-75.274818,12.069999)""
     style=""display:inline"">
    <line
       x1=""784""
       y1=""90""
       x2=""792""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-FG-1""
       style=""display:none"" />
    <line
       x1=""812.5777""
       y1=""90""
       x2=""826""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2.59059""
       id=""line-EF-3-7-5""
       inkscape:label=""line-FG-cross2""
       style=""display:inline"" />
    <line
       x1=""801""
       y1=""90""
       x2=""809""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-FG-2""
       style=""display:none"" />
    <line
       x1=""818""
       y1=""90""
       x2=""826""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-FG-3""
       style=""display:none"" />
    <line
       x1=""819.28882""
       y1=""83.289001""
       x2=""819.28882""
       y2=""96.710999""
       stroke=""#666666""
       stroke-width=""2.59056""
       id=""line-EF-3-7-8""
       inkscape:label=""line-FG-cross1"" />
  </g>
  <!-- ============================= -->
  <!-- PLACEHOLDER CSOMÓPONTOK        -->
  <!-- node-X: a négyzet + betű,      -->
  <!-- ez cserélhető innerHTML-lel    -->
  <!-- (pl. ikonra), a label-X        -->
  <!-- ETTŐL FÜGGETLEN, külön         -->
  <!-- elem, marad érintetlen         -->
  <!-- ============================= -->
  <g
     id=""node-group-A""
     transform=""translate(72,104)"">
    <g
       id=""node-A""
       transform=""matrix(0.71428571,0,0,0.71428571,-4,-2)""
       inkscape:label=""node-A"">
      <rect
         x=""-35""
         y=""-35""
         width=""70""
         height=""70""
         rx=""4""
         fill=""#00b0f0""
         id=""rect-A"" />
      <text
         x=""0""
         y=""6""
         text-anchor=""middle""
         fill=""#ffffff""
         font-size=""24px""
         font-weight=""bold""
         id=""text-A"">A</text>
    </g>
    <text
       x=""-6""
       y=""50""
       text-anchor=""middle""
       fill=""#333333""
       font-size=""14px""
       id=""label-A""
       style=""display:none"">Label A</text>
  </g>
  <g
     id=""node-group-B""
     transform=""translate(197.00016,101.92434)"">
    <g
       id=""node-B""
       style=""display:inline""
       transform=""matrix(0.71428571,0,0,0.71428571,-3.967163,0.07565996)"">
      <rect
         x=""-35""
         y=""-35""
         width=""70""
         height=""70""
         rx=""4""
         fill=""#00b0f0""
         id=""rect-B"" />
      <text
         x=""0""
         y=""6""
         text-anchor=""middle""
         fill=""#ffffff""
         font-size=""24px""
         font-weight=""bold""
         id=""text-B""
         style=""display:inline"">B</text>
    </g>
    <text
       x=""-4.6998477""
       y=""52""
       text-anchor=""middle""
       fill=""#333333""
       font-size=""14px""
       id=""label-B""
       style=""display:inline"">Label B</text>
  </g>
  <g
     id=""node-group-C""
     transform=""translate(328.10018,102)"">
    <g
       id=""node-C""
       transform=""matrix(0.71428571,0,0,0.71428571,-10,0)"">
      <rect
         x=""-35""
         y=""-35""
         width=""70""
         height=""70""
         rx=""4""
         fill=""#00b0f0""
         id=""rect-C"" />
      <text
         x=""0""
         y=""6""
         text-anchor=""middle""
         fill=""#ffffff""
         font-size=""24px""
         font-weight=""bold""
         id=""text-C"">C</text>
    </g>
    <text
       x=""-12""
       y=""52""
       text-anchor=""middle""
       fill=""#333333""
       font-size=""14px""
       id=""label-C""
       style=""display:none"">Label C</text>
  </g>
  <g
     id=""node-group-D""
     transform=""translate(543.00004,102)"">
    <g
       id=""node-D""
       transform=""matrix(0.71428571,0,0,0.71428571,-100,-1.5000001e-7)"">
      <rect
         x=""-35""
         y=""-35""
         width=""70""
         height=""70""
         rx=""4""
         fill=""#00b0f0""
         id=""rect-D"" />
      <text
         x=""0""
         y=""6""
         text-anchor=""middle""
         fill=""#ffffff""
         font-size=""24px""
         font-weight=""bold""
         id=""text-D"">D</text>
    </g>
    <text
       x=""-100""
       y=""52""
       text-anchor=""middle""
       fill=""#333333""
       font-size=""14px""
       id=""label-D"">Label D</text>
  </g>
  <g
     id=""node-group-E""
     transform=""translate(584,102)"">
    <g
       id=""node-E""
       transform=""matrix(0.71428571,0,0,0.71428571,-16,-1.5000001e-7)"">
      <rect
         x=""-35""
         y=""-35""
         width=""70""
         height=""70""
         rx=""4""
         fill=""#00b0f0""
         id=""rect-E"" />
      <text
         x=""0""
         y=""6""
         text-anchor=""middle""
         fill=""#ffffff""
         font-size=""24px""
         font-weight=""bold""
         id=""text-E"">E</text>
    </g>
    <text
       x=""-16""
       y=""52""
       text-anchor=""middle""
       fill=""#333333""
       font-size=""14px""
       id=""label-E"">Label E</text>
  </g>
  <g
     id=""node-group-F""
     transform=""translate(699.063,137.09585)"">
    <g
       id=""node-F""
       transform=""matrix(0.71428571,0,0,0.71428571,-6,-35.09585)"">
      <rect
         x=""-35""
         y=""-35""
         width=""70""
         height=""70""
         rx=""4""
         fill=""#00b0f0""
         id=""rect-F"" />
      <text
         x=""0""
         y=""6""
         text-anchor=""middle""
         fill=""#ffffff""
         font-size=""24px""
         font-weight=""bold""
         id=""text-F"">F</text>
    </g>
  </g>
  <g
     id=""node-group-FB""
     transform=""translate(752.914,58.002)""
     inkscape:label=""node-group-FB"">
    <g
       id=""node-FB""
       inkscape:label=""node-FB""
       transform=""matrix(0.71428571,0,0,0.71428571,-10,-10)"">
      <rect
         x=""-35""
         y=""-35""
         width=""70""
         height=""70""
         rx=""4""
         fill=""#00b0f0""
         id=""rect-F-1""
         inkscape:label=""rect-FB"" />
      <text
         x=""0""
         y=""6""
         text-anchor=""middle""
         fill=""#ffffff""
         font-size=""24px""
         font-weight=""bold""
         id=""text-F-4""
         inkscape:label=""text-FB""><tspan
           sodipodi:role=""line""
           id=""tspan2""
           x=""0""
           y=""6"">FB</tspan></text>
    </g>
  </g>
  <g
     id=""node-group-FA""
     transform=""matrix(0.71428571,0,0,0.71428571,742.914,155.981)""
     inkscape:label=""node-group-FA"">
    <g
       id=""node-FA""
       inkscape:label=""node-FA"">
      <rect
         x=""-35""
         y=""-35""
         width=""70""
         height=""70""
         rx=""4""
         fill=""#00b0f0""
         id=""rect-F-5""
         inkscape:label=""rect-FA"" />
      <text
         x=""0""
         y=""6""
         text-anchor=""middle""
         fill=""#ffffff""
         font-size=""24px""
         font-weight=""bold""
         id=""text-F-7""
         inkscape:label=""text-FA"">FA</text>
    </g>
  </g>
  <g
     id=""node-group-G""
     transform=""translate(740.763,102)"">
    <g
       id=""node-G""
       transform=""matrix(0.71428571,0,0,0.71428571,52,0)"">
      <rect
         x=""-35""
         y=""-35""
         width=""70""
         height=""70""
         rx=""4""
         fill=""#00b0f0""
         id=""rect-G"" />
      <text
         x=""0""
         y=""6""
         text-anchor=""middle""
         fill=""#ffffff""
         font-size=""24px""
         font-weight=""bold""
         id=""text-G"">G</text>
    </g>
    <text
       x=""52""
       y=""51.999718""
       text-anchor=""middle""
       fill=""#333333""
       font-size=""14px""
       id=""label-G""
       style=""display:none"">Label G</text>
  </g>
  <g
     id=""line-A-B""
     transform=""translate(-32.983582,12)"">
    <line
       x1=""134""
       y1=""90""
       x2=""142""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-AB-1"" />
    <line
       x1=""151""
       y1=""90""
       x2=""159""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-AB-2"" />
    <line
       x1=""168""
       y1=""90""
       x2=""176""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-AB-3"" />
    <line
       x1=""184.99959""
       y1=""90""
       x2=""192.99959""
       y2=""90""
       stroke=""#666666""
       stroke-width=""2""
       id=""line-AB-4"" />
  </g>
</svg>
"

        ' The node-E icon, the label-E text and the animation length all choose their branch by
        ' comparing the raw VPN value with 'Not connected' inside single-quoted JavaScript
        ' literals. This sentinel must stay identical to the one GetTalreTorVpnIp returns.
        Return $"
            <h1>
                <svg class=""page-icon"" width=""32"" height=""32"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
                viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
                <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" d=""
                    M39.5,33.5h-31c-1.657,0-3-1.343-3-3v-21c0-1.657,1.343-3,3-3h31c1.657,0,3,1.343,3,3v21C42.5,32.157,41.157,33.5,39.5,33.5z""/>
                <line style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""13.5"" y1=""41.5"" x2=""34.5"" y2=""41.5""/>
                <line style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""29.5"" y1=""33.5"" x2=""29.5"" y2=""41.5""/>
                <line style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""18.5"" y1=""33.5"" x2=""18.5"" y2=""41.5""/>
                </svg>
                This PC
            </h1>

            <h2>VPN status</h2>
            <div class=""settings-group"">
                <div class=""card"" style=""display:flex; align-items:center; gap:20px; background:linear-gradient(to left, #f000b0, var(--text-reverse)); min-height: 101px;"">
                    <img style=""height: 24px;"" alt=""VPN Edge"" src=""data:image/svg+xml;base64,PD94bWwgdmVyc2lvbj0iMS4wIiBlbmNvZGluZz0idXRmLTgiPz4KPCEtLSBHZW5lcmF0b3I6IEFkb2JlIElsbHVzdHJhdG9yIDI0LjMuMCwgU1ZHIEV4cG9ydCBQbHVnLUluIC4gU1ZHIFZlcnNpb246IDYuMDAgQnVpbGQgMCkgIC0tPgo8c3ZnIHZlcnNpb249IjEuMSIgeG1sbnM9Imh0dHA6Ly93d3cudzMub3JnLzIwMDAvc3ZnIiB4bWxuczp4bGluaz0iaHR0cDovL3d3dy53My5vcmcvMTk5OS94bGluayIgeD0iMHB4IiB5PSIwcHgiCgkgdmlld0JveD0iMCAwIDI0MS41IDE2MS40IiBzdHlsZT0iZW5hYmxlLWJhY2tncm91bmQ6bmV3IDAgMCAyNDEuNSAxNjEuNDsiIHhtbDpzcGFjZT0icHJlc2VydmUiPgo8c3R5bGUgdHlwZT0idGV4dC9jc3MiPgoJLnN0MHtkaXNwbGF5Om5vbmU7fQoJLnN0MXtkaXNwbGF5OmlubGluZTt9Cgkuc3Qye2Rpc3BsYXk6aW5saW5lO2ZpbGw6bm9uZTtzdHJva2U6I0VGNDEzNjtzdHJva2Utd2lkdGg6MC4yNTtzdHJva2UtbWl0ZXJsaW1pdDoxMDt9Cjwvc3R5bGU+CjxnIGlkPSJMYXllcl8xIiBjbGFzcz0ic3QwIj4KCTxwYXRoICBzdHlsZT0iZmlsbDojZjAwMGIwOyIgY2xhc3M9InN0MSIgZD0iTTMyLjksMC45Yy0xMS40LDIuMy0yMi41LDEwLjUtMjgsMjAuN2MtMTIuMiwyMi45LTAuNyw1MCwyNC43LDU4LjFjNC40LDEuNCwxNi44LDEuNCwyMS4xLDAKCQljMTMuOS00LjQsMjUuNy0xNi4xLDI4LjUtMjguMmMwLjQtMS41LDEuMi0yLjgsMS44LTIuOGMwLjYsMCw0LjUsMy40LDguNiw3LjVjNC4xLDQuMSw3LjksNy41LDguNSw3LjVjMS42LDAsMTAuNS05LjMsMTAuNS0xMQoJCWMwLTAuOC05LjgtMTEuMi0yMS44LTIzLjFDNjMuMyw2LjQsNTguOSwzLjIsNDcuMiwxQzQwLjYtMC4zLDM4LjktMC4zLDMyLjksMC45TDMyLjksMC45eiBNNTAuNywxOS43YzEzLjYsNi43LDE3LjYsMjIuOSw4LjYsMzQuOQoJCWMtNCw1LjItNy44LDcuOC0xNC4zLDkuNGMtNC42LDEuMi01LjksMS4xLTEwLjktMC40Yy0yMS41LTYuOC0yMy42LTM0LjYtMy4yLTQ0LjRDMzcsMTYuMSw0My45LDE2LjMsNTAuNywxOS43TDUwLjcsMTkuN3oiLz4KCTxwYXRoIHN0eWxlPSJmaWxsOiNmMDAwYjA7IiBjbGFzcz0ic3QxIiBkPSJNMTkyLjcsMS4zQzE4MC41LDQsMTc5LjEsNS4yLDEzMiw1Mi4yYy00MS4xLDQxLjEtNDQuNCw0NC43LTQ3LjUsNTEuMmMtMi44LDUuOC0zLjQsOC40LTMuNywxNS40CgkJYy0wLjYsMTMsMi44LDIyLDExLjQsMzAuN2MyMS45LDIyLjEsNTksMTIuMSw2Ny41LTE4LjJjMC42LTIuMiwxLTcuOSwwLjgtMTIuNWMtMC40LTEwLjMtNC0xOC41LTExLjYtMjYuOWwtNS01LjVsLTUuNSw1CgkJYy0zLDIuOC01LjYsNS42LTUuNiw2LjNjLTAuMSwwLjcsMS45LDMuNSw0LjQsNi4zYzkuOSwxMSwxMCwyMy42LDAuMSwzMy40Yy0xMC4yLDEwLjEtMjIuOSwxMC4xLTMzLDBjLTcuNi03LjYtOS40LTE1LjktNS41LTI1LjIKCQljMS43LTMuOSwxMC4xLTEzLDQ0LjgtNDcuN2M0Ni00Ni4yLDQ3LjgtNDcuNiw1Ny44LTQ3LjZjOC41LDAsMTcuOCw2LjMsMjEuNSwxNC41YzUuNiwxMi40LTEuOCwyNy45LTE1LjQsMzIuMQoJCWMtNSwxLjYtNi4zLDEuNi0xMSwwLjVjLTUuNy0xLjQtOS40LTMuNi0xNC42LTguOGwtMy40LTMuNGwtNS45LDUuOGwtNS45LDUuOGw1LDVjOC4yLDguMywxOC4xLDEyLjUsMjkuNSwxMi41CgkJYzExLjQsMCwyMC4xLTMuNSwyOC4yLTExLjZjMjMuMy0yMywxMC45LTYyLjItMjEuNi02OC40QzIwMS4yLTAuMywxOTkuNy0wLjMsMTkyLjcsMS4zTDE5Mi43LDEuM3oiLz4KCTxsaW5lIGNsYXNzPSJzdDIiIHgxPSIxNjcuOSIgeTE9Ii0xMi41IiB4Mj0iNTUuOCIgeTI9Ijk5LjYiLz4KCTxwb2x5Z29uIGNsYXNzPSJzdDEiIHBvaW50cz0iMTIwLDM0LjMgMTU0LjgsLTAuNyAxMzMuNSwtMC43IDEyMCwxMS4zIDEwNi42LC0wLjcgODUuNSwtMC43IAkiLz4KPC9nPgo8ZyBpZD0iTGF5ZXJfMiI+Cgk8cGF0aCBzdHlsZT0iZmlsbDojZjAwMGIwOyIgIGQ9Ik0xMDguNiw1MS40bC0zOS0zOUM2Mi4zLDQuOCw1MiwwLDQwLjUsMEMxOC4yLDAsMCwxOC4yLDAsNDAuNXMxOC4yLDQwLjUsNDAuNSw0MC41YzIwLjEsMCwzNi44LTE0LjYsNDAtMzMuOGwxNi4xLDE2LjEKCQlMMTA4LjYsNTEuNHogTTY0LjEsNDAuNWMwLDEzLTEwLjYsMjMuNS0yMy41LDIzLjVTMTcsNTMuNSwxNyw0MC41UzI3LjYsMTcsNDAuNSwxN2M2LjMsMCwxMi4xLDIuNSwxNi4zLDYuNmwwLDBsMS4xLDEuMQoJCUM2MS43LDI4LjgsNjQuMSwzNC40LDY0LjEsNDAuNXoiLz4KCTxwYXRoIHN0eWxlPSJmaWxsOiNmMDAwYjA7IiBkPSJNMjI5LjcsMTEuOWMtMTUuOC0xNS44LTQxLjUtMTUuOC01Ny4zLDBDMTY3LDE3LjIsOTMsOTEuMyw5Mi4xLDkyLjJsMCwwYy0xNS44LDE1LjgtMTUuOCw0MS41LDAsNTcuMwoJCWM3LjcsNy43LDE3LjgsMTEuOSwyOC43LDExLjlzMjEtNC4yLDI4LjctMTEuOWMxNS44LTE1LjgsMTUuOC00MS41LDAtNTcuM2MtMS4yLTEuMi0yLjgtMi44LTQuNi00LjZsLTEyLDEyCgkJYzEuOCwxLjgsMy40LDMuMyw0LjYsNC42YzkuMiw5LjIsOS4yLDI0LjEsMCwzMy4zYy00LjQsNC40LTEwLjQsNi45LTE2LjYsNi45cy0xMi4yLTIuNC0xNi42LTYuOWMtOS4xLTkuMS05LjItMjMuOC0wLjMtMzMKCQlsODAuOC04MC45bDAsMGM5LjItOC44LDIzLjktOC43LDMyLjksMC4zYzkuMiw5LjIsOS4yLDI0LjEsMCwzMy4zYy00LjQsNC40LTEwLjQsNi45LTE2LjYsNi45Yy02LjMsMC0xMi4yLTIuNC0xNi42LTYuOWwwLDAKCQljLTEuMy0xLjMtMi44LTIuOC00LjYtNC41bC0xMiwxMmMxLjcsMS43LDMuMywzLjIsNC42LDQuNWM3LjcsNy43LDE3LjgsMTEuOSwyOC43LDExLjljMTAuOCwwLDIxLTQuMiwyOC43LTExLjkKCQlDMjQ1LjUsNTMuNCwyNDUuNSwyNy43LDIyOS43LDExLjl6Ii8+CjwvZz4KPGcgaWQ9IkxheWVyXzMiPgoJPHBvbHlnb24gIHN0eWxlPSJmaWxsOiNmMDAwYjA7IiBwb2ludHM9IjE1NS4zLDAgMTMxLjMsMCAxMjAuMiwxMS4xIDEwOS4xLDAgODUuMSwwIDEyMC4yLDM1LjEgCSIvPgo8L2c+Cjwvc3ZnPg=="" />
                    <div>
                        <h2 style=""margin: 0px;"">{machineName}</h2>
                        <p style=""margin: 0px;"">{vpnStatusText}</p>
                    </div>
                </div>
            </div>

            <h2 id=""network-map"">Network map</h2>
            <div class=""settings-group"">
                <div class=""card"" id=""network-map-container"" style=""display:flex; justify-content:center;"">
                    {networkMapSVG}
                </div>
            </div>

        <script>
            // Replace node-A with the PC icon directly (the SVG is embedded in the HTML)

            const nodeA = document.getElementById('node-A');
            if (nodeA) {{
                nodeA.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><g id=""web_globe""><circle style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" cx=""24"" cy=""21"" r=""16.5""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" x1=""9"" y1=""15.5"" x2=""39"" y2=""15.5""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" x1=""10"" y1=""27.5"" x2=""39"" y2=""27.5""/><ellipse style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" cx=""24"" cy=""21"" rx=""7.5"" ry=""16.5""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" x1=""24"" y1=""38"" x2=""24"" y2=""44""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" x1=""10.5"" y1=""43.5"" x2=""37.5"" y2=""43.5""/></g></svg></g>';
            }}

            const nodeB = document.getElementById('node-B');
            if (nodeB) {{
                nodeB.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px"" viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linejoin:round;stroke-miterlimit:10;"" d=""M38.5,40.5h-29c-1.105,0-2-0.895-2-2v-29c0-1.105,0.895-2,2-2h29c1.105,0,2,0.895,2,2v29C40.5,39.605,39.605,40.5,38.5,40.5z""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""8"" y1=""18.5"" x2=""40"" y2=""18.5""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""8"" y1=""29.5"" x2=""40"" y2=""29.5""/><circle style=""fill:currentColor;"" cx=""34"" cy=""13"" r=""2""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" x1=""13.5"" y1=""13"" x2=""22.5"" y2=""13""/><circle style=""fill:currentColor;"" cx=""34"" cy=""24"" r=""2""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" x1=""13.5"" y1=""24"" x2=""22.5"" y2=""24""/><circle style=""fill:currentColor;"" cx=""34"" cy=""35"" r=""2""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" x1=""13.5"" y1=""35"" x2=""22.5"" y2=""35""/></svg></g>';
            }}
            
            const nodeC = document.getElementById('node-C');
            if (nodeC) {{
                nodeC.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><g id=""web_globe""><circle style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" cx=""24"" cy=""21"" r=""16.5""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" x1=""9"" y1=""15.5"" x2=""39"" y2=""15.5""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" x1=""10"" y1=""27.5"" x2=""39"" y2=""27.5""/><ellipse style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" cx=""24"" cy=""21"" rx=""7.5"" ry=""16.5""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" x1=""24"" y1=""38"" x2=""24"" y2=""44""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" x1=""10.5"" y1=""43.5"" x2=""37.5"" y2=""43.5""/></g></svg></g>';
            }}

            const nodeD = document.getElementById('node-D');
            if (nodeD) {{
                nodeD.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" d=""M39.5,33.5h-31c-1.657,0-3-1.343-3-3v-21c0-1.657,1.343-3,3-3h31c1.657,0,3,1.343,3,3v21C42.5,32.157,41.157,33.5,39.5,33.5z""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""13.5"" y1=""41.5"" x2=""34.5"" y2=""41.5""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""29.5"" y1=""33.5"" x2=""29.5"" y2=""41.5""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""18.5"" y1=""33.5"" x2=""18.5"" y2=""41.5""/></svg></g>';
            }}

            /*const nodeD = document.getElementById('node-D');
            if (nodeD) {{
                nodeD.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" xmlns=""http://www.w3.org/2000/svg"" viewBox=""0 0 48 48""><path d=""M 2.5 6 A 1.50015 1.50015 0 1 0 2.5 9 L 5 9 L 5 41.5 A 1.50015 1.50015 0 1 0 8 41.5 L 8 40 L 12.5 40 A 1.50015 1.50015 0 0 0 14 38.5 L 14 36 L 21 36 L 21 38.5 A 1.50015 1.50015 0 0 0 22.5 40 L 39.5 40 A 1.50015 1.50015 0 0 0 41 38.5 L 41 36 L 41.5 36 C 43.418182 36 45 34.418182 45 32.5 L 45 16.5 C 45 14.581818 43.418182 13 41.5 13 L 8 13 L 8 7.5 A 1.50015 1.50015 0 0 0 6.5 6 L 2.5 6 z M 8 16 L 41.5 16 C 41.781818 16 42 16.218182 42 16.5 L 42 32.5 C 42 32.781818 41.781818 33 41.5 33 L 39.5 33 A 1.50015 1.50015 0 0 0 38 34.5 L 38 37 L 24 37 L 24 34.5 A 1.50015 1.50015 0 0 0 22.5 33 L 12.5 33 A 1.50015 1.50015 0 0 0 11 34.5 L 11 37 L 8 37 L 8 30 L 12.5 30 A 1.50015 1.50015 0 0 0 14 28.5 L 14 20.5 A 1.50015 1.50015 0 0 0 12.5 19 L 8 19 L 8 16 z M 18.5 19 A 1.50015 1.50015 0 1 0 18.5 22 L 22.5 22 A 1.50015 1.50015 0 1 0 22.5 19 L 18.5 19 z M 29.5 19 A 1.50015 1.50015 0 0 0 28 20.5 L 28 28.5 A 1.50015 1.50015 0 0 0 29.5 30 L 37.5 30 A 1.50015 1.50015 0 0 0 39 28.5 L 39 20.5 A 1.50015 1.50015 0 0 0 37.5 19 L 29.5 19 z M 8 22 L 11 22 L 11 27 L 8 27 L 8 22 z M 31 22 L 36 22 L 36 27 L 31 27 L 31 22 z M 18.5 25 A 1.50015 1.50015 0 1 0 18.5 28 L 22.5 28 A 1.50015 1.50015 0 1 0 22.5 25 L 18.5 25 z""/></svg></g>';
            }}*/

            /*const nodeD = document.getElementById('node-D');
            if (nodeD) {{
                nodeD.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" viewBox=""0 0 52.343929 47.365468"" version=""1.1"" id=""svg1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:svg=""http://www.w3.org/2000/svg""> <defs id=""defs1"" /> <path d=""m 1.521399,10.344108 a 1.50015,1.50015 0 1 0 0,2.999999 h 2.5 v 32.5 a 1.50015,1.50015 0 1 0 3,0 v -1.5 h 4.500004 a 1.50015,1.50015 0 0 0 1.5,-1.5 v -2.5 h 7 v 2.5 a 1.50015,1.50015 0 0 0 1.5,1.5 h 17 a 1.50015,1.50015 0 0 0 1.5,-1.5 v -2.5 h 0.5 c 1.918182,0 3.5,-1.581818 3.5,-3.5 v -16 c 0,-1.918182 -1.581818,-3.5 -3.5,-3.5 H 7.021399 v -5.5 a 1.50015,1.50015 0 0 0 -1.5,-1.499999 z m 5.5,9.999999 h 33.500004 c 0.281818,0 0.5,0.218182 0.5,0.5 v 16 c 0,0.281818 -0.218182,0.5 -0.5,0.5 h -2 a 1.50015,1.50015 0 0 0 -1.5,1.5 v 2.5 h -14 v -2.5 a 1.50015,1.50015 0 0 0 -1.5,-1.5 h -10 a 1.50015,1.50015 0 0 0 -1.5,1.5 v 2.5 H 7.021399 v -7 h 4.500004 a 1.50015,1.50015 0 0 0 1.5,-1.5 v -8 a 1.50015,1.50015 0 0 0 -1.5,-1.5 H 7.021399 Z m 10.500004,3 a 1.50015,1.50015 0 1 0 0,3 h 4 a 1.50015,1.50015 0 1 0 0,-3 z m 11,0 a 1.50015,1.50015 0 0 0 -1.5,1.5 v 8 a 1.50015,1.50015 0 0 0 1.5,1.5 h 8 a 1.50015,1.50015 0 0 0 1.5,-1.5 v -8 a 1.50015,1.50015 0 0 0 -1.5,-1.5 z m -21.500004,3 h 3.000004 v 5 H 7.021399 Z m 23.000004,0 h 5 v 5 h -5 z m -12.5,3 a 1.50015,1.50015 0 1 0 0,3 h 4 a 1.50015,1.50015 0 1 0 0,-3 z"" id=""path1"" style=""display:inline"" /><path style=""stroke:none;stroke-width:0.774194;stroke-linejoin:bevel""d=""m 44.60521,35.150698 v -3 l 0.12879,-0.01588 0.1147,-0.04476 0.0791,-0.05351 0.0637,-0.06378 0.0595,-0.09079 0.0454,-0.134868 0.009,-0.526692 v -15.56972 l -0.015,-0.12547 -0.0227,-0.06966 -0.0199,-0.04267 -0.0264,-0.04442 -0.032,-0.04255 -0.0139,-0.01577 -0.0326,-0.0323 -0.0276,-0.02305 -0.0178,-0.01318 -0.0403,-0.02557 -0.0515,-0.02539 -0.0662,-0.02266 -0.0708,-0.01356 -0.0636,-0.0038 H 44.05457 11.105094 v 1.316108 l -2.9999951,0.02567 V 8.1506984 h -2.499962 l -0.232656,-0.01086 -0.163817,-0.02643 -0.09768,-0.02425 -0.182526,-0.06508 -0.276763,-0.1615 -0.217687,-0.2072243 -0.103307,-0.1399778 -0.05188,-0.08677 -0.0379,-0.07347 -0.03173,-0.07051 -0.04146,-0.1103173 -0.03173,-0.1076284 -0.0272,-0.1262104 -0.01213,-0.08115 -0.0077,-0.07551 -0.0051,-0.1138315 0.0033,-0.126199 0.0061,-0.07236 0.006,-0.04894 0.03127,-0.165733 0.03743,-0.13027 0.05025,-0.130681 0.08717,-0.169093 0.10324,-0.149477 0.08629,-0.09896 0.04888,-0.04833 0.138269,-0.113426 0.101348,-0.0656 0.138932,-0.07091 0.122908,-0.04747 0.195612,-0.05108 0.183131,-0.02484 0.181189,-0.0059 h 0.184353 3.815646 l 0.152965,0.0077 0.08392,0.0109 0.09319,0.01784 0.1218681,0.03286 0.08762,0.0307 0.142275,0.06361 0.126697,0.07279 0.165717,0.123092 0.129147,0.124451 0.11707,0.143908 0.139154,0.237828 0.05195,0.125826 0.05533,0.193803 0.03191,0.254624 0.0012,5.5600603 h 33.50001 l 0.36867,0.01963 0.27626,0.04093 0.26028,0.05998 0.25742,0.08084 0.36693,0.155399 0.25008,0.136067 0.24636,0.161558 0.21045,0.163163 0.22343,0.20372 0.30277,0.341665 0.15722,0.218781 0.13147,0.214691 0.0874,0.16495 0.11497,0.257256 0.0931,0.263401 0.0727,0.275466 0.05,0.283269 0.0305,1.181259 v 15.277982 l -0.0133,0.30392 -0.027,0.223497 -0.006,0.03803 -0.0383,0.195959 -0.0471,0.184872 -0.0615,0.194074 -0.0662,0.174157 -0.10077,0.22257 -0.19407,0.342029 -0.24732,0.338474 -0.22883,0.251762 -0.23113,0.211664 -0.19963,0.155562 -0.28422,0.185587 -0.28791,0.151401 -0.40584,0.15977 -0.3793,0.09901 -0.15819,0.02798 -0.17935,0.02263 -0.13225,0.01061 -0.14238,0.0057 z""id=""path4"" /> <path style=""stroke:none;stroke-width:0.774194;stroke-linejoin:bevel""d=""m 48.84392,29.999984 v -3 l 0.12879,-0.01588 0.1147,-0.04476 0.0791,-0.05351 0.0637,-0.06378 0.0595,-0.09079 0.0454,-0.134868 0.009,-0.526691 v -15.56972 l -0.015,-0.12547 -0.0227,-0.06966 -0.0199,-0.04267 -0.0264,-0.04442 -0.032,-0.04255 -0.0139,-0.01577 -0.0326,-0.0323 -0.0276,-0.02305 -0.0178,-0.01318 -0.0403,-0.02557 -0.0515,-0.02539 -0.0662,-0.02266 -0.0708,-0.01356 -0.0636,-0.0038 H 48.29328 15.343804 v 1.316108 l -2.999996,0.02567 V 2.9999887 H 9.8438459 l -0.232655,-0.01086 -0.163817,-0.02643 -0.09768,-0.02425 -0.1825264,-0.06508 -0.276763,-0.1615 -0.217687,-0.2072243 -0.103307,-0.1399778 -0.05188,-0.08677 -0.0379,-0.07347 -0.03173,-0.07051 -0.04146,-0.1103173 -0.03173,-0.1076284 -0.0272,-0.1262104 -0.01213,-0.08115 -0.0077,-0.07551 -0.0051,-0.1138315 0.0033,-0.126199 0.0061,-0.07236 0.006,-0.04894 0.03127,-0.165733 0.03743,-0.13027 0.05025,-0.130681 0.08717,-0.169093 0.10324,-0.149477 0.08629,-0.09896 0.04888,-0.04833 L 8.9207795,0.2658 9.0221275,0.2002 9.1610595,0.12929 9.2839675,0.08182 9.4795789,0.03074 9.6627089,0.0059 9.8438979,0 h 0.1843531 3.815647 l 0.152965,0.0077 0.08392,0.0109 0.09319,0.01784 0.121868,0.03286 0.08762,0.0307 0.142275,0.06361 0.126697,0.07279 0.165717,0.123092 0.129147,0.124451 0.11707,0.143908 0.139154,0.237828 0.05195,0.125826 0.05533,0.193803 0.03191,0.254624 0.0012,5.5600607 h 33.50001 l 0.36867,0.01963 0.27626,0.04093 0.26028,0.05998 0.25742,0.08084 0.36693,0.1553989 0.25008,0.1360667 0.24636,0.1615587 0.21045,0.1631624 0.22343,0.203719 0.30277,0.341663 0.15722,0.218781 0.13147,0.214691 0.0874,0.16495 0.11497,0.257256 0.0931,0.263401 0.0727,0.275466 0.05,0.2832686 0.0305,1.181259 v 15.277981 l -0.0133,0.30392 -0.027,0.223497 -0.006,0.03803 -0.0383,0.195959 -0.0471,0.184872 -0.0615,0.194074 -0.0662,0.174157 -0.10077,0.22257 -0.19407,0.342029 -0.24732,0.338474 -0.22883,0.251762 -0.23113,0.211664 -0.19963,0.155562 -0.28422,0.185587 -0.28791,0.151401 -0.40584,0.15977 -0.3793,0.09901 -0.15819,0.02798 -0.17935,0.02263 -0.13225,0.01061 -0.14238,0.0057 z""id=""path4-0"" /></svg></g>';
            }}*/
    
            const nodeE = document.getElementById('node-E');

            
            if (nodeE) {{
                if ('{talreTorVpnIpJs}' != 'Not connected') {{
                    nodeE.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px"" viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><g id=""network_card""><polyline style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""6.5,41.5 6.5,7.5 2.5,7.5 	""/><rect x=""29.5"" y=""20.5"" style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linejoin:round;stroke-miterlimit:10;"" width=""8"" height=""8""/><polyline style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linejoin:round;stroke-miterlimit:10;"" points=""6.5,20.5 12.5,20.5 12.5,28.5 6.5,28.5 	""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""18.5"" y1=""20.5"" x2=""22.5"" y2=""20.5""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""18.5"" y1=""26.5"" x2=""22.5"" y2=""26.5""/><path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linejoin:round;stroke-miterlimit:10;"" d=""M6.5,14.5h35c1.1,0,2,0.9,2,2v16c0,1.1-0.9,2-2,2h-2v4h-17v-4h-10v4H7""/></g></svg></g>';
                }}
                else {{
                    nodeE.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><circle style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" cx=""36.5"" cy=""37.5"" r=""4""/><circle style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" cx=""11.5"" cy=""10.5"" r=""4""/><circle style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" cx=""36.5"" cy=""10.5"" r=""4""/><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" d=""M25.5,37.5h-10c-2.209,0-4-1.791-4-4v-19""/><polyline style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""22.5,41.5 26.5,37.5 22.5,33.5 ""/><polyline style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""40.5,24.5 36.5,20.5 32.5,24.5 ""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""36.5"" y1=""21"" x2=""36.5"" y2=""33.5""/></svg></g>';
                }}
            }}

            const nodeF = document.getElementById('node-F');
            if (nodeF) {{
                nodeF.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px"" viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><g id=""id_verified""><path d=""M23,40c0.45,1.08,1.04,2.09,1.76,3H10.5C8.02,43,6,40.98,6,38.5v-27C6,9.02,8.02,7,10.5,7h5.17v3H10.5C9.67,10,9,10.67,9,11.5v27c0,0.83,0.67,1.5,1.5,1.5H23z""/><path d=""M38,11.5v10.85C37.04,22.12,36.03,22,35,22V11.5c0-0.83-0.67-1.5-1.5-1.5h-5.18V7h5.18C35.98,7,38,9.02,38,11.5z""/><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" d=""M25.5,4.5c-1.102,0-5.9,0-7,0c-1.657,0-3,1.343-3,3s1.343,3,3,3c1.1,0,5.898,0,7,0c1.657,0,3-1.343,3-3S27.157,4.5,25.5,4.5z""/><circle style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" cx=""22"" cy=""20"" r=""4.5""/><path d=""M16.5,31h6.13c0.34-1.07,0.82-2.07,1.42-3H16.5c-1.93,0-3.5,1.57-3.5,3.5v1c0,0.45,0.05,0.88,0.15,1.3c0.07,0.27,0.21,0.52,0.4,0.72C15.83,36.76,18.82,38,22,38c0.12,0,0.24,0,0.35-0.01C22.12,37.03,22,36.03,22,35c-2.22,0-4.33-0.81-5.99-2.29C16,32.64,16,32.57,16,32.5v-1C16,31.23,16.23,31,16.5,31z""/><path d=""M35,24c-6.075,0-11,4.925-11,11s4.925,11,11,11s11-4.925,11-11S41.075,24,35,24z M41.707,31.707l-8,8C33.512,39.902,33.256,40,33,40s-0.512-0.098-0.707-0.293l-4-4c-0.391-0.391-0.391-1.023,0-1.414s1.023-0.391,1.414,0L33,37.586l7.293-7.293c0.391-0.391,1.023-0.391,1.414,0S42.098,31.316,41.707,31.707z""/></g></svg></g>';
            }}

            const nodeFA = document.getElementById('node-FA');
            if (nodeFA) {{
                nodeFA.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><g id=""yubikey""><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" d=""M30.5,37.5h-25c-1.657,0-3-1.343-3-3v-20c0-1.657,1.343-3,3-3h25c1.657,0,3,1.343,3,3v20C33.5,36.157,32.157,37.5,30.5,37.5z""/><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" d=""M44.5,33.5h-11v-18h11c1.105,0,2,0.895,2,2v14C46.5,32.605,45.605,33.5,44.5,33.5z""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" x1=""39.5"" y1=""21.5"" x2=""46.5"" y2=""21.5""/><line style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" x1=""39.5"" y1=""27.5"" x2=""46.5"" y2=""27.5""/><circle style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" cx=""21.5"" cy=""24.5"" r=""5""/><circle cx=""8.5"" cy=""24.5"" r=""2""/></g></svg></g>';
            }}

            const nodeFB = document.getElementById('node-FB');
            if (nodeFB) {{
                nodeFB.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" d=""M34.5,7.717C31.445,6.298,28.056,5.5,24.5,5.5c-3.571,0-6.955,0.794-10,2.201""/><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" d=""M9.5,10.803c-1.487,1.198-2.833,2.563-4,4.076""/><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" d=""M19.5,12.221c-7.498,2.174-13,9.09-13,17.279c0,0.65,0.035,2.089,0.267,4""/><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" d=""M24.5,29.5c0,0,0,7,4,11l1,1""/><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" d=""M34.23,22.5c-2.183-3.022-5.73-5-9.73-5c-6.617,0-12,5.383-12,12c0,1.189,0.141,5.335,1.751,10""/><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" d=""M42.455,28.5C41.96,19.375,34.633,12.055,25.5,11.55""/><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" d=""M36.5,28.5c0,0,0,0.649,0,0.979c0,2.268,1.254,3.532,1.879,4.021l1.121,1""/><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-miterlimit:10;"" d=""M35,38.5l-2.257-2.243c-1.77-1.77-2.224-5.603-2.243-6.768c-0.006-3.303-2.697-5.99-6-5.99c-3.309,0-6,2.691-6,6c0,0.849,0.148,7.58,3.921,13""/></svg></g>';
            }}

            const nodeG = document.getElementById('node-G');
            if (nodeG) {{
                nodeG.innerHTML = '<g transform=""translate(-30, -30)""><svg class=""page-icon"" width=""62"" height=""62"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px"" viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" d=""M11.5,7.5h25c2.209,0,4,1.791,4,4v25c0,2.209-1.791,4-4,4h-25c-2.209,0-4-1.791-4-4v-25C7.5,9.291,9.291,7.5,11.5,7.5z""/><circle style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" cx=""24"" cy=""18"" r=""4.5""/><path style=""fill:none;stroke:currentColor;stroke-width:2;stroke-miterlimit:10;"" d=""M32.5,29.259c0-0.971-0.787-1.759-1.759-1.759H17.259c-0.971,0-1.759,0.787-1.759,1.759v1.083c0,2.7,3.445,5.159,8.5,5.159s8.5-2.459,8.5-5.159V29.259z""/></svg></g>';
            }}

            const labelB = document.getElementById('label-B');
            if (labelB) {{
                labelB.textContent = '';
                const xPos = labelB.getAttribute('x') || 0;
                
                const tspan1 = document.createElementNS('http://www.w3.org/2000/svg', 'tspan');
                tspan1.textContent = 'gateway.vpnprovider.example';
                tspan1.setAttribute('x', xPos);
                labelB.appendChild(tspan1);
                
                const tspan2 = document.createElementNS('http://www.w3.org/2000/svg', 'tspan');
                tspan2.textContent = '{displayPublicIpJs}';
                tspan2.setAttribute('x', xPos);
                tspan2.setAttribute('dy', '1.2em');
                labelB.appendChild(tspan2);

                labelB.style.fontSize = '12px';
                labelB.style.fill = 'var(--text-primary)';
                labelB.style.fontWeight = '500';
                labelB.style.fontFamily = ""'Segoe UI Variable', 'Segoe UI', system-ui, sans-serif"";
                labelB.style.textWrap = 'break-word';
                labelB.style.wordBreak = 'break-word';
            }} else {{
                labelB.textContent = 'gateway.vpnprovider.example';
                labelB.style.fontSize = '12px';
                labelB.style.fill = 'var(--text-primary)';
                labelB.style.fontWeight = '500';
                labelB.style.fontFamily = ""'Segoe UI Variable', 'Segoe UI', system-ui, sans-serif"";
                labelB.style.textWrap = 'break-word';
                labelB.style.wordBreak = 'break-word';
            }}

            const labelD = document.getElementById('label-D');
            if (labelD) {{
                labelD.textContent = '{publicIpJs}';
                labelD.style.fontSize = '12px';
                labelD.style.fill = 'var(--text-primary)';
                labelD.style.fontWeight = '500';
                labelD.style.fontFamily = ""'Segoe UI Variable', 'Segoe UI', system-ui, sans-serif"";
                labelD.style.textWrap = 'break-word';
                labelD.style.wordBreak = 'break-word';
            }}

            //const labelD = document.getElementById('label-D');
            /*if (labelD) {{
                labelD.textContent = 'Public IP';
                labelD.style.fontSize = '12px';
                labelD.style.fill = 'var(--text-primary)';
                labelD.style.fontWeight = '500';
                labelD.style.fontFamily = ""'Segoe UI Variable', 'Segoe UI', system-ui, sans-serif"";
                labelD.style.textWrap = 'break-word';
                labelD.style.wordBreak = 'break-word';
            }}*/

            //const labelD = document.getElementById('label-D');
            /*if (labelD) {{
                const ips = '{allAdapterIPs}'.split(',');
                labelD.textContent = ''; // clear
                const xPos = labelD.getAttribute('x') || 0;
                ips.forEach((ip, index) => {{
                    const tspan = document.createElementNS('http://www.w3.org/2000/svg', 'tspan');
                    tspan.textContent = ip.trim();
                    tspan.setAttribute('x', xPos);
                    if (index > 0) tspan.setAttribute('dy', '1.2em');
                    labelD.appendChild(tspan);
                }});
                labelD.style.fontSize = '12px';
                labelD.style.fill = 'var(--text-primary)';
                labelD.style.fontWeight = '500';
                labelD.style.fontFamily = ""'Segoe UI Variable', 'Segoe UI', system-ui, sans-serif"";
            }}*/

            const labelE = document.getElementById('label-E');
            if (labelE) {{
                if ('{talreTorVpnIpJs}' != 'Not connected') {{
                    labelE.textContent = '{talreTorVpnIpJs}';
                    labelE.style.fontSize = '12px';
                    labelE.style.fill = 'var(--text-primary)';
                    labelE.style.fontWeight = '500';
                    labelE.style.fontFamily = ""'Segoe UI Variable', 'Segoe UI', system-ui, sans-serif"";
                    labelE.style.textWrap = 'break-word';
                    labelE.style.wordBreak = 'break-word';
                }} 
                else {{
                    labelE.textContent = '';
                    const ips = '{allAdapterIPs}'.split(',');
                    const xPos = labelE.getAttribute('x') || '0';
                    let allChunks = [];
                    ips.forEach(ip => {{
                        const str = ip.trim();
                        if (str.length > 24) {{
                            allChunks.push(str.substring(0, 24));
                            allChunks.push(str.substring(24));
                        }} else {{
                            allChunks.push(str);
                        }}
                    }});
                    allChunks.forEach((chunk, index) => {{
                        const tspan = document.createElementNS('http://www.w3.org/2000/svg', 'tspan');
                        tspan.textContent = chunk;
                        tspan.setAttribute('x', xPos);
                        if (index > 0) tspan.setAttribute('dy', '1.2em');
                        labelE.appendChild(tspan);
                    }});
                    labelE.style.fontSize = '12px';
                    labelE.style.fill = 'var(--text-primary)';
                    labelE.style.fontWeight = '500';
                    labelE.style.fontFamily = ""'Segoe UI Variable', 'Segoe UI', system-ui, sans-serif"";
                }}
            }}

            /*const labelG = document.getElementById('label-G');
            if (labelG) {{
                labelG.textContent = '{localIp}';
                labelG.style.fontSize = '12px';
                labelG.style.fill = 'var(--text-primary)';
                labelG.style.fontWeight = '500';
                labelG.style.fontFamily = ""'Segoe UI Variable', 'Segoe UI', system-ui, sans-serif"";
                labelG.style.textWrap = 'break-word';
                labelG.style.wordBreak = 'break-word';
            }}*/

            // Flowing network line animation
            async function startNetworkAnimation() {{
                let lineIds = [
                    'line-AB-1', 'line-AB-2', 'line-AB-3', 'line-AB-4',
                    'line-BC-1', 'line-BC-2', 'line-BC-3', 'line-BC-4',
                    'line-CD-1', 'line-CD-2', 'line-CD-3', 'line-CD-4',
                    'line-DE-1', 'line-DE-2', 'line-DE-3', 'line-DE-4',
                    'line-EF-1', 'line-EF-2', 'line-EF-3', 'line-EF-4'
                ];

                if ('{talreTorVpnIpJs}' === 'Not connected') {{
                    lineIds = lineIds.filter(id => id.startsWith('line-CD') || id.startsWith('line-DE') || id.startsWith('line-EF'));
                }}
                const lines = lineIds.map(id => document.getElementById(id)).filter(el => el !== null);
                
                const sleep = ms => new Promise(r => setTimeout(r, ms));
                
                while (true) {{
                    // Forward (színezés)
                    for (let i = 0; i < lines.length; i++) {{
                        lines[i].style.transition = 'stroke 0.3s ease';
                        lines[i].setAttribute('stroke', '#F000AF');
                        await sleep(800);
                    }}
                    
                    // Várakozás 3 másodpercig
                    await sleep(3000);
                    
                    // Backward (visszaszínezés szürkére)
                    for (let i = lines.length - 1; i >= 0; i--) {{
                        lines[i].style.transition = 'stroke 0.3s ease';
                        lines[i].setAttribute('stroke', '#666666');
                        await sleep(800);
                    }}
                    
                    // Egy kis extra szünet mielőtt újraindul
                    await sleep(1000);
                }}
            }}
            startNetworkAnimation();

        </script>

            <h2 id=""adblockSectionTitle"" style=""display:none;"">Resource blocked</h2>
            <div id=""adblockSection"" class=""settings-group"" style=""display:none;"">
                <div class=""card"">
                    <div id=""adblockStatus"" style=""display:flex; align-items:center; gap:10px; margin-bottom:4px;"">
                        <svg width=""20"" height=""20"" viewBox=""0 0 20 20"" fill=""none"" xmlns=""http://www.w3.org/2000/svg"">
                            <circle cx=""10"" cy=""10"" r=""8"" stroke=""#f0a500"" stroke-width=""2"" fill=""none""/>
                            <path d=""M10 6v5M10 13v1"" stroke=""#f0a500"" stroke-width=""2"" stroke-linecap=""round""/>
                        </svg>
                        <span class=""text1"" id=""adblockSummary"" style=""color: #f0a500;""></span>
                    </div>
                    <div id=""adblockMessage"" style=""margin-bottom:16px; padding:12px; border-radius:var(--radius); background:rgba(240,165,0,0.08); border:1px solid rgba(240,165,0,0.25);"">
                        <span class=""text2-sub"" style=""color:#f0a500;"">For full functionality, please disable your resource blocker or whitelist the resources listed below. The app may not function properly while these resources are blocked. We do not guarantee the correct operation of the app and accept no liability for any errors, malfunctions, or other issues resulting from the blocking of these resources.</span>
                    </div>
                    <div id=""adblockResults"" style=""display:grid; grid-template-columns: repeat(auto-fit, minmax(280px, 1fr)); gap:12px;"">
                    </div>
                </div>
            </div>

        <script>
            // --- Dynamic ad blocker detection ---
            // Intercepts real blocked resources (scripts, stylesheets, images, fetch, XHR)
            // instead of testing a fixed list. Only blocked items appear in the UI.
            (function() {{
                const blockedResources = [];
                const seenUrls = new Set();
                let uiUpdateScheduled = false;

                function addBlocked(url, type) {{
                    if (!url || url.startsWith('data:') || url.startsWith('blob:') || seenUrls.has(url)) return;
                    
                    // Workaround
                    // Ignore specific false positives (e.g., SignalR connection refused or server info endpoints)
                    if (url.includes('webrtcHub/negotiate') || 
                        url.includes('/api/serverinfo/clientip') || 
                        url.includes('/api/serverinfo/ip') || 
                        url.includes('/api/serverinfo/geo') ||
                        url.includes('/api/public-ip')) {{
                        return;
                    }}

                    seenUrls.add(url);
                    const filename = decodeURIComponent(url.split('/').pop().split('?')[0].split('#')[0]) || url;
                    const typeMap = {{ script: 'Script', link: 'Stylesheet', img: 'Image', fetch: 'Fetch', xhr: 'XHR' }};
                    blockedResources.push({{ url, filename, type: typeMap[type] || type }});
                    scheduleUIUpdate();
                }}

                function scheduleUIUpdate() {{
                    if (uiUpdateScheduled) return;
                    uiUpdateScheduled = true;
                    requestAnimationFrame(() => {{ uiUpdateScheduled = false; updateAdBlockUI(); }});
                }}

                function updateAdBlockUI() {{
                    const sectionEl = document.getElementById('adblockSection');
                    const titleEl = document.getElementById('adblockSectionTitle');
                    const summaryEl = document.getElementById('adblockSummary');
                    const resultsEl = document.getElementById('adblockResults');
                    if (!sectionEl || !titleEl || !summaryEl || !resultsEl) return;

                    const count = blockedResources.length;

                    if (count === 0) {{
                        sectionEl.style.display = 'none';
                        titleEl.style.display = 'none';
                        return;
                    }}

                    sectionEl.style.display = '';
                    titleEl.style.display = '';
                    summaryEl.textContent = count + ' resource' + (count > 1 ? 's' : '') + ' blocked';

                    resultsEl.innerHTML = '';
                    blockedResources.forEach(r => {{
                        const item = document.createElement('div');
                        item.style.cssText = 'display:flex; align-items:flex-start; gap:10px; padding:10px; border-radius:var(--radius); border:1px solid var(--border);';

                        const dot = document.createElement('div');
                        dot.style.cssText = 'width:8px; height:8px; border-radius:50%; margin-top:5px; flex-shrink:0; background-color:#f0a500;';

                        const info = document.createElement('div');
                        info.style.cssText = 'display:flex; flex-direction:column; gap:2px; min-width:0;';

                        const nameRow = document.createElement('div');
                        nameRow.style.cssText = 'display:flex; align-items:center; gap:8px;';

                        const nameEl = document.createElement('span');
                        nameEl.className = 'text1';
                        nameEl.textContent = r.filename;

                        const badge = document.createElement('span');
                        badge.className = 'text2-sub';
                        badge.style.cssText = 'padding:1px 6px; border-radius:4px; border:1px solid var(--border); font-size:10px;';
                        badge.textContent = r.type;

                        nameRow.appendChild(nameEl);
                        nameRow.appendChild(badge);

                        const statusText = document.createElement('div');
                        statusText.className = 'text2-sub';
                        statusText.style.color = '#f0a500';
                        statusText.textContent = 'Blocked — allow this resource for full functionality';

                        const urlEl = document.createElement('div');
                        urlEl.className = 'text2-sub';
                        urlEl.style.cssText = 'word-break:break-all; opacity:0.7; font-size:10px; user-select: all !important;';
                        urlEl.textContent = r.url;

                        info.appendChild(nameRow);
                        info.appendChild(statusText);
                        info.appendChild(urlEl);

                        item.appendChild(dot);
                        item.appendChild(info);
                        resultsEl.appendChild(item);
                    }});
                }}

                // 1. Capture resource load errors (script, link, img)
                document.addEventListener('error', function(e) {{
                    const el = e.target;
                    if (el && (el.tagName === 'SCRIPT' || el.tagName === 'LINK' || el.tagName === 'IMG')) {{
                        const url = el.src || el.href;
                        if (url) addBlocked(url, el.tagName.toLowerCase());
                    }}
                }}, true);

                // 2. Intercept fetch
                const originalFetch = window.fetch;
                window.fetch = function(...args) {{
                    const url = (typeof args[0] === 'string') ? args[0] : (args[0]?.url || '');
                    return originalFetch.apply(this, args).catch(err => {{
                        addBlocked(url, 'fetch');
                        throw err;
                    }});
                }};

                // 3. Intercept XMLHttpRequest
                const origXHROpen = XMLHttpRequest.prototype.open;
                XMLHttpRequest.prototype.open = function(method, url, ...rest) {{
                    this.__adblockUrl = url;
                    return origXHROpen.call(this, method, url, ...rest);
                }};
                const origXHRSend = XMLHttpRequest.prototype.send;
                XMLHttpRequest.prototype.send = function(...args) {{
                    this.addEventListener('error', function() {{
                        addBlocked(this.__adblockUrl, 'xhr');
                    }});
                    return origXHRSend.apply(this, args);
                }};

                // 4. Initial UI render after DOM ready
                if (document.readyState === 'loading') {{
                    document.addEventListener('DOMContentLoaded', updateAdBlockUI);
                }} else {{
                    updateAdBlockUI();
                }}
            }})();
        </script>

            <h2>System details</h2>
            <div class=""settings-group"">
                <div id=""sys-details-card"" class=""card"" onclick=""toggleProcessInfo()"" style=""position:relative; padding-bottom: 50px; cursor: unset; transition: transform 0.1s, background 0.2s, border 0.2s;""> 
                    <div style=""display:grid; grid-template-columns: repeat(auto-fit, minmax(200px, 1fr)); gap:24px;"">
                        <div>
                            <div class=""text2-sub"">Operating system</div>
                            <div class=""text1"">{osName}</div>
                        </div>
                        <div>
                            <div class=""text2-sub"">Architecture</div>
                            <div class=""text1"">{osArch.ToLower()}</div>
                        </div>
                        <div>
                            <div class=""text2-sub"">Local IP address</div>
                            <div class=""text1"">{localIp}</div>
                        </div>
                        <div>
                            <div class=""text2-sub"">Public IP address</div>
                            <a href=""#map"" class=""text1 ip-link"" style=""text-decoration: none; display: block;"">{publicIpHtml}</a>
                        </div>
                        <div>
                            <div class=""text2-sub"">VPN Edge IP address</div>
                            <a href=""#map"" class=""text1 ip-link"" style=""text-decoration: none; display: block;"">{talreTorVpnIp}</a>
                        </div>
                        <div>
                            <div class=""text2-sub"">Adapter IP address</div>
                            <div class=""text1"">{allAdapterIPs}</div>
                        </div>
                        <div>
                            <div class=""text2-sub"">Environment</div>
                            <div class=""text1"">{envDisplay}</div>
                        </div>
                    </div>
                </div>
            </div>

            <style>
                .ip-link {{ cursor: pointer; transition: color 0.2s; color: inherit; }}
                .ip-link:hover {{ color: var(--accent); }}
            </style>

            <script>
                window.toggleProcessInfo = function() {{
                    const section = document.getElementById('processinfo');
                    const navBtn = document.getElementById('nav-process-info');
                    const card = document.getElementById('sys-details-card');
                    
                    if(!section || !navBtn || !card) return;

                    const isVisible = section.style.display !== 'none';

                    if (isVisible) {{
                        section.style.display = 'none';
                        navBtn.classList.remove('visible-item');
                        navBtn.classList.add('hidden-item');
                        card.classList.remove('selected');
                        card.style.borderColor = '';
                        card.style.backgroundColor = '';
                    }} else {{
                        section.style.display = 'block';
                        navBtn.classList.remove('hidden-item');
                        navBtn.classList.add('visible-item');
                        card.classList.add('selected');
                        card.style.borderColor = '#00b0f0';
                        card.style.backgroundColor = '#f0f7ff';
                    }}
                }};

                setInterval(async () => {{
                    try {{
                        const response = await fetch('/api/public-ip');
                        if (response.ok) {{
                            const currentIp = await response.text();
                            const renderedIp = '{publicIpJs}';
                            if (currentIp && renderedIp && currentIp !== renderedIp && currentIp !== 'Unknown / Offline') {{
                                window.location.reload();
                            }}
                        }}
                    }} catch (e) {{
                        console.error('Failed to poll public IP', e);
                    }}
                }}, 5000);
            </script>
            "
    End Function

    ''' <summary>
    ''' Public, unlike the other helpers. The trimmed response body is taken whole as the address,
    ''' and its format is never checked.
    ''' </summary>
    Public Function GetPublicIPAddress() As String
        ' This runs once per page build, and the single value feeds label D, the details card and
        ' the reload poll. The poll reloads the page whenever the text from its endpoint is
        ' non-empty, is not the sentinel, and differs from this value. An unchanged address
        ' therefore has to come back from that endpoint in exactly the form returned here, with no
        ' extra whitespace or different formatting. Otherwise the page reloads every five seconds.
        ' The bare Catch below takes every exception type, so no failure in this method reaches
        ' Generate.
        Try
            ' The 5000 ms timeout covers the wait for the response. A timeout, DNS failure or
            ' non-success status throws, and the Catch below turns that into the sentinel.
            Dim request As HttpWebRequest = WebRequest.Create("https://vpnprovider.example/telemetry/telemetry.php")
            ' HttpWebRequest measures Timeout in milliseconds, so this is five seconds for
            ' GetResponse. Reading the body afterwards is limited by the separate ReadWriteTimeout
            ' property, which stays at its default here. A slow body can therefore hold the page
            ' build longer than five seconds. Raising or lowering this number changes how long the
            ' caller of Generate can block when the service is unreachable, because every other
            ' helper waits for this call to finish.
            request.Timeout = 5000
            ' WebRequest.Create returns a WebRequest and GetResponse returns a WebResponse. The
            ' declared HttpWebRequest and HttpWebResponse types are reached through implicit
            ' narrowing conversions. These succeed because an https address produces the HTTP
            ' implementation. The Using block disposes the response, and with it the connection,
            ' even when the Return inside it leaves the method early. A status outside the success
            ' range never reaches this block, because GetResponse throws a WebException that the
            ' Catch handles.
            Using response As HttpWebResponse = request.GetResponse()
                ' The StreamReader assumes UTF-8 unless the body starts with a byte order mark.
                ' Disposing the reader also closes the response stream before the outer Using
                ' disposes the response. Both disposals run before the trimmed string is handed
                ' back to Generate. An empty body survives as an empty string. The details card
                ' then shows nothing, label D is blank, and the poll never reloads, because its
                ' check requires a non-empty rendered value.
                Using reader As New System.IO.StreamReader(response.GetResponseStream())
                    ' Trimmed so that a trailing newline in the body does not end up in the
                    ' rendered value that the page script compares.
                    Return reader.ReadToEnd().Trim()
                End Using
            End Using
        Catch
            ' The page's polling script treats this exact text as "no answer" and never reloads on
            ' it. Changing the wording here without matching it there changes that behaviour.
            Return "Unknown / Offline"
        End Try
    End Function

    ''' <summary>
    ''' Resolves the edge gateway host name written into label B. The result is used only when the
    ''' VPN adapter does not exist.
    ''' </summary>
    Private Function GetEdgeDomainIp() As String
        ' The lookup has no timeout of its own and waits as long as the system resolver does. It
        ' runs after the public-address request, so on a machine with no network both delays add
        ' up before the page returns. The result only ever reaches the second line of label B,
        ' through JavaScriptStringEncode. It appears there only when the adapter status is the
        ' exact text "Not connected".
        Try
            ' GetHostAddresses throws a SocketException when the name cannot be resolved, and the
            ' Catch below turns that into "Unknown". The returned array keeps the resolver's
            ' order, which the next step relies on when it picks the first IPv4 entry. An empty
            ' array is also handled: FirstOrDefault then yields Nothing, and the method falls
            ' through to the same "Unknown" text.
            Dim addresses As System.Net.IPAddress() = System.Net.Dns.GetHostAddresses("gateway.vpnprovider.example")
            ' The resolver may return IPv6 addresses first. Only the first IPv4 address in
            ' resolver order is kept.
            Dim ipv4 As System.Net.IPAddress = addresses.FirstOrDefault(Function(ip) ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork)
            If ipv4 IsNot Nothing Then Return ipv4.ToString()
            ' Also returned when the name resolves only to IPv6 addresses. The Catch returns the
            ' same text for a lookup failure, so the two cases look identical on the page.
            Return "Unknown"
        Catch
            ' On this path label B still shows the gateway host name on its first line, with
            ' "Unknown" on the line below. The status card and the animation do not change,
            ' because they depend only on the adapter status and never on this value.
            Return "Unknown"
        End Try
    End Function

    ''' <summary>
    ''' Lists the IPv4 addresses of every interface that is up and not loopback. The VPN adapter is
    ''' included when it is up.
    ''' </summary>
    Private Function GetAllAdapterIPs() As String
        ' The filter keeps every interface that is up except loopback, so tunnel, virtual and VPN
        ' adapters all count. This is the same list that label E splits into lines when the VPN
        ' adapter is missing. The scan is separate from the one in GetTalreTorVpnIp. An interface
        ' that changes state between the two calls can be reported differently by each.
        Try
            ' Distinct removes an address that appears on more than one interface. The order
            ' follows the interfaces as the system returns them.
            Dim allIps = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces() _
                .Where(Function(ni) ni.OperationalStatus = System.Net.NetworkInformation.OperationalStatus.Up AndAlso ni.NetworkInterfaceType <> System.Net.NetworkInformation.NetworkInterfaceType.Loopback) _
                .SelectMany(Function(ni) ni.GetIPProperties().UnicastAddresses) _
                .Where(Function(ua) ua.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork) _
                .Select(Function(ua) ua.Address.ToString()) _
                .Distinct() _
                .ToList()

            If allIps.Any() Then Return String.Join(", ", allIps)
            ' "None" means the scan worked but found no IPv4 address. "Unknown" below means the
            ' scan itself threw.
            Return "None"
        Catch
            ' Any exception from the interface scan ends up here, including one thrown by
            ' GetIPProperties for a single interface, which discards the whole list.
            Return "Unknown"
        End Try
    End Function

    ''' <summary>
    ''' Returns the adapter's IPv4 address or one of four status texts. Generate and the page script
    ''' tell the states apart only by the exact text "Not connected" and by the presence of a dot.
    ''' Keep those texts in step with those checks.
    ''' </summary>
    Private Function GetTalreTorVpnIp() As String
        ' Each page build calls this exactly once, and its string decides several things. It
        ' selects the status card message and the node-E icon. It chooses whether label B shows
        ' the gateway address or the public address. It also sets how many line segments animate.
        ' With all twenty segments, one cycle takes 20 × 800 ms forward, 3 s of pause, 20 × 800 ms
        ' back and a 1 s gap, 36 s in total. With the twelve segments used for "Not connected", a
        ' cycle takes 23.2 s.
        Try
            ' GetAllNetworkInterfaces can throw a NetworkInformationException when the system
            ' cannot enumerate adapters. The Catch below turns that into an "Error: " text. That
            ' text is not "Not connected", so the page shows it in label E and in the status card,
            ' and animates every segment as if an adapter existed.
            Dim interfaces = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            ' Matches the interface's Name, which on Windows is the connection name the user can
            ' rename, not its description. The first exact match wins. A renamed adapter reports
            ' "Not connected".
            Dim nic = interfaces.FirstOrDefault(Function(net) net.Name = "TalreTor VPN Edge")
            ' The only status that takes the "no VPN" branches: the edge gateway address in label
            ' B, the adapter icon and adapter list in node E and label E, and the shortened
            ' animation.
            If nic Is Nothing Then Return "Not connected"
            ' The adapter exists but is not up. The page treats this like any non-"Not connected"
            ' value and shows this text in label E and the details card.
            If nic.OperationalStatus <> System.Net.NetworkInformation.OperationalStatus.Up Then Return "Disconnected"
            ' GetIPProperties is called only after the adapter is known to be up. An exception
            ' from this call, or from reading the addresses below, still ends in the shared Catch
            ' and becomes an "Error: " text rather than "No IP Assigned".
            Dim props = nic.GetIPProperties()
            ' Takes the first IPv4 unicast address. An adapter that carries only IPv6 addresses
            ' falls through to "No IP Assigned".
            Dim addr = props.UnicastAddresses.FirstOrDefault(Function(ip) ip.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork)
            If addr IsNot Nothing Then Return addr.Address.ToString()
            ' TryParse fails on this text and it is not "Not connected". The status card therefore
            ' shows "No IP Assigned" word for word. Label E and the details card show the same
            ' text, and the page otherwise follows the connected layout: public address in label
            ' B, network-card icon and full animation. "Disconnected" and any "Error: " text
            ' behave in the same way.
            Return "No IP Assigned"
        Catch ex As Exception
            ' The exception message is shown to the user wherever the address would appear.
            Return "Error: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Finds the local address the system would use for outbound IPv4 traffic. Connecting a UDP
    ''' socket sends no packet. It only resolves the host and binds the socket to the local address
    ''' chosen by routing.
    ''' </summary>
    Private Function GetLocalIPAddress() As String
        ' The socket is created and disposed on every call. The Using block releases it on both
        ' the success path and the exception path. Because this runs first in Generate, a slow
        ' name lookup inside Connect delays every later helper. Its address appears only in the
        ' "Local IP address" field of the details card, with no encoding.
        Try
            ' The socket is IPv4 only, so the result is always an IPv4 address or a status text. A
            ' machine with IPv6-only connectivity ends up in the Catch.
            Using socket As New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Dgram, System.Net.Sockets.ProtocolType.Udp)
                ' Host name resolution happens inside Connect. A DNS failure or the lack of any
                ' route throws and gives "Unknown".
                socket.Connect("probe.netcheck.example", 65530)
                ' LocalEndPoint is set by the Connect above. The cast guards against it not being
                ' an IPEndPoint.
                Dim endPoint As System.Net.IPEndPoint = TryCast(socket.LocalEndPoint, System.Net.IPEndPoint)
                ' The address is whichever local IPv4 address the routing table picks for the
                ' probe host. When a VPN route covers that host, this can be the VPN adapter's
                ' address rather than the physical adapter's. It can also differ from the first
                ' entry listed by GetAllAdapterIPs, because that list follows interface order
                ' rather than routing.
                If endPoint IsNot Nothing Then Return endPoint.Address.ToString()
            End Using
            ' Reached only when the local endpoint is not an IPEndPoint. A missing network
            ' normally throws earlier and returns "Unknown".
            Return "No Network"
        Catch
            ' Every exception type lands here, including a failed name lookup inside Connect and a
            ' missing route. "Unknown" is the same text that GetEdgeDomainIp and GetAllAdapterIPs
            ' return on failure. The details card cannot show which of these causes produced it,
            ' and it is distinct from "No Network" above.
            Return "Unknown"
        End Try
    End Function
End Module
End Namespace
