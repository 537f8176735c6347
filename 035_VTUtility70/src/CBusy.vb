Option Strict Off
Option Explicit On

''' <summary>
''' The busy cursor that goMouse shows while the program works.
''' </summary>
Public Class CBusy

End Class
