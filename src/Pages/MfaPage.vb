' Returns a fixed HTML fragment describing four multi-factor authentication options:
' identity-provider sign-in, FIDO2 security keys, TOTP codes and client-certificate mutual TLS.
' Each option is reported as inactive. The text holds no placeholders and no script, so the page
' looks the same on every call, and nothing in it reads or changes any setting.
Namespace Pages
''' <summary>
''' A module with a single function and no fields. Nothing is computed or cached, so each call
''' simply hands back the same constant literal.
''' </summary>
Public Module MfaPage

    ''' <summary>
    ''' Unlike the map page, this text does not go through String.Format, so braces could be written
    ''' singly here without error. Doubled quote characters are still needed, because the whole
    ''' fragment is one Visual Basic string literal in which two quotes stand for one.
    ''' </summary>
    Public Function Generate() As String
        ' The rows use the settings-row, settings-label and settings-value classes, but no style
        ' for them is defined in this fragment. Only the last row adds no-border, so whatever
        ' styling that class receives affects the bottom row alone. Line breaks inside the
        ' literal, including those inside the SVG path data and points lists, become part of the
        ' returned text. SVG syntax treats them as whitespace, so the icon still draws correctly.
        Return "
        <h1>
            <svg class=""page-icon"" width=""32"" height=""32"" version=""1.1"" id=""Layer_1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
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
            Multi-factor authentication
        </h1>

        <div class=""settings-group"">
            <h2>Secure connection parameters</h2>
            <div class=""card"">
                
                <p style=""margin-top:0; margin-bottom:20px; line-height: 1.5;"">
                    A VPN Edge can handle several types of higher-level authentication methods to ensure maximum security for your private network. This allows compliance with your organization’s specific IT security requirements, and integration with external systems may be necessary to enable these authentication methods.
                </p>

                <div class=""settings-row"">
                    <div class=""settings-label"">
                        <div class=""settings-label-title"">Identity Provider-based authentication</div>
                        <div class=""settings-label-subtitle"">Supports authentication via external Identity Providers, including OAuth, Microsoft Entra ID, and other supported providers</div>
                    </div>
                    <div class=""settings-value"">
                        <div>Currently inactive, feature not included in subscription</div>
                    </div>
                </div>

                <div class=""settings-row"">
                    <div class=""settings-label"">
                        <div class=""settings-label-title"">FIDO2 Security key usage</div>
                        <div class=""settings-label-subtitle"">Supports authentication using hardware or biometric methods, including YubiKey, Windows Hello, and other biometric options</div>
                    </div>
                    <div class=""settings-value"">
                        <div>Currently inactive, feature not included in subscription</div>
                    </div>
                </div>

                <div class=""settings-row"">
                    <div class=""settings-label"">
                        <div class=""settings-label-title"">Time-Based One-Time Password (TOTP)</div>
                        <div class=""settings-label-subtitle"">Supports authentication using an Authenticator App that generates one-time codes</div>
                    </div>
                    <div class=""settings-value"">
                        <div>Currently inactive, feature not included in subscription</div>
                    </div>
                </div>

                <div class=""settings-row no-border"">
                    <div class=""settings-label"">
                        <div class=""settings-label-title"">Client certificate-based mutual TLS</div>
                        <div class=""settings-label-subtitle"">Supports secure communication channels using mTLS, TLS, or SSL protocols</div>
                    </div>
                    <div class=""settings-value"">
                        <div>Currently inactive, feature not included in subscription</div>
                    </div>
                </div>

            </div>
        </div>
        "
    End Function

End Module
End Namespace
