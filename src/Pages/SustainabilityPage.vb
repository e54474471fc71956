Namespace Pages
''' <summary>
''' Returns the sustainability page as one fixed HTML fragment.
''' </summary>
Public Module SustainabilityPage
    ''' <summary>
    ''' Takes no input and returns the same text on each call, with the same h1, page-icon,
    ''' settings-group and card markup as the other pages.
    ''' </summary>
    Public Function Generate() As String
        ' Unlike the other pages, this literal has no $, so braces may be written singly; adding
        ' interpolation would require doubling them. Doubled quotes stand for one quote either
        ' way, and the paragraph's inline style clears its margins inside the card.
        Return "
        <h1>
            <svg class=""page-icon"" width=""32"" height=""32"" version=""1.1"" xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""0px"" y=""0px""
            viewBox=""0 0 48 48"" style=""enable-background:new 0 0 48 48;"" xml:space=""preserve"">
            <path style=""fill:none;stroke:currentColor;stroke-width:3;stroke-linecap:round;stroke-miterlimit:20;"" d=""M23,39c2.62,2.002,5,2,6.5,2
                    c6.79-0.268,12.135-5.943,11.997-16.189c-0.066-4.961-1.983-12.596-6.646-18.721c-0.757-0.994-2.052-1.411-3.25-1.059
                    c-4.78,1.406-17.093,5.667-22.376,13.536c-1.466,2.449-1.663,4.669-1.663,6.635c0,6.723,6.364,11.47,10.606,11.47 M28.761,17.66
                    C26.458,28.548,19.5,39,8.5,42.5""/>
            </svg>
            Sustainability
        </h1>

        <div class=""settings-group"">
            <div class=""card"">
                <p style=""margin-top:0; margin-bottom:0; line-height: 1.5;"">
                    VPN Edge uses the VPN client that is built into Windows, so no extra tunnel driver runs on this PC. This dashboard is built on this PC and served only to this PC, and it needs no online service to be shown.
                </p>
            </div>
        </div>
        "
    End Function
End Module
End Namespace
