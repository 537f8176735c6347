' Computes a profit-target exit for a multi-leg position. The target is a change in total position
' value, turned into a price level on the traded series. The offset comes from parameter 0 in the
' active unit: points, percent of margin, ATR multiples, or nothing for dollars. It is added to
' the position's value at entry and mapped each bar to a price level and a direction.
' CalculateExit and Plot both drive the private CalculateExitEx, which writes each bar's level
' into a caller-supplied array, while CalculateParam runs the mapping backwards to turn a chosen
' stop price into parameter 0. Parameter 1 holds the ATR length and parameter 2 an optional limit
' on bars held.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70.CTradeStats

Public Class CStops_PositionFixedProfit
    Inherits VTBase70.CStopBase
    '==========================================================================================

    Public Overrides ReadOnly Property Summary() As String
        Get
#If DEBUG Then
            Const sPROCEDURE As String = "ExitOptionSpreadProfit.Summary"
#End If
            Dim sNativeStack As String = String.Empty
            Dim sAns As String
            Try
                ' Only parameter 0 is reported; units other than points, percent and ATR, such as
                ' dollars, fall to the generic text with no unit word.
                Select Case mnUnit
                    Case enuPriceUnit.enuPriceUnitPoints
                        sAns = "Position Fixed Profit Stop with a stop of " & mafParamValue(0).ToString() & " points."
                    Case enuPriceUnit.enuPriceUnitPercent
                        sAns = "Position Fixed Profit Stop with a stop of " & mafParamValue(0).ToString() & " percent."
                    Case enuPriceUnit.enuPriceUnitATR
                        sAns = "Position Fixed Profit Stop with a stop of " & mafParamValue(0).ToString() & " ATR."
                    Case Else
                        sAns = "Position Fixed Profit Stop with a stop of " & mafParamValue(0).ToString() & "."
                End Select
                Return sAns
            Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Default Public Overloads Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
#If DEBUG Then
            Const sPROCEDURE As String = "ExitOptionSpreadProfit.ParamAdjustable"
#End If
            Dim sNativeStack As String = String.Empty
            Dim bAns As Boolean
            Try
                ' Only parameter 0, the stop amount, may be tuned; the ATR length and bar limit
                ' stay fixed.
                bAns = (nParamIndex = 0) 'param 1 --points
                Return bAns
            Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property
    Public Overrides ReadOnly Property PositionBased() As Boolean
        Get
#If DEBUG Then
            Const sPROCEDURE As String = "ExitOptionSpreadProfit.PositionBased()"
#End If
            Dim sNativeStack As String = String.Empty
            Dim bAns As Boolean
            Try
                ' Always True: the exit is computed from the combined value of all legs in
                ' aoPositions, not from one price series.
                bAns = True
                Return bAns
            Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    'Public Interfaces =============================================================================

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef tExitInfo As VTBase70.INSStops.TypeExitInfo)
#If DEBUG Then
        Const sPROCEDURE As String = "CStops_Position.CalculateExit()"
#End If
        Dim sNativeStack As String = String.Empty
        Dim afStopLevels() As Single
        Try
            ' The level array covers every bar but is dropped after the call; only tExitInfo
            ' carries the result back.
            ReDim afStopLevels(oDP.NumRec - 1)
            CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, aoPositions, tExitInfo, afStopLevels)
        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads tExitInfo.nExitBar as the last bar to scan and, on a hit, overwrites nExitBar,
    ''' bDirection and nSigExit; with no hit those keep their incoming values. Early checks:
    ''' lEntryRec must be at least 1 so the bar before entry exists, that bar's close must be
    ''' non-negative, and in ATR mode the ATR length must be positive. bActive is set before these
    ''' checks, so it is True even after an early return.
    ''' </summary>
    Private Sub CalculateExitEx(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef tExitInfo As VTBase70.INSStops.TypeExitInfo, ByRef afStopLevels() As Single) 'PURPOSE: Calculate the stop and direction at a given bar based on the entry information VALID AT ANY STAGE DURING TEST
#If DEBUG Then
        Const sPROCEDURE As String = "CStops_PositionFixedProfit.CalculateExitEx()"
#End If
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim bExitLong As Boolean
        Dim bPositionisSynthetic As Boolean
        Dim dtContractExpiration As Date
        Dim dPositionValueAtEntry As Double
        Dim fStartingValue As Single
        Dim fExitValue As Single
        Dim nLoop As Integer
        Dim nLastRec As Integer
        'initialize some variables for use in calculations
        tExitInfo.bActive = True
        'check if entry exists
        If lEntryRec <= 0 Then Exit Sub
        'check that the price is not -1.0E+38
        If oDP.Close(lEntryRec - 1) < 0 Then Exit Sub
        'there's no ATR at all, exit the sub (this will be checked by each condition
        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            'if unit is ATR, make sure the ATR length is valid
            If CInt(mafParamValue(1)) <= 0 Then Exit Sub
        End If
        'create arrays to hold what we'll use as the stop value -
        'this could either be the high, low, close or open
        If mafParamValue(2) > 0 Then
            ' A positive parameter 2 caps the scan at that many bars after entry. Example: entry
            ' 100, parameter 10, incoming exit bar 150 gives last bar 110; with exit bar 105 the
            ' scan ends at 105.
            If lEntryRec + mafParamValue(2) < tExitInfo.nExitBar Then
                nLastRec = lEntryRec + CInt((mafParamValue(2)))
            Else
                nLastRec = tExitInfo.nExitBar
            End If
        Else
            nLastRec = tExitInfo.nExitBar
        End If
        ' Closing through the stop makes both tests use the close, so an intrabar touch that does
        ' not close beyond the level never triggers.
        If bCloseThruStop = True Then
            afHigh = oDP.ArrClose()
            afLow = oDP.ArrClose()
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If
        ' Starts one day past the last bar's date so that, with no option legs, the expiry test
        ' below never fires; each option leg that expires earlier lowers it to that date.
        dtContractExpiration = oDP.Date(oDP.NumRec - 1).AddDays(1)
        For nLoop = 0 To aoPositions.Length - 1
            If aoPositions(nLoop).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                If aoPositions(nLoop).Contract.ExpirationDate < dtContractExpiration Then
                    dtContractExpiration = aoPositions(nLoop).Contract.ExpirationDate
                End If
            End If
        Next
        dPositionValueAtEntry = PositionValueAtEntry(aoPositions)
        ' Target value is the entry value plus the unit offset. Example: entry value 2.5 with a
        ' 1.0 point offset gives 3.5; in dollars mode the offset is 0 and the target equals the
        ' entry value.
        fStartingValue = CSng(dPositionValueAtEntry + CalculateOffset(aoPositions, oDP, lEntryRec))
        ' Values within 0.001 of zero are pushed to 0.001 with the same sign; exactly zero becomes
        ' +0.001.
        If Abs(fStartingValue) <= 0.001F Then
            fStartingValue = 0.001F * VTUtility70.modUtility.TIIf(fStartingValue < 0, -1.0F, 1.0F)
        End If
        For nLoop = 0 To aoPositions.Length - 1
            ' Any option leg makes the position synthetic, which turns on the per-bar
            ' recalculation inside the loop.
            bPositionisSynthetic = (bPositionisSynthetic OrElse aoPositions(nLoop).SymbolType = enuSymbolType.enuSymbolTypeOption)
        Next
        ' The first level is priced on the bar before entry, with that bar's close as the starting
        ' price. fExitValue is then used as the price level, and bExitLong decides whether highs
        ' must rise to it or lows fall to it; a False result leaves no level and returns.
        If Not VTUtility70.modOptionsUtils.PositionValueToPrice(fStartingValue, aoPositions, oDP, lEntryRec - 1, oDP.Close(lEntryRec - 1), True, fExitValue, bExitLong) Then Exit Sub
        ' Levels are snapped to the tick size before they are compared or stored.
        fExitValue = RoundLevel(fExitValue, oDP.TickSize)
        tExitInfo.fNextProfitLevel = fExitValue

        tExitInfo.fCurrentProfitLevel = tExitInfo.fNextProfitLevel
        'step through each period and set the value for the stop starting with the entry period
        For nLoop = lEntryRec To nLastRec
            'If a contract expires within the stop period, don's exit later than the expiration date
            If oDP.Date(nLoop) >= dtContractExpiration Then
                ' Reaching the earliest option expiration ends the scan without setting an exit,
                ' so tExitInfo.nExitBar keeps its incoming value.
                Exit Sub
            End If
            ' The level tested on a bar is the one computed at the end of the previous bar, so a
            ' bar's own data never moves its own trigger.
            tExitInfo.fCurrentProfitLevel = tExitInfo.fNextProfitLevel
            afStopLevels(nLoop) = tExitInfo.fCurrentProfitLevel
            'check for stop exit
            If bExitLong = True Then
                ' Upward exit: a high (or close) at or above the level fires the exit on this bar.
                If afHigh(nLoop) >= tExitInfo.fCurrentProfitLevel Then
                    tExitInfo.nExitBar = nLoop
                    tExitInfo.bDirection = bExitLong
                    tExitInfo.nSigExit = enuStops.enuStopPositionFixedProfit
                    Exit Sub
                End If
            Else
                ' Downward exit: a low (or close) at or below the level fires the exit on this
                ' bar.
                If afLow(nLoop) <= tExitInfo.fCurrentProfitLevel Then
                    tExitInfo.nExitBar = nLoop
                    tExitInfo.bDirection = bExitLong
                    tExitInfo.nSigExit = enuStops.enuStopPositionFixedProfit
                    Exit Sub
                End If
            End If
            'set the stop arrays -set the direction here as if the stop is ever reversed, we'll already
            'have the value stored for the direction
            'with the stops not based on the entry date, we need to account for the multiple legs being
            'rolled over during the position, the stop must be recalculated each bar based on the rollover
            If bPositionisSynthetic Then
                ' With option legs, the same target value maps to a different price as bars pass,
                ' so it is re-priced on this bar using the previous level as the starting price.
                ' Without option legs fExitValue is not touched and the level stays constant.
                If Not VTUtility70.modOptionsUtils.PositionValueToPrice(fStartingValue, aoPositions, oDP, nLoop, tExitInfo.fNextProfitLevel, True, fExitValue, bExitLong) Then
                    Exit Sub
                End If
                fExitValue = RoundLevel(fExitValue, oDP.TickSize)
            End If
            tExitInfo.fNextProfitLevel = fExitValue
            ' Direction is stored every bar so it matches the level if the mapping flips
            ' direction.
            tExitInfo.bDirection = bExitLong

        Next 'nloop
    End Sub

    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean, ByVal aoPositions() As VTBase70.CPositionInfo)
#If DEBUG Then
        Const sPROCEDURE As String = "CStops_Position.CalculateParam()"
#End If
        Dim sNativeStack As String = String.Empty
        Dim dPositionValue As Double
        Dim fOffset As Single
        Try
            ' Values the position at the stop price on the end bar's date and subtracts its entry
            ' value, giving the offset CalculateOffset would need to produce that stop.
            dPositionValue = PositionValue(aoPositions, oDP, oDP.Date(lEndRec), fStopLevel)
            fOffset = CSng(dPositionValue - PositionValueAtEntry(aoPositions))
            ' Converts the offset back into parameter 0 in the active unit; only parameter 0
            ' changes, and fStopLevel is not written.
            mafParamValue(0) = CalculateParamFromOffset(aoPositions, oDP, lEntryRec, fOffset)
            Exit Sub
        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
#If DEBUG Then
        Const sPROCEDURE As String = "CStops_Position.Plot()"
#End If
        Dim sNativeStack As String = String.Empty
        Try
            Dim afStopLevels() As Single
            Dim afXValue()() As Single
            Dim afYValue()() As Single
            Dim aPlotEnd() As Integer
            Dim anLineColor() As Short
            Dim bLong As Boolean
            Dim nBarsBack As Integer
            Dim nPlotCount As Integer
            Dim lNextEntry As Integer
            Dim lNextExit As Integer
            Dim lNextEndBar As Integer
            Dim bExists As Boolean
            Dim lNextEntryValue As Single
            Dim aoPositions() As CPositionInfo
            ReDim afStopLevels(oDP.NumRec - 1)
            'start at the first trade
            bExists = oSignals.GetNextTrade(0, lNextEntry, lNextExit, lNextEndBar, nBarsBack, lNextEntryValue, bLong, aoPositions)
            Do While bExists And lNextEntry > 0
                ' A fresh exit record per trade caps the scan at that trade's own exit bar;
                ' closing through the stop is always off here, so plotted levels are tested
                ' against highs and lows.
                Dim tExitInfo As New VTBase70.INSStops.TypeExitInfo
                tExitInfo.nExitBar = lNextExit
                ' afStopLevels is shared across trades and each trade writes only its own bar
                ' range; PlotPolyLine then adds that trade's entry-to-exit segment to the
                ' accumulated arrays.
                CalculateExitEx(bLong, oDP, oIndicators, lNextEntry, lNextEntryValue, False, anLongAdvisor, anShortAdvisor, aoPositions, tExitInfo, afStopLevels)
                PlotPolyLine(lNextEntry, lNextExit, afStopLevels, 0, afXValue, afYValue, aPlotEnd, anLineColor, nPlotCount)
                bExists = oSignals.GetNextTrade(lNextEndBar, lNextEntry, lNextExit, lNextEndBar, nBarsBack, lNextEntryValue, bLong, aoPositions)
            Loop
            ' All accumulated segments are drawn in one call across the full bar range.
            PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, afXValue, afYValue, aPlotEnd, anLineColor, nPlotCount, manLineColor, manLineStyle, manLineWidth)
            Exit Sub
        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the target offset, in position-value terms, for the active unit. Example: percent
    ''' mode with margin 2000 and parameter 5 gives 2000 × 5 × 0.01 = 100; ATR mode with ATR 1.2 on
    ''' the bar before entry and parameter 2 gives 2.4.
    ''' </summary>
    Private Function CalculateOffset(ByVal aoPositions() As CPositionInfo, ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer) As Single
        Dim fValue As Single
#If DEBUG Then
        Const sPROCEDURE As String = "CStops_Position.CalculateOffset()"
#End If
        'step through the options and add up the value in $'s
        'value at bar should be in whatever unit is active -
        'calculate this unit for each position (,i.e.
        Select Case mnUnit
            Case enuPriceUnit.enuPriceUnitPercent
                'go through the positions and set the stop to a percent of the
                'margin
                fValue = CSng(Margin(aoPositions, 1) * mafParamValue(0) * 0.01)
            Case enuPriceUnit.enuPriceUnitPoints
                fValue = mafParamValue(0)
            Case enuPriceUnit.enuPriceUnitATR
                Dim fAtrValue As Single
                fAtrValue = oDP.ATREx(lEntryRec - 1, (CInt(mafParamValue(1))))
                fValue = fAtrValue * mafParamValue(0)
            Case enuPriceUnit.enuPriceUnitDollars
                ' Dollars mode adds no offset; a unit not listed also leaves the value at 0.
                fValue = 0
        End Select
        Return fValue
    End Function

    ''' <summary>
    ''' Inverse of CalculateOffset for the same unit. Example: offset 100 with margin 2000 gives 100
    ''' × 100 / 2000 = 5 percent; offset 2.4 with ATR 1.2 gives 2.
    ''' </summary>
    Private Function CalculateParamFromOffset(ByVal aoPositions() As CPositionInfo, ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fOffset As Single) As Single
        Dim fValue As Single
        Const sPROCEDURE As String = "CStops_Position.CalculateParamFromOffset()"
        'step through the options and add up the value in $'s
        'value at bar should be in whatever unit is active -
        'calculate this unit for each position (,i.e.
        Select Case mnUnit
            Case enuPriceUnit.enuPriceUnitPercent
                'go through the positions and set the stop to a percent of the
                'margin
                Dim dMargin As Double
                dMargin = Margin(aoPositions, 1)
                ' Zero margin cannot be divided by, so the current parameter value is kept.
                If dMargin <> 0 Then
                    fValue = CSng(fOffset * 100 / dMargin)
                Else
                    fValue = mafParamValue(0)
                End If
            Case enuPriceUnit.enuPriceUnitPoints
                fValue = fOffset
            Case enuPriceUnit.enuPriceUnitATR
                Dim fAtrValue As Single
                fAtrValue = oDP.ATREx(lEntryRec - 1, (CInt(mafParamValue(1))))
                ' An ATR that is not positive or lies outside the open range -1.0E+38 to 1.0E+38
                ' is not used, and the current parameter value is kept.
                If fAtrValue > -1.0E+38 And fAtrValue < 1.0E+38 And fAtrValue > 0 Then
                    fValue = fOffset / fAtrValue
                Else
                    fValue = mafParamValue(0)
                End If
            Case enuPriceUnit.enuPriceUnitDollars
                ' Dollars mode returns 0, which CalculateParam then writes into parameter 0.
                fValue = 0
        End Select
        Return fValue
    End Function

End Class
