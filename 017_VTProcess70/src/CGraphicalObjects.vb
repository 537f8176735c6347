Option Strict Off
Option Explicit On

''' <summary>
''' The graphical objects (drawing tools) of the charts, kept per symbol by the charts
''' themselves; nothing of the process library reads it yet.
''' </summary>
Public Class CGraphicalObjects
End Class
