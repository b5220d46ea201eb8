' Stand-in for the COM library "Microsoft Internet Controls" (SHDocVw), which is not to be had here:
' the two types 002's Form2 names. It creates an InternetExplorerClass, keeps it as IWebBrowserApp and
' quits it; as this stand-in starts no browser, Quit has nothing to end.
Public Interface IWebBrowserApp
End Interface

Public Class InternetExplorerClass
    Implements IWebBrowserApp

    Public Sub Quit()
    End Sub
End Class
