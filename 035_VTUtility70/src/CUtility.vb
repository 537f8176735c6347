Option Strict Off
Option Explicit On

''' <summary>
''' Helpers shared by the parts, reached through goGlobals.Utility.
''' </summary>
Public Class CUtility

End Class
