' Stand-in for the xCELLhash Excel add-in DLL that setup carries: a COM-visible class with the
' add-in's ProgId and a file version, so that Regasm, the CLSID lookup and DisplayVersion work.
Imports System.Runtime.InteropServices

<ComVisible(True), Guid("6B1D3C52-8E0A-4F7B-9C21-3A5E7D90B4F1"), ProgId("xCELLhash.Connect")>
Public Class Connect
End Class
