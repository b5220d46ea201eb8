' Stand-in for the COM library "Microsoft Internet Controls" (SHDocVw), which is not to be had here:
' the two types 002's Form2 names. It creates an InternetExplorerClass and keeps it as IWebBrowserApp,
' calling no member, so both stay plain.
Public Interface IWebBrowserApp
End Interface

Public Class InternetExplorerClass
    Implements IWebBrowserApp
End Class
