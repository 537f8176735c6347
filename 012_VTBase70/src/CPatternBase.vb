Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Base of the chart-pattern plug-ins; it holds the type of their results.
''' </summary>
Public MustInherit Class CPatternBase

    ''' <summary>
    ''' One pattern found on a symbol: its name, direction and strength, and the date of the bar
    ''' where it was found.
    ''' </summary>
    <Guid(TypePatternResult_GUID)> _
    Public Structure TypePatternResult
        Public sPattern As String
        Public nDirection As enuPatternDirection
        Public nStrength As enuPatternPower
        Public dDate As Date
    End Structure

End Class
