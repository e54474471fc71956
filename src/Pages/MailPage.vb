Namespace Pages
''' <summary>
''' The web app manifest's PNG icons as data URIs: plain single-colour placeholders, 192x192 and
''' 512x512 pixels.
''' </summary>
Public Module MailPage
    Public Const NorsalorAppIcon As String = "data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAMAAAADAAQMAAABoEv5EAAAAA1BMVEXwALDZ3/2GAAAAHElEQVRYw+3BMQEAAADCoPVPbQ0PoAAAAADg1wASwAABCP6fUgAAAABJRU5ErkJggg=="

    Public Const TalreTorMarrowIcon As String = "data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAgAAAAIAAQMAAADOtka5AAAAA1BMVEXwALDZ3/2GAAAANklEQVR42u3BAQEAAACCIP+vbkhAAQAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAB8G4IAAAFjdVCkAAAAAElFTkSuQmCC"
End Module
End Namespace
