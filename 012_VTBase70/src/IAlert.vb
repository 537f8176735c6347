Option Strict Off
Option Explicit On

''' <summary>
''' An alert that IAlertNotify reports as fired.
''' </summary>
Public Interface IAlert

End Interface
