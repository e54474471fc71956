' Returns a fixed HTML fragment for a privacy page: a style block, a heading with an inline SVG
' icon, and one card of prose paragraphs and bullet lists. Nothing is computed or interpolated, so
' every call yields the same string. The fragment uses the same page-icon, settings-group and card
' class names as the adapter-activity fragment, so both pick up whatever rules those classes
' receive.
Namespace Pages
''' <summary>
''' As a Module, its Generate is called as PrivacyPage.Generate() with no instance, the same shape
''' as NetworkPage in this namespace.
''' </summary>
Public Module PrivacyPage
    ''' <summary>
    ''' The body is one multi-line string literal. Each doubled quote becomes a single quote mark in
    ''' the output, and the literal's line breaks and leading spaces stay in the returned text,
    ''' where the browser collapses them as whitespace. The prose block fixes its own font size,
    ''' line height and a #333 color inline, while the icon strokes use currentColor and follow the
    ''' inherited text color.
    ''' </summary>
    Public Function Generate() As String
        ' The style rules lay out the footer, link and badge containers as wrapping flex rows;
        ' below 850px wide, the footer and the link list switch to centered columns. Link
        ' underlines are an ::after bar that starts at width 0 and grows to 100% on hover over 0.3
        ' s. Colors come from the --border and --accent custom properties; under CSS rules, if
        ' these are not defined where the fragment is inserted, those declarations fall back to
        ' the inherited or initial value.
        Return "
        <style>
            /* Container for the bottom section */
            .about-footer {
                display: flex;
                justify-content: space-between;
                align-items: center;
                flex-wrap: wrap;
                gap: 20px;
                border-top: 1px solid var(--border);
                padding-top: 20px;
            }

            /* Container for the text links */
            .about-links {
                display: flex; 
                gap: 20px; 
                flex-wrap: wrap;
                align-items: center;
            }

            /* Container for the certification images */
            .about-badges {
                display: flex; 
                gap: 10px; 
                flex-wrap: wrap; 
                align-items: center;
                justify-content: flex-end;
                max-width: 100%;
            }

            /* Link Styling with Hover Animation */
            .about-link-item {
                color: var(--accent); 
                text-decoration: none; 
                font-weight: 500; 
                font-size: 12px;
                position: relative;
                display: inline-block;
                padding-bottom: 2px;
            }

            .about-link-item::after {
                content: '';
                position: absolute;
                width: 0;
                height: 2px;
                bottom: 0;
                left: 0;
                background-color: var(--accent);
                transition: width 0.3s ease-in-out;
            }

            .about-link-item:hover::after {
                width: 100%;
            }

            .badge-img {
                width: 68px; 
                vertical-align: bottom; 
                border-width: 0;
            }

            @media (max-width: 850px) {
                .about-footer {
                    flex-direction: column;
                    align-items: center;
                    text-align: center;
                }
                
                .about-links {
                    justify-content: center;
                    flex-direction: column;
                    gap: 10px;
                    align-items: center;
                    width: 100%;
                }

                .about-badges {
                    justify-content: center;
                }
            }
        </style>

        <h1>
            <svg class=""page-icon"" width=""32"" height=""32"" version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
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
            Privacy
        </h1>

        <div class=""settings-group"">
            <div class=""card"">
                
                <div style=""margin-bottom: 25px; line-height: 1.6; font-size: 14px; color: #333;"">

                    <p>
                        The VPN Edge™ service has been designed with privacy-by-design principles and strict data minimization at its core, providing a secure, encrypted gateway to the internet.
                    </p>

                    <p>
                        Connection and Protocol<br>
                        The service utilizes the IKEv2 (Internet Key Exchange v2) protocol, widely recognized for its industry-leading security, stability, and fast reconnection capabilities. Unlike browser-only solutions, this implementation operates at the system level, ensuring that all data originating from the device is encapsulated within a secure, high-performance tunnel.
                    </p>

                    <p>
                        DNS Privacy and Request encryption<br>
                        To prevent metadata surveillance and ""DNS leaking,"" the platform incorporates DNS Request Encryption.
                        <ul>
                            <li>Encrypted queries: All DNS lookups are routed through the secure tunnel and encrypted, ensuring that third parties—including Internet Service Providers (ISPs)—cannot monitor or log the specific domains and websites you visit.</li>
                            <li>Private resolution: By using our hardened, private DNS resolvers, we eliminate the risk of DNS hijacking and spoofing, providing an additional layer of protection against man-in-the-middle attacks.</li>
                        </ul>
                    </p>

                    <p>
                        Data Privacy and No-Log policy<br>
                        The platform operates under a strict no-log policy. To ensure maximum user privacy:

                        <ul>
                            <li>No traffic logging: The server does not monitor, record, or store any information regarding the content of your traffic or the destinations you access.</li>
                            <li>No connection metadata: We do not maintain logs of session durations, source IP addresses, or connection timestamps, ensuring your online footprint remains anonymous.</li>
                            <li>Transient processing: Network data is processed in real-time for routing purposes only and is never cached or archived on our infrastructure.</li>
                        </ul>
                    </p>


                    <p>
                        Advanced Authentication and Security<br>
                        To prevent unauthorized access to the VPN gateway, the platform supports robust, decentralized authentication methods for establishing the IKEv2 connection:

                        <ul>
                            <li>FIDO2 / WebAuthn support: The system supports hardware-backed authentication, including YubiKey, Windows Hello, and other biometric options. This ensures that the cryptographic keys required for VPN access remain on your physical hardware, protecting against remote credential theft.</li>
                            <li>Time-Based One-Time Password (TOTP): For enhanced Multi-Factor Authentication (MFA), users can secure their VPN profile with Authenticator Apps. This adds a local, time-sensitive verification layer that does not rely on insecure SMS delivery.</li>
                            <li>Identity integration: Supports integration with enterprise Identity Providers (IdPs), allowing the VPN to work seamlessly with corporate SSO and OAuth-based security environments.</li>
                        </ul>
                    </p>

                    <p>
                        Encryption standards<br>
                        All network communication is protected using military-grade encryption. The IKEv2 tunnel utilizes advanced AES-256-GCM encryption and high-entropy Diffie-Hellman groups to ensure that your data remains mathematically impossible to decrypt by unauthorized parties.
                    </p>



                    <p>
                        Conclusion<br>
                        The VPN Edge architecture significantly reduces privacy risks by eliminating the centralized logging of user behavior and securing the often-overlooked DNS layer. By combining high-performance IKEv2 tunneling, DNS request encryption, and hardware-backed FIDO2 authentication, the service provides a highly secure, privacy-focused internet gateway suitable for professional and security-sensitive environments.
                    </p>

                </div>

            </div>
        </div>
        "
    End Function
End Module
End Namespace
