Option Strict On
Option Explicit On

''' <summary>
''' The pattern engine's shared objects.
''' </summary>
Public Module modPatternEngine
    Public goPatternMgr As New CPatternPlotManager
End Module
