' Declares a COM-visible signal contract with the same add, reset and trade-walk members as
' IOTSignals. It also exposes the stored signals as read-only arrays with a count. It does not
' inherit IOTSignals, so an object serving both must implement each one, and a signature change
' must be made in both places.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<GuidAttribute("8A935EB1-4D9C-414A-AB55-EB9B64617F74")> _
Public Interface IOTSignalsEx

    Sub AddSignal(ByVal nSignal As enuSignals, ByVal lRec As Integer)
    Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal lRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
    Sub Reset()

    ReadOnly Property LastSignal() As enuSignals

    ' Note all arrays are exposed as read only.
    Function GetNextTradeEx( _
        ByVal lStartRec As Integer, _
        ByRef lEntryRec As Integer, _
        ByRef lExitRec As Integer, _
        ByRef nNextEntryRec As Integer, _
        ByRef nLastExitRec As Integer, _
        ByRef fEntryValue As Single, _
        ByRef bLong As Boolean _
     ) As Boolean

    ''' <summary>
    ''' Count that goes with the four array properties below. Those arrays expose the signal, record
    ''' number, plot value and zone of each stored signal.
    ''' </summary>
    ReadOnly Property NumberOfSignals() As Integer
    ReadOnly Property ArrSignals() As enuSignals()
    ReadOnly Property ArrRecordNumbers() As Integer()
    ReadOnly Property ArrPlotAtValues() As Single()
    ReadOnly Property ArrZone() As enuPCDChartZone()

End Interface
