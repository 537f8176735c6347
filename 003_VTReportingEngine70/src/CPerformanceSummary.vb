Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' Summary of a strategy's signals on each symbol's DP: number of trades, winners (profit above
''' 0), net profit and the largest drawdown of the running closed-trade profit from its peak
''' (starting at 0). The trades are those of CPerformanceDetail.
''' </summary>
<ComClass(CPerformanceSummaryClassId, CPerformanceSummaryInterfaceId)> _
Public Class CPerformanceSummary

    Private mcolReports As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Summarizes the trades of anSignals on oDP as the one-row report of oDP's symbol.
    ''' </summary>
    Public Sub AddSymbol(ByVal oDP As CNSDPBase, ByVal anSignals() As enuSignals)

        Dim sNativeInfo As String = String.Empty

        Try
            Dim oSummary As New DataTable(oDP.Symbol)
            oSummary.Columns.Add("Symbol", GetType(String))
            oSummary.Columns.Add("Trades", GetType(Integer))
            oSummary.Columns.Add("Winners", GetType(Integer))
            oSummary.Columns.Add("NetProfit", GetType(Double))
            oSummary.Columns.Add("MaxDrawdown", GetType(Double))

            Dim nWinners As Integer
            Dim dNet, dPeak, dDrawdown As Double
            Dim oTrades As DataTable = CPerformanceDetail.CalculateTrades(oDP, anSignals)
            For Each oTrade As DataRow In oTrades.Rows
                Dim dProfit As Double = CDbl(oTrade("Profit"))
                If dProfit > 0 Then nWinners = nWinners + 1
                dNet = dNet + dProfit
                If dNet > dPeak Then dPeak = dNet
                If dPeak - dNet > dDrawdown Then dDrawdown = dPeak - dNet
            Next
            oSummary.Rows.Add(oDP.Symbol, oTrades.Rows.Count, nWinners, dNet, dDrawdown)
            mcolReports(oDP.Symbol) = oSummary
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' The summary of sSymbol (any case), or Nothing for a symbol never added.
    ''' </summary>
    Public Function GetSymbolReport(ByVal sSymbol As String) As DataTable

        Dim oReport As DataTable = Nothing
        mcolReports.TryGetValue(sSymbol, oReport)
        Return oReport

    End Function

End Class
