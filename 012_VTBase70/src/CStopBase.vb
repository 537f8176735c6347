Option Strict Off
Option Explicit On

''' <summary>
''' Base of the exit stops that IOTUtility.CreateStop makes by ProgID.
''' </summary>
Public MustInherit Class CStopBase

End Class
