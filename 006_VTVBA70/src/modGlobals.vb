Option Strict On
Option Explicit On

''' <summary>
''' The globals of the VBA script host. The host (its editor and compiler) is not part of this
''' program, so goIDE stays Nothing: callers that compile or run scripts take their failure path.
''' </summary>
Public Module modGlobals

    Public goIDE As CIDE

End Module
