Option Strict Off
Option Explicit On

''' <summary>
''' The script language's list of the indicator plug-ins that the program has loaded, keyed by
''' display name ("Money Zone", "GMMA", ...), each item its ProgID. A plug-in that is not in the
''' list gives its script function the failure result.
''' </summary>
Public Class CLanguageLib

    Public Shared mcolIndicators As New Collection

End Class
