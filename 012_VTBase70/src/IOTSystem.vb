' Declares the COM-visible contract for a trading system. It fills an IOTSignals object over a
' record range, draws through an IOTSystemPlot and writes measurements into a caller array. The
' data, signals and indicator objects are passed into each call rather than held by the contract,
' so callers supply the same objects to each step.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<GuidAttribute("6F4B1E38-C8D2-4605-B010-25D0C99BC502")> _
Public Interface IOTSystem

    ReadOnly Property [Class]() As enuSystemClass

    ReadOnly Property AdvisorText() As String

    ' Report Measurement size
    ReadOnly Property NumMeasurements() As Integer

    Sub CreateSignals( _
                    ByVal lStartRec As Integer, _
                    ByVal lEndRec As Integer, _
                    ByVal oDP As INSDP, _
                    ByVal oSignals As IOTSignals, _
                    ByVal oIndicators As INSIndicatorLib)

    ' Creates the plot when signals point to the user routines
    Sub CreatePlot( _
                    ByVal oDP As INSDP, _
                    ByVal osignals As IOTSignals, _
                    ByVal oIndicators As INSIndicatorLib, _
                    ByVal oPlot As IOTSystemPlot)

    ''' <summary>
    ''' afMeasurement is ByRef, so the callee may reallocate it. nIndex is a single Integer chosen
    ''' by the caller.
    ''' </summary>
    Sub CalculateSystemMeasurements( _
                    ByVal lStartRec As Integer, _
                    ByVal lEndRec As Integer, _
                    ByVal oDP As INSDP, _
                    ByVal oSignals As IOTSignals, _
                    ByVal oIndicators As INSIndicatorLib, _
                    ByVal nIndex As Integer, _
                    ByRef afMeasurement() As Single)

End Interface
