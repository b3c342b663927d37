' Stand-in for SHDocVw, Internet Explorer's COM interop (not to be had here): only the two types
' the program names.
Namespace SHDocVw
    Public Interface IWebBrowser2
        ReadOnly Property Document As Object
    End Interface

    Public Interface WebBrowser
        Inherits IWebBrowser2
    End Interface
End Namespace
