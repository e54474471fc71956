' Builds the app's single HTML document as one string. The document has a head with metadata and a
' favicon, two floating buttons, a side navigation of fragment links, and a main area with one
' section per page. Section bodies, styles and scripts come from other page modules, and their
' results are spliced into one interpolated string, so each call rebuilds every section from
' scratch. The logo constant is embedded both as the favicon and as the brand image, so the page
' needs no separate request for it.
Namespace Pages
''' <summary>
''' Stateless module: its only data is a compile-time constant, so GenerateFullPage can be called at
''' any time and returns fresh markup built from whatever the page modules report at that moment.
''' </summary>
Public Module HtmlPageGenerator
    ''' <summary>
    ''' Data URI holding the logo image inline, used in two places: the head's icon link and the
    ''' brand image in the side panel. Because it is a Const, it can be interpolated directly, and
    ''' changing it updates both places at once.
    ''' </summary>
    Public Const LogoBase64 As String = "data:image/svg+xml;base64,PD94bWwgdmVyc2lvbj0iMS4wIiBlbmNvZGluZz0idXRmLTgiPz4KPCEtLSBHZW5lcmF0b3I6IEFkb2JlIElsbHVzdHJhdG9yIDI0LjMuMCwgU1ZHIEV4cG9ydCBQbHVnLUluIC4gU1ZHIFZlcnNpb246IDYuMDAgQnVpbGQgMCkgIC0tPgo8c3ZnIHZlcnNpb249IjEuMSIgeG1sbnM9Imh0dHA6Ly93d3cudzMub3JnLzIwMDAvc3ZnIiB4bWxuczp4bGluaz0iaHR0cDovL3d3dy53My5vcmcvMTk5OS94bGluayIgeD0iMHB4IiB5PSIwcHgiCgkgdmlld0JveD0iMCAwIDI0MS41IDE2MS40IiBzdHlsZT0iZW5hYmxlLWJhY2tncm91bmQ6bmV3IDAgMCAyNDEuNSAxNjEuNDsiIHhtbDpzcGFjZT0icHJlc2VydmUiPgo8c3R5bGUgdHlwZT0idGV4dC9jc3MiPgoJLnN0MHtkaXNwbGF5Om5vbmU7fQoJLnN0MXtkaXNwbGF5OmlubGluZTt9Cgkuc3Qye2Rpc3BsYXk6aW5saW5lO2ZpbGw6bm9uZTtzdHJva2U6I0VGNDEzNjtzdHJva2Utd2lkdGg6MC4yNTtzdHJva2UtbWl0ZXJsaW1pdDoxMDt9Cjwvc3R5bGU+CjxnIGlkPSJMYXllcl8xIiBjbGFzcz0ic3QwIj4KCTxwYXRoICBzdHlsZT0iZmlsbDojZjAwMGIwOyIgY2xhc3M9InN0MSIgZD0iTTMyLjksMC45Yy0xMS40LDIuMy0yMi41LDEwLjUtMjgsMjAuN2MtMTIuMiwyMi45LTAuNyw1MCwyNC43LDU4LjFjNC40LDEuNCwxNi44LDEuNCwyMS4xLDAKCQljMTMuOS00LjQsMjUuNy0xNi4xLDI4LjUtMjguMmMwLjQtMS41LDEuMi0yLjgsMS44LTIuOGMwLjYsMCw0LjUsMy40LDguNiw3LjVjNC4xLDQuMSw3LjksNy41LDguNSw3LjVjMS42LDAsMTAuNS05LjMsMTAuNS0xMQoJCWMwLTAuOC05LjgtMTEuMi0yMS44LTIzLjFDNjMuMyw2LjQsNTguOSwzLjIsNDcuMiwxQzQwLjYtMC4zLDM4LjktMC4zLDMyLjksMC45TDMyLjksMC45eiBNNTAuNywxOS43YzEzLjYsNi43LDE3LjYsMjIuOSw4LjYsMzQuOQoJCWMtNCw1LjItNy44LDcuOC0xNC4zLDkuNGMtNC42LDEuMi01LjksMS4xLTEwLjktMC40Yy0yMS41LTYuOC0yMy42LTM0LjYtMy4yLTQ0LjRDMzcsMTYuMSw0My45LDE2LjMsNTAuNywxOS43TDUwLjcsMTkuN3oiLz4KCTxwYXRoIHN0eWxlPSJmaWxsOiNmMDAwYjA7IiBjbGFzcz0ic3QxIiBkPSJNMTkyLjcsMS4zQzE4MC41LDQsMTc5LjEsNS4yLDEzMiw1Mi4yYy00MS4xLDQxLjEtNDQuNCw0NC43LTQ3LjUsNTEuMmMtMi44LDUuOC0zLjQsOC40LTMuNywxNS40CgkJYy0wLjYsMTMsMi44LDIyLDExLjQsMzAuN2MyMS45LDIyLjEsNTksMTIuMSw2Ny41LTE4LjJjMC42LTIuMiwxLTcuOSwwLjgtMTIuNWMtMC40LTEwLjMtNC0xOC41LTExLjYtMjYuOWwtNS01LjVsLTUuNSw1CgkJYy0zLDIuOC01LjYsNS42LTUuNiw2LjNjLTAuMSwwLjcsMS45LDMuNSw0LjQsNi4zYzkuOSwxMSwxMCwyMy42LDAuMSwzMy40Yy0xMC4yLDEwLjEtMjIuOSwxMC4xLTMzLDBjLTcuNi03LjYtOS40LTE1LjktNS41LTI1LjIKCQljMS43LTMuOSwxMC4xLTEzLDQ0LjgtNDcuN2M0Ni00Ni4yLDQ3LjgtNDcuNiw1Ny44LTQ3LjZjOC41LDAsMTcuOCw2LjMsMjEuNSwxNC41YzUuNiwxMi40LTEuOCwyNy45LTE1LjQsMzIuMQoJCWMtNSwxLjYtNi4zLDEuNi0xMSwwLjVjLTUuNy0xLjQtOS40LTMuNi0xNC42LTguOGwtMy40LTMuNGwtNS45LDUuOGwtNS45LDUuOGw1LDVjOC4yLDguMywxOC4xLDEyLjUsMjkuNSwxMi41CgkJYzExLjQsMCwyMC4xLTMuNSwyOC4yLTExLjZjMjMuMy0yMywxMC45LTYyLjItMjEuNi02OC40QzIwMS4yLTAuMywxOTkuNy0wLjMsMTkyLjcsMS4zTDE5Mi43LDEuM3oiLz4KCTxsaW5lIGNsYXNzPSJzdDIiIHgxPSIxNjcuOSIgeTE9Ii0xMi41IiB4Mj0iNTUuOCIgeTI9Ijk5LjYiLz4KCTxwb2x5Z29uIGNsYXNzPSJzdDEiIHBvaW50cz0iMTIwLDM0LjMgMTU0LjgsLTAuNyAxMzMuNSwtMC43IDEyMCwxMS4zIDEwNi42LC0wLjcgODUuNSwtMC43IAkiLz4KPC9nPgo8ZyBpZD0iTGF5ZXJfMiI+Cgk8cGF0aCBzdHlsZT0iZmlsbDojZjAwMGIwOyIgIGQ9Ik0xMDguNiw1MS40bC0zOS0zOUM2Mi4zLDQuOCw1MiwwLDQwLjUsMEMxOC4yLDAsMCwxOC4yLDAsNDAuNXMxOC4yLDQwLjUsNDAuNSw0MC41YzIwLjEsMCwzNi44LTE0LjYsNDAtMzMuOGwxNi4xLDE2LjEKCQlMMTA4LjYsNTEuNHogTTY0LjEsNDAuNWMwLDEzLTEwLjYsMjMuNS0yMy41LDIzLjVTMTcsNTMuNSwxNyw0MC41UzI3LjYsMTcsNDAuNSwxN2M2LjMsMCwxMi4xLDIuNSwxNi4zLDYuNmwwLDBsMS4xLDEuMQoJCUM2MS43LDI4LjgsNjQuMSwzNC40LDY0LjEsNDAuNXoiLz4KCTxwYXRoIHN0eWxlPSJmaWxsOiNmMDAwYjA7IiBkPSJNMjI5LjcsMTEuOWMtMTUuOC0xNS44LTQxLjUtMTUuOC01Ny4zLDBDMTY3LDE3LjIsOTMsOTEuMyw5Mi4xLDkyLjJsMCwwYy0xNS44LDE1LjgtMTUuOCw0MS41LDAsNTcuMwoJCWM3LjcsNy43LDE3LjgsMTEuOSwyOC43LDExLjlzMjEtNC4yLDI4LjctMTEuOWMxNS44LTE1LjgsMTUuOC00MS41LDAtNTcuM2MtMS4yLTEuMi0yLjgtMi44LTQuNi00LjZsLTEyLDEyCgkJYzEuOCwxLjgsMy40LDMuMyw0LjYsNC42YzkuMiw5LjIsOS4yLDI0LjEsMCwzMy4zYy00LjQsNC40LTEwLjQsNi45LTE2LjYsNi45cy0xMi4yLTIuNC0xNi42LTYuOWMtOS4xLTkuMS05LjItMjMuOC0wLjMtMzMKCQlsODAuOC04MC45bDAsMGM5LjItOC44LDIzLjktOC43LDMyLjksMC4zYzkuMiw5LjIsOS4yLDI0LjEsMCwzMy4zYy00LjQsNC40LTEwLjQsNi45LTE2LjYsNi45Yy02LjMsMC0xMi4yLTIuNC0xNi42LTYuOWwwLDAKCQljLTEuMy0xLjMtMi44LTIuOC00LjYtNC41bC0xMiwxMmMxLjcsMS43LDMuMywzLjIsNC42LDQuNWM3LjcsNy43LDE3LjgsMTEuOSwyOC43LDExLjljMTAuOCwwLDIxLTQuMiwyOC43LTExLjkKCQlDMjQ1LjUsNTMuNCwyNDUuNSwyNy43LDIyOS43LDExLjl6Ii8+CjwvZz4KPGcgaWQ9IkxheWVyXzMiPgoJPHBvbHlnb24gIHN0eWxlPSJmaWxsOiNmMDAwYjA7IiBwb2ludHM9IjE1NS4zLDAgMTMxLjMsMCAxMjAuMiwxMS4xIDEwOS4xLDAgODUuMSwwIDEyMC4yLDM1LjEgCSIvPgo8L2c+Cjwvc3ZnPg=="

    ''' <summary>
    ''' Returns the complete page text in one piece. Each nav link's href fragment (for example
    ''' "#map") matches the id of a section in main, so adding a page means adding both a nav anchor
    ''' and a section with the same id. Only the "This PC" anchor carries the active class in the
    ''' markup.
    ''' </summary>
    Public Function GenerateFullPage() As String
        ' VB interpolation evaluates the holes from left to right, so PageLayout.GetStyles runs
        ' first, then each page's Generate in section order, with SslPage receiving
        ' Form1.connectiontype, and PageLayout.GetScripts runs last. Every literal quote is
        ' doubled ("") to survive the VB string. Braces meant for JavaScript, as in the service
        ' worker check, must be written as {{ }}, because a single brace would open an
        ' interpolation hole and break compilation. GetScripts sits after main, so its scripts run
        ' once all sections and nav links above them have been parsed into the document.
        Return $"<!DOCTYPE html>
<html lang=""en"">
<head>
    <meta charset=""utf-8"">
    <meta name=""google"" content=""notranslate"" />
    <title>VPN Edge</title>
    <meta name=""viewport"" content=""width=device-width, initial-scale=1.0, maximum-scale=1.0, user-scalable=no"">
    <meta name=""theme-color"" content=""#f000b0"">
    <link rel=""manifest"" href=""/manifest.json"">
    <link rel=""icon"" type=""image/svg+xml"" href=""{LogoBase64}"" />
    {PageLayout.GetStyles()} 
</head>
<body>
    <button id=""refresh-btn"" class=""fab btn-refresh"" title=""Reload Page"" onclick=""window.location.reload()"">
        <svg width=""20"" height=""20"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
	    viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
        <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-miterlimit:10;"" d=""M37.477,14.5
	        c-2.987-4.23-7.904-7-13.477-7C14.887,7.5,7.5,14.887,7.5,24v2""/>
        <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-miterlimit:10;"" d=""M10.523,33.5
	        c2.987,4.23,7.904,7,13.477,7c9.113,0,16.5-7.387,16.5-16.5v-2""/>
        <polyline style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""
	        36,26 40.5,21.5 45,26 ""/>
        <polyline style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""
	        3,22 7.5,26.5 12,22 ""/>
        </svg>
    </button>

    <button id=""back-to-top"" class=""fab btn-back-top"" title=""Back to Top"">
        <svg width=""24"" height=""24"" fill=""#fff"" stroke=""currentColor"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
        viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
        <g>
        <line style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""23.5"" y1=""40.5"" x2=""23.5"" y2=""7.5""/>
        <polyline style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""37.5,21.5 23.5,7.5 9.5,21.5""/>
        </g>
        </svg>
    </button>

    <aside>
        <div class=""brand"" onclick=""window.location.href='/'"" style=""cursor: pointer;"">
            <img style=""height: 32px;"" alt=""VPN Edge"" src=""{LogoBase64}"" />
            VPN Edge
        </div>
        <nav>
            <a href=""#mycomputer"" class=""nav-btn active"">
            <svg version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
            viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
            <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" d=""
                M39.5,33.5h-31c-1.657,0-3-1.343-3-3v-21c0-1.657,1.343-3,3-3h31c1.657,0,3,1.343,3,3v21C42.5,32.157,41.157,33.5,39.5,33.5z""/>
            <line style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""13.5"" y1=""41.5"" x2=""34.5"" y2=""41.5""/>
            <line style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""29.5"" y1=""33.5"" x2=""29.5"" y2=""41.5""/>
            <line style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" x1=""18.5"" y1=""33.5"" x2=""18.5"" y2=""41.5""/>
            </svg>
            This PC</a>


            <a href=""#settings"" class=""nav-btn"">
            <svg version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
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
            Settings</a>
            <a href=""#map"" class=""nav-btn"">
            <svg version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><circle cx=""15"" cy=""15"" r=""2.5""/><path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-miterlimit:10;"" d=""M23.5,14.878c0-4.627-3.806-8.378-8.5-8.378s-8.5,3.751-8.5,8.378c0,2.076,0.771,3.973,2.04,5.436c0,0,4.034,4.521,5.328,5.737c0.636,0.598,1.629,0.598,2.265,0c1.507-1.417,5.328-5.737,5.328-5.737C22.729,18.851,23.5,16.955,23.5,14.878z""/><circle cx=""34"" cy=""31"" r=""2.5""/><path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-miterlimit:10;"" d=""M42.5,30.878c0-4.627-3.806-8.378-8.5-8.378s-8.5,3.751-8.5,8.378c0,2.076,0.771,3.973,2.04,5.436c0,0,4.034,4.521,5.328,5.737c0.636,0.598,1.629,0.598,2.265,0c1.507-1.417,5.328-5.737,5.328-5.737C41.729,34.851,42.5,32.955,42.5,30.878z""/></svg>
            Geographical location</a>


            <a href=""#ssl"" class=""nav-btn"">
            <svg version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
                viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
            <g id=""weight"">
            </g>
            <g id=""Layer_43"">
            </g>
            <g id=""tls"">
                <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" d=""
                    M24,45.5c14.848-6.254,17.5-16.487,17.5-22.741c0-6.112,0-12.259,0-12.259c-9.711,0-17.5-7-17.5-7s-7.789,7-17.5,7
                    c0,0,0,6.148,0,12.259C6.5,29.013,9.152,39.246,24,45.5z""/>
                <path d=""M25.777,27.919h-4.099c-0.566,0-1.025-0.459-1.025-1.025v-7.788c0-0.566,0.459-1.025,1.025-1.025
                    c0.566,0,1.025,0.459,1.025,1.025v6.764h3.074c0.566,0,1.025,0.459,1.025,1.025C26.802,27.46,26.343,27.919,25.777,27.919z""/>
                <path d=""M18.604,20.131h-5.329c-0.566,0-1.025-0.459-1.025-1.025c0-0.566,0.459-1.025,1.025-1.025h5.329
                    c0.566,0,1.025,0.459,1.025,1.025C19.628,19.672,19.17,20.131,18.604,20.131z""/>
                <path d=""M16.144,27.919c-0.566,0-1.025-0.459-1.025-1.025v-7.788c0-0.566,0.459-1.025,1.025-1.025c0.566,0,1.025,0.459,1.025,1.025
                    v7.788C17.169,27.46,16.71,27.919,16.144,27.919z""/>
                <path d=""M31.977,27.919h-1.455c-1.233,0-2.306-0.642-2.728-1.276c-0.314-0.471-0.187-1.107,0.284-1.421
                    c0.466-0.311,1.095-0.189,1.412,0.271c0.093,0.105,0.494,0.377,1.032,0.377h1.455c0.537,0,0.974-0.414,0.974-0.922
                    c0-0.508-0.436-0.922-0.974-0.922H30.85c-1.667,0-3.023-1.333-3.023-2.972c0-1.639,1.356-2.972,3.023-2.972h1.076
                    c1.648,0,2.425,1.168,2.508,1.301c0.3,0.48,0.155,1.112-0.326,1.412c-0.479,0.301-1.112,0.155-1.411-0.326
                    c-0.012-0.014-0.257-0.338-0.771-0.338H30.85c-0.537,0-0.974,0.414-0.974,0.922c0,0.508,0.436,0.922,0.974,0.922h1.127
                    c1.667,0,3.023,1.333,3.023,2.972C35,26.586,33.644,27.919,31.977,27.919z""/>
            </g>
            </svg>
            TLS/SSL</a>


            <a href=""#network"" class=""nav-btn"">
            <svg version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
                    viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
                    <polyline style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""
                            7.5,7.5 7.5,40.5 40.5,40.5 ""/>
                    <polyline style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""
                            13.5,27.5 18,20.5 22.5,26.5 28.5,16.5 33,22.5 40.5,10.5 ""/>
            </svg>
            Adapter activity</a>


            <a href=""#mfa"" class=""nav-btn"">
            <svg version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
            viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
            <circle cx=""16"" cy=""13"" r=""2""/>
            <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linejoin:round;stroke-miterlimit:10;"" d=""M24.5,15
            c0-4.694-3.806-8.5-8.5-8.5S7.5,10.306,7.5,15c0,3.04,1.601,5.699,4,7.202V37.5l4,4l5-5l-3-3l3-3l-3-3l3-3v-2.331
            C22.895,20.671,24.5,18.034,24.5,15z""/>
            <line style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-miterlimit:10;"" x1=""29.5"" y1=""24"" x2=""34.5"" y2=""24""/>
            <circle style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-miterlimit:10;"" cx=""37.5"" cy=""24"" r=""3""/>
            <polyline style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""
            29.5,31.5 32.5,31.5 35.379,34.379 ""/>
            <circle style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-miterlimit:10;"" cx=""37.5"" cy=""36.5"" r=""3""/>
            <polyline style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" points=""
            29.5,16.5 32.5,16.5 35.381,13.619 ""/>
            <circle style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-miterlimit:10;"" cx=""37.5"" cy=""11.5"" r=""3""/>
            </svg>
            Multi-factor authentication</a>


            <a href=""#privacy"" class=""nav-btn"">
            <svg version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
	        viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
            <g id=""security_user_male"">
                <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-linejoin:round;stroke-miterlimit:10;"" d=""
                    M24,45.5c14.848-6.254,17.5-16.487,17.5-22.741c0-6.112,0-12.259,0-12.259c-9.711,0-17.5-7-17.5-7s-7.789,7-17.5,7
                    c0,0,0,6.148,0,12.259C6.5,29.013,9.152,39.246,24,45.5z""/>
                <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linejoin:round;stroke-miterlimit:10;"" d=""M13.5,38.5v-4
                    c0-1.65,1.35-3,3-3h15c1.65,0,3,1.35,3,3v4""/>
                <circle style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linejoin:round;stroke-miterlimit:10;"" cx=""24"" cy=""21"" r=""5.5""/>
            </g>
            </svg>
            Privacy</a>


            <a href=""#about"" class=""nav-btn"">
            <svg version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px"" viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><circle style=""fill:none;stroke:currentColor;stroke-width:3;stroke-miterlimit:10;"" cx=""24"" cy=""24"" r=""18.5""/><circle style=""fill:currentColor;"" cx=""24"" cy=""16"" r=""2""/><line style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-miterlimit:10;"" x1=""24"" y1=""22.5"" x2=""24"" y2=""33.5""/></svg>
            About</a>


            <a href=""#sustainability"" class=""nav-btn"">
            <svg version=""1.1"" id=""layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
            viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
            <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-miterlimit:20;"" d=""M23,39c2.62,2.002,5,2,6.5,2
                    c6.79-0.268,12.135-5.943,11.997-16.189c-0.066-4.961-1.983-12.596-6.646-18.721c-0.757-0.994-2.052-1.411-3.25-1.059
                    c-4.78,1.406-17.093,5.667-22.376,13.536c-1.466,2.449-1.663,4.669-1.663,6.635c0,6.723,6.364,11.47,10.606,11.47 M28.761,17.66
                    C26.458,28.548,19.5,39,8.5,42.5""/>
            <g>
            </g>
            </svg>
            Sustainability</a>
        </nav>
    </aside>

    <main>
        <section id=""mycomputer"" class=""page-section"">
            {MyComputerPage.Generate()}
        </section>
        <section id=""settings"" class=""page-section"">
            {SettingsPage.Generate()}
        </section>
        <section id=""map"" class=""page-section"">
            {MapPage.Generate()}
        </section>
        <section id=""ssl"" class=""page-section"">
            {SslPage.Generate(Form1.connectiontype)}
        </section>
        <section id=""network"" class=""page-section"">
            {NetworkPage.Generate()}
        </section>
        <section id=""mfa"" class=""page-section"">
            {MfaPage.Generate()}
        </section>
        <section id=""privacy"" class=""page-section"">
            {PrivacyPage.Generate()}
        </section>
        <section id=""about"" class=""page-section"">
            {AboutPage.Generate()}
        </section>
        <section id=""sustainability"" class=""page-section"">
            {SustainabilityPage.Generate()}
        </section>


    </main>

    {PageLayout.GetScripts()}

    <script>
        if ('serviceWorker' in navigator) {{
            navigator.serviceWorker.register('/service-worker.js');
        }}
    </script>

</body>
</html>"
    End Function

End Module
End Namespace
