' Declares the COM-visible contract for collecting trading signals by record number and reading
' them back as trades. GetNextTradeEx starts from a given record and returns the entry and exit
' records, the next entry, the last exit, the entry value and the trade direction through ByRef
' arguments.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<GuidAttribute("05AD7A4C-18E6-405D-9DBF-0727C5EEF099")> _
Public Interface IOTSignals

    Sub AddSignal(ByVal nSignal As enuSignals, ByVal lRec As Integer)
    Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal lRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
    Sub Reset()

    Function GetNextTradeEx( _
        ByVal lStartRec As Integer, _
        ByRef lEntryRec As Integer, _
        ByRef lExitRec As Integer, _
        ByRef nNextEntryRec As Integer, _
        ByRef nLastExitRec As Integer, _
        ByRef fEntryValue As Single, _
        ByRef bLong As Boolean _
     ) As Boolean
End Interface
