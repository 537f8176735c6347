Option Strict On
Option Explicit On

Imports VTBase70

''' <summary>
''' The signals a trading system adds as it runs over a DP, and the trades and the position per
''' bar they make. Taken in record order (signals of one record in the order added): a long or
''' short signal opens a position, reversing an opposite one; an exit closes any position, a
''' cancel-long closes a long and a cancel-short a short. The other flags open or close nothing.
''' </summary>
Public Class CSignals
    Inherits CSignalsBase

    Private Structure tSignal
        Dim nSignal As enuSignals
        Dim nRec As Integer
        Dim fValue As Single
    End Structure

    ''' <summary>
    ''' nExitRec is -1 while the trade is open; fEntryValue is the value given with its entry.
    ''' </summary>
    Private Structure tTrade
        Dim nEntryRec As Integer
        Dim nExitRec As Integer
        Dim bLong As Boolean
        Dim fEntryValue As Single
    End Structure

    Private ReadOnly matSignals As New List(Of tSignal)

    Public Overrides Property AcceptableSignals() As enumAcceptableSignals = enumAcceptableSignals.enuBoth

    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer)
        AddSignal(nSignal, 0, nRec)
    End Sub

    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
        AddSignal(nSignal, 0, nRec)
    End Sub

    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer)
        Dim tSignal As tSignal
        tSignal.nSignal = nSignal
        tSignal.nRec = nRec
        tSignal.fValue = fValue
        matSignals.Add(tSignal)
    End Sub

    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
        AddSignal(nSignal, fValue, nRec)
    End Sub

    ''' <summary>
    ''' The signal counts as added; where it is drawn is the plot's business.
    ''' </summary>
    Public Overrides Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
        AddSignal(nSignal, 0, nRec)
    End Sub

    Public Overrides Sub Reset()
        matSignals.Clear()
    End Sub

    ''' <summary>
    ''' The first trade entered at or after nStartRec; nNextEntryRec is the entry of the trade after
    ''' it and nLastExitRec the exit of the trade before it, -1 where there is none. False when no
    ''' trade is entered from nStartRec on.
    ''' </summary>
    Public Overrides Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
        Dim atTrades As List(Of tTrade) = Trades()

        For i As Integer = 0 To atTrades.Count - 1
            If atTrades(i).nEntryRec >= nStartRec Then
                nEntryRec = atTrades(i).nEntryRec
                nExitRec = atTrades(i).nExitRec
                bLong = atTrades(i).bLong
                fEntryValue = atTrades(i).fEntryValue
                nNextEntryRec = If(i + 1 < atTrades.Count, atTrades(i + 1).nEntryRec, -1)
                nLastExitRec = If(i > 0, atTrades(i - 1).nExitRec, -1)
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' The position held on each of the nNumRec records: enuSignalsLong, enuSignalsShort, or
    ''' enuSignalsNone when flat. A trade holds from its entry record up to the record before its
    ''' exit.
    ''' </summary>
    Public Function Positions(ByVal nNumRec As Integer) As Integer()
        Dim anPosition(nNumRec - 1) As Integer

        For Each tTrade As tTrade In Trades()
            Dim nEndRec As Integer = If(tTrade.nExitRec < 0, nNumRec, Math.Min(tTrade.nExitRec, nNumRec)) - 1
            For nRec As Integer = Math.Max(tTrade.nEntryRec, 0) To nEndRec
                anPosition(nRec) = If(tTrade.bLong, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort)
            Next nRec
        Next
        Return anPosition
    End Function

    Private Function Trades() As List(Of tTrade)
        Dim atTrades As New List(Of tTrade)
        Dim tOpen As tTrade
        Dim bOpen As Boolean

        ' OrderBy keeps the signals of one record in the order they were added.
        For Each tSignal As tSignal In matSignals.OrderBy(Function(t) t.nRec)
            Dim nSignal As enuSignals = tSignal.nSignal
            Dim bEnterLong As Boolean = (nSignal And enuSignals.enuSignalsLong) <> 0
            Dim bEnter As Boolean = bEnterLong OrElse (nSignal And enuSignals.enuSignalsShort) <> 0

            If bOpen AndAlso ((nSignal And enuSignals.enuSignalsExit) <> 0 OrElse (bEnter AndAlso bEnterLong <> tOpen.bLong) OrElse _
                              (nSignal And If(tOpen.bLong, enuSignals.enuSignalsCancelLong, enuSignals.enuSignalsCancelShort)) <> 0) Then
                tOpen.nExitRec = tSignal.nRec
                atTrades.Add(tOpen)
                bOpen = False
            End If
            If bEnter And Not bOpen Then
                tOpen.nEntryRec = tSignal.nRec
                tOpen.nExitRec = -1
                tOpen.bLong = bEnterLong
                tOpen.fEntryValue = tSignal.fValue
                bOpen = True
            End If
        Next
        If bOpen Then atTrades.Add(tOpen)
        Return atTrades
    End Function

End Class
