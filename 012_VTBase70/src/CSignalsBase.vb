' Abstract base for signal collectors: derived classes record signals at record indexes,
' optionally with a value or position list, place signals on a chart zone, and step through
' trades. GetNextTrade forwards to the abstract GetNextTradeEx and catches exceptions through the
' native-exception filter.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Public MustInherit Class CSignalsBase
    Implements VTBase70.IOTSignals

    ''' <summary>
    ''' Direction filter held by AcceptableSignals: longs only, shorts only, or both.
    ''' </summary>
    <Guid("CAD06B82-7050-4F96-8D20-8486962809A1")> _
    Public Enum enumAcceptableSignals As Integer
        enuLongs
        enuShorts
        enuBoth
    End Enum
    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals

    ''' <summary>
    ''' Of the AddSignal overloads, only this one implements IOTSignals; the value and position
    ''' overloads are reachable only through this class.
    ''' </summary>
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignals.AddSignal

    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)

    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer)

    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)

    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignals.AddSignalToPlot

    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean

        Dim lsCommand As String = String.Empty

        ' If the filter accepts an exception, it is logged with the native details written into
        ' lsCommand and the function returns its default, False.
        Try
            Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, lsCommand)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
                            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsCommand, False)
        End Try

    End Function

    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignals.GetNextTradeEx

    Public MustOverride Sub Reset() Implements IOTSignals.Reset

End Class
