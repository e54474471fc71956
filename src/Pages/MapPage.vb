' Builds the map page as an HTML fragment whose embedded script places pins on a Leaflet map once
' it runs in the browser. There are up to three kinds of pin: the server's address, the client's
' public address, and the device position from the browser's geolocation. Address pins go through
' a lookup helper that reads a localStorage cache before asking ipapi.co. Every pin then passes
' through one helper that merges pins sharing a coordinate into a single clustered marker. Lookups
' finish in any order, so the map is refitted after each pin rather than once at the end.
Namespace Pages
''' <summary>
''' Holds no state of its own, and each call to Generate returns the same text. All live state
''' exists only in the browser. The map, the cluster group and the coordinate-keyed marker map are
''' globals of the emitted script. Cached lookups persist in localStorage across page loads, under
''' keys made of geo_data_ followed by the address. Because the script relies on the fixed element
''' id chart_map_open and fixed global names, two copies of this fragment on one page would share
''' that element and those names.
''' </summary>
Public Module MapPage

    ''' <summary>
    ''' The whole page is one String.Format template, so every literal brace in the CSS rules,
    ''' JavaScript blocks and template literals is written doubled. A single unpaired brace added
    ''' here makes String.Format throw FormatException at run time; {0} and {1} are the only real
    ''' placeholders. Tile URL parts such as {{z}} come out as {z}, which Leaflet fills per tile,
    ''' and ${{title}} becomes the JavaScript interpolation ${title}. The style block turns tiles
    ''' and ordinary markers grey but exempts the connection-pin-marker icons, so the pins keep
    ''' their accent colour.
    ''' </summary>
    Public Function Generate() As String
        ' This value is placed into the script as serverIp between double quotes, without
        ' escaping, so it must not contain a double quote or backslash. The script draws the
        ' server pin only when this value is neither Unknown nor 127.0.0.1. With the address
        ' assigned here that test fails, so no lookup is made, and only the client address pin and
        ' the device position pin can appear. When a lookup does run but fails, the helper passes
        ' an empty object; the coordinates are then undefined, and the marker helper returns
        ' without drawing.
        Dim serverIp As String = "127.0.0.1"
        ' This value is placed into the script as serverHost, also between double quotes and
        ' without escaping. It is used only to build the server pin's popup title, for example
        ' Localhost ISP information. Since that pin is skipped for the address above, this name
        ' does not reach the map with the current values. The client pins use fixed titles
        ' instead: This PC ISP information for the address lookup, and This PC location
        ' information for the device position. That position pin is titled This PC GPS coordinates
        ' instead when the ipify request fails.
        Dim serverHost As String = "Localhost"
        ' Inside the script, pins are merged by location. The marker helper rounds latitude and
        ' longitude to five decimals, so 47.56361 and 19.09472 give the key 47.56361,19.09472. A
        ' later pin with the same key appends its popup table to that marker instead of adding a
        ' new one. The icon then shows the number of stored popups: 2 to 9 at 12px, 10 to 99 at
        ' 11px, and 99+ at 9.5px for 100 or more, while a lone pin gets a small dot. After each
        ' pin the map refits to all markers with 80px padding, never zooming past level 13.
        Return String.Format("
        <link rel=""stylesheet"" href=""https://unpkg.com/leaflet@1.7.1/dist/leaflet.css"" integrity=""sha512-xodZBNTC5n17Xt2atTPuE1HxjVMSvLVW9ocqUKLsCC5CXdbqCmblAshOMAS6/keqq/sMZMZ19scR4PsZChSR7A=="" crossorigin="""" />
        <script src=""https://unpkg.com/leaflet@1.7.1/dist/leaflet.js"" integrity=""sha512-XQoYMqMTK8LvdxXYG3nZ448hOEQiglfqkJs1NOQV44cWnUrBc8PkAOcXy20w0vlaXaVUearIOBhiXZ5V3ynxwA=="" crossorigin=""""></script>
        <script src=""https://code.jquery.com/jquery-3.6.0.min.js""></script>
        
        <link rel=""stylesheet"" href=""https://unpkg.com/leaflet.markercluster@1.5.3/dist/MarkerCluster.css"">
        <script src=""https://unpkg.com/leaflet.markercluster@1.5.3/dist/leaflet.markercluster-src.js""></script>
        <link rel=""stylesheet"" href=""https://unpkg.com/leaflet.markercluster@1.5.3/dist/MarkerCluster.Default.css"">

        <style>
            .leaflet-popup-content {{ font-family: 'Segoe UI Variable', 'Segoe UI', system-ui, sans-serif; font-weight: 100; min-width: 220px; }}
            .CookieDeclarationTableCell {{ padding: 2px 5px; font-size: 12px; vertical-align: middle; }}
            .marker-label {{ font-weight: 500; margin-bottom: 5px; display: block; border-bottom: 1px solid #ccc; padding-bottom: 2px; color: #000 }}
            .status-warning {{ color: #d9534f; font-size: 11px; margin-top: 5px; display: block; }}
            .leaflet-touch .leaflet-control-attribution, .leaflet-touch .leaflet-control-layers, .leaflet-touch .leaflet-bar {{ display: none; }}
            .leaflet-tile, .leaflet-marker-icon:not(.connection-pin-marker), .leaflet-marker-shadow {{ filter: grayscale(100%); }}
            .connection-pin-marker {{ background: transparent; border: 0; filter: none !important; }}
            .connection-pin-marker svg {{ display: block; filter: drop-shadow(0 2px 4px rgba(0,0,0,.35)); }}
        </style>

        <h1>
            <svg class=""page-icon"" width=""32"" height=""32"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><circle cx=""15"" cy=""15"" r=""2.5""/><path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-miterlimit:10;"" d=""M23.5,14.878c0-4.627-3.806-8.378-8.5-8.378s-8.5,3.751-8.5,8.378c0,2.076,0.771,3.973,2.04,5.436c0,0,4.034,4.521,5.328,5.737c0.636,0.598,1.629,0.598,2.265,0c1.507-1.417,5.328-5.737,5.328-5.737C22.729,18.851,23.5,16.955,23.5,14.878z""/><circle cx=""34"" cy=""31"" r=""2.5""/><path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-miterlimit:10;"" d=""M42.5,30.878c0-4.627-3.806-8.378-8.5-8.378s-8.5,3.751-8.5,8.378c0,2.076,0.771,3.973,2.04,5.436c0,0,4.034,4.521,5.328,5.737c0.636,0.598,1.629,0.598,2.265,0c1.507-1.417,5.328-5.737,5.328-5.737C41.729,34.851,42.5,32.955,42.5,30.878z""/></svg>
            Geographical location
        </h1>

        <div class=""settings-group"">
            <div class=""card"">
                <div id=""chart_map_open"" style=""height: 500px; width: 100%; border-radius: var(--radius);"">
                    <div style=""height: 500px; width: 100%; text-align: center; font-size: 12px; display: flex; justify-content: center; align-items: center;"">Loading Map Data...</div>
                </div>
                
                <div style=""margin-top:10px; font-size:12px; color: var(--text-secondary);"">
                    Live geolocation data relies on publicly available geolocation databases. Note that these may not represent precise locations &ndash; actual positions may differ, and the data might reflect only data centers or ISP exit points.
                </div>
            </div>

        </div>

        <script>
            // --- Initialize Map ---
            var map = L.map('chart_map_open').setView([47.5636, 19.0947], 3);
            L.tileLayer('https://{{s}}.tile.openstreetmap.org/{{z}}/{{x}}/{{y}}.png', {{
                attribution: '&copy; OpenStreetMap'
            }}).addTo(map);

            var markers = L.markerClusterGroup();
            var locationMarkers = new Map();

            // --- Helper: Add Marker to Map ---
            function createLocationMarkerIcon(count) {{
                var displayCount = count > 99 ? '99+' : String(count);
                var innerContent = count > 1
                    ? '<circle cx=""15"" cy=""14"" r=""9.5"" fill=""#fff""/>' +
                      '<text x=""15"" y=""14"" text-anchor=""middle"" dominant-baseline=""central"" fill=""#000"" font-size=""' + (displayCount.length > 2 ? '9.5' : displayCount.length === 2 ? '11' : '12') + 'px"">' + displayCount + '</text>'
                    : '<circle cx=""15"" cy=""14"" r=""4.5"" fill=""#fff""/>';

                return L.divIcon({{
                    className: 'connection-pin-marker',
                    html: '<svg xmlns=""http://www.w3.org/2000/svg"" width=""30"" height=""42"" viewBox=""0 0 30 42"">' +
                        '<path d=""M 15 41 C 15 41 2 26 2 14 C 2 6.82 7.82 1 15 1 C 22.18 1 28 6.82 28 14 C 28 26 15 41 15 41 Z"" fill=""var(--accent)"" stroke=""#fff"" stroke-width=""1.5"" stroke-linejoin=""round""/>' +
                        innerContent +
                        '</svg>',
                    iconSize: [30, 42],
                    iconAnchor: [15, 42],
                    popupAnchor: [0, -40]
                }});
            }}

            function addMarkerWithPopup(lat, lng, title, dataHtml, isError = false) {{
                try {{
                    if (!lat || !lng) return;
                    
                    var errorMsg = isError ? '<span class=""status-warning"">Location estimated (Low Accuracy)</span>' : '';
                    var popupContent = `<span class=""marker-label"">${{title}}</span><table>${{dataHtml}}</table>${{errorMsg}}`;
                    var locationKey = lat.toFixed(5) + ',' + lng.toFixed(5);
                    var marker = locationMarkers.get(locationKey);

                    if (marker) {{
                        marker._popupParts.push(popupContent);
                        marker.setIcon(createLocationMarkerIcon(marker._popupParts.length));
                        marker.bindPopup(marker._popupParts.join(''));
                    }} else {{
                        marker = L.marker([lat, lng], {{ icon: createLocationMarkerIcon(1) }});
                        marker._popupParts = [popupContent];
                        marker.bindPopup(popupContent);
                        locationMarkers.set(locationKey, marker);
                        markers.addLayer(marker);
                    }}

                    map.addLayer(markers);
                    
                    if (markers.getLayers().length > 0) {{
                        map.fitBounds(markers.getBounds(), {{ padding: [80, 80], maxZoom: 13 }});
                    }}
                }} catch (e) {{
                    console.error(""Error adding marker:"", e);
                }}
            }}

            // --- Helper: Build HTML Table ---
            function buildTableHtml(data) {{
                var countryCode = data.country ? data.country.toLowerCase() : 'unknown';
                return `
                    <tr><td class=""CookieDeclarationTableCell"">IP address:</td><td>${{data.ip || 'Unknown'}}</td></tr>
                    <tr><td class=""CookieDeclarationTableCell"">Country:</td><td><img style=""width: 20px;"" src=""https://flagcdn.com/${{countryCode}}.svg"" onerror=""this.style.display='none'""> ${{data.country_name || '-'}}</td></tr>
                    <tr><td class=""CookieDeclarationTableCell"">City:</td><td>${{data.city || '-'}}</td></tr>
                    <tr><td class=""CookieDeclarationTableCell"">ISP:</td><td>${{data.org || '-'}}</td></tr>
                `;
            }}

            // --- Helper: Get Geo Data (Cache First, then API) ---
            function getGeoData(ip, callback) {{
                var cacheKey = ""geo_data_"" + ip;
                var cached = localStorage.getItem(cacheKey);

                if (cached) {{
                    callback(JSON.parse(cached));
                }} else {{
                    $.getJSON('https://ipapi.co/' + ip + '/json/', function(data) {{
                        localStorage.setItem(cacheKey, JSON.stringify(data));
                        callback(data);
                    }}).fail(function() {{
                        console.warn(""API Lookup failed for IP: "" + ip);
                        // Without coordinates only the device position pin can still be drawn.
                        callback({{}});
                    }});
                }}
            }}

            // --- 1. PIN: SERVER ADDRESS ---
            var serverIp = ""{0}"";
            var serverHost = ""{1}"";

            if (serverIp !== ""Unknown"" && serverIp !== ""127.0.0.1"") {{
                getGeoData(serverIp, function(data) {{
                    addMarkerWithPopup(data.latitude, data.longitude, `${{serverHost}} ISP information`, buildTableHtml(data));
                }});
            }}

            // --- 2. PIN: CLIENT PUBLIC IP ---
            $.getJSON('https://api.ipify.org?format=json', function(ipData) {{
                var clientIp = ipData.ip;
                if(clientIp) {{
                    getGeoData(clientIp, function(geoData) {{
                        if(geoData.latitude && geoData.longitude) {{
                            addMarkerWithPopup(geoData.latitude, geoData.longitude, ""This PC ISP information"", buildTableHtml(geoData));
                        }}
                    }});
                }}
            }});

            // --- 3. PIN: NAVIGATOR (GPS) ---
            if (navigator.geolocation) {{
                navigator.geolocation.getCurrentPosition(
                    function(position) {{
                        var lat = position.coords.latitude;
                        var lng = position.coords.longitude;
                        var acc = position.coords.accuracy;

                        $.getJSON('https://api.ipify.org?format=json', function(ipData) {{
                             var clientIp = ipData.ip;
                             if(clientIp) {{
                                 getGeoData(clientIp, function(netData) {{
                                    var gpsHtml = `
                                        <tr><td class=""CookieDeclarationTableCell"">IP address:</td><td>${{netData.ip || 'Unknown'}}</td></tr>
                                        <tr><td class=""CookieDeclarationTableCell"">ISP:</td><td>${{netData.org || '-'}}</td></tr>
                                        <tr><td class=""CookieDeclarationTableCell"">Accuracy:</td><td>~${{Math.round(acc)}} m</td></tr>
                                    `;
                                    addMarkerWithPopup(lat, lng, ""This PC location information"", gpsHtml);
                                 }});
                             }}
                        }}).fail(function() {{
                            var fallbackHtml = `
                                <tr><td class=""CookieDeclarationTableCell"">Accuracy:</td><td>~${{Math.round(acc)}} m</td></tr>
                                <tr><td colspan=""2"" class=""status-warning"">Network info unavailable</td></tr>
                            `;
                            addMarkerWithPopup(lat, lng, ""This PC GPS coordinates"", fallbackHtml);
                        }});
                    }},
                    function(error) {{
                        console.warn(""GPS access denied: "" + error.message);
                    }},
                    {{ enableHighAccuracy: true, timeout: 5000, maximumAge: 0 }}
                );
            }}
        </script>
        ", serverIp, serverHost)
    End Function

End Module
End Namespace
