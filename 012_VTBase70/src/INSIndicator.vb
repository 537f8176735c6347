' Declares an indicator that plots from a data provider into a system plot and signal line, and
' returns entry filter arrays.
Option Strict On
Option Explicit On 
Imports Microsoft.Win32
Imports System.Runtime.InteropServices


<Guid("5acb7155-b295-453d-a667-95d2a062675d")> Public Interface INSIndicator
	ReadOnly Property IndicatorType() As enuIndicatorType
       Sub Plot(ByVal oDP As INSDP, _
         ByVal oIndicators As INSIndicatorLib, _
         ByVal oPlot As IOTSystemPlot, _
         ByVal oSignals As INSVoteLine)
       ''' <summary>
       ''' bSeperateArrays is ByRef along with both arrays, so the implementation returns a flag
       ''' alongside the data.
       ''' </summary>
       Function GetEntryFilterData(ByVal oDP As INSDP, _
         ByVal oIndicators As INSIndicatorLib, _
         ByRef afLongIndicator() As Single, _
         ByRef afShortIndicator() As Single, _
         ByRef bSeperateArrays As Boolean) As Boolean
   End Interface
