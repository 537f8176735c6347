Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' Per-trade detail of a strategy's signals on each symbol's DP, one report table a symbol.
''' A trade opens at the close of a bar signalling Long or Short and closes at the close of the
''' next bar signalling Exit or the other direction (which opens the reverse trade). A bar
''' signalling both directions is skipped. A trade still open at the last bar closes at its
''' close. Profit is for one unit, in price points.
''' </summary>
<ComClass(CPerformanceDetailClassId, CPerformanceDetailInterfaceId)> _
Public Class CPerformanceDetail

    Private mcolReports As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Builds the trades of anSignals (one entry per record of oDP) and keeps them as the report
    ''' of oDP's symbol.
    ''' </summary>
    Public Sub AddSymbol(ByVal oDP As CNSDPBase, ByVal anSignals() As enuSignals)

        Dim sNativeInfo As String = String.Empty

        Try
            mcolReports(oDP.Symbol) = CalculateTrades(oDP, anSignals)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' The trades of sSymbol (any case), or Nothing for a symbol never added.
    ''' </summary>
    Public Function GetSymbolReport(ByVal sSymbol As String) As DataTable

        Dim oReport As DataTable = Nothing
        mcolReports.TryGetValue(sSymbol, oReport)
        Return oReport

    End Function

    ''' <summary>
    ''' One row a trade: Symbol, Direction, EntryDate, EntryPrice, ExitDate, ExitPrice, Profit.
    ''' </summary>
    Friend Shared Function CalculateTrades(ByVal oDP As CNSDPBase, ByVal anSignals() As enuSignals) As DataTable

        Dim oTrades As New DataTable(oDP.Symbol)
        oTrades.Columns.Add("Symbol", GetType(String))
        oTrades.Columns.Add("Direction", GetType(String))
        oTrades.Columns.Add("EntryDate", GetType(Date))
        oTrades.Columns.Add("EntryPrice", GetType(Double))
        oTrades.Columns.Add("ExitDate", GetType(Date))
        oTrades.Columns.Add("ExitPrice", GetType(Double))
        oTrades.Columns.Add("Profit", GetType(Double))

        ' 1 long, -1 short, 0 flat.
        Dim nPosition As Integer = 0
        Dim nEntryRec As Integer
        Dim nLastRec As Integer = Math.Min(oDP.NumRec, anSignals.Length) - 1
        Dim nRec As Integer
        For nRec = 0 To nLastRec
            Dim bLong As Boolean = (anSignals(nRec) And enuSignals.enuSignalsLong) <> 0
            Dim bShort As Boolean = (anSignals(nRec) And enuSignals.enuSignalsShort) <> 0
            Dim bExit As Boolean = (anSignals(nRec) And enuSignals.enuSignalsExit) <> 0
            If bLong AndAlso bShort Then Continue For

            Dim nWanted As Integer = nPosition
            If bLong Then
                nWanted = 1
            ElseIf bShort Then
                nWanted = -1
            ElseIf bExit Then
                nWanted = 0
            End If
            If nWanted <> nPosition Then
                If nPosition <> 0 Then AddTrade(oTrades, oDP, nPosition, nEntryRec, nRec)
                nPosition = nWanted
                nEntryRec = nRec
            End If
        Next
        If nPosition <> 0 AndAlso nEntryRec < nLastRec Then AddTrade(oTrades, oDP, nPosition, nEntryRec, nLastRec)
        Return oTrades

    End Function

    Private Shared Sub AddTrade(ByVal oTrades As DataTable, ByVal oDP As CNSDPBase, ByVal nPosition As Integer, ByVal nEntryRec As Integer, ByVal nExitRec As Integer)

        Dim dEntry As Double = oDP.Close(nEntryRec)
        Dim dExit As Double = oDP.Close(nExitRec)
        oTrades.Rows.Add(oDP.Symbol, If(nPosition > 0, "Long", "Short"), oDP.Date(nEntryRec), dEntry, oDP.Date(nExitRec), dExit, nPosition * (dExit - dEntry))

    End Sub

End Class
