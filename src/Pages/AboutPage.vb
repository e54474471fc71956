Namespace Pages
''' <summary>
''' Builds the About page: the product's name and the version of this assembly.
''' </summary>
Public Module AboutPage
    ''' <summary>
    ''' Returns only a fragment that begins at the h1, not a whole HTML document. Its card and
    ''' settings-row classes match the other pages, and only the version text changes from build to
    ''' build.
    ''' </summary>
    Public Function Generate() As String
        ' Reads the version of the assembly that holds this code. All four of its parts are always
        ' filled in, so a declared version of 1.2 prints as 1.2.0.0.
        Dim version As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()

        ' In this interpolated string each doubled quote gives one quote, and any literal brace
        ' must be doubled, as SslPage does for its script. The version is put in without HTML
        ' encoding.
        Return $"
        <h1>
            <svg class=""page-icon"" width=""32"" height=""32"" version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px"" viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve""><circle style=""fill:none;stroke:currentColor;stroke-width:3;stroke-miterlimit:10;"" cx=""24"" cy=""24"" r=""18.5""/><circle style=""fill:currentColor;"" cx=""24"" cy=""16"" r=""2""/><line style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-miterlimit:10;"" x1=""24"" y1=""22.5"" x2=""24"" y2=""33.5""/></svg>
            About
        </h1>

        <div class=""settings-group"">
            <div class=""card"">

                <div class=""settings-row"">
                    <div class=""settings-label"">
                        <div class=""settings-label-title"">Product</div>
                        <div class=""settings-label-subtitle"">The VPN Edge client for Windows</div>
                    </div>
                    <div class=""settings-value"">
                        <div>TalreTor VPN Edge</div>
                    </div>
                </div>

                <div class=""settings-row no-border"">
                    <div class=""settings-label"">
                        <div class=""settings-label-title"">Version</div>
                        <div class=""settings-label-subtitle"">Version of this program</div>
                    </div>
                    <div class=""settings-value"">
                        <div>{version}</div>
                    </div>
                </div>

            </div>
        </div>
        "
    End Function
End Module
End Namespace
