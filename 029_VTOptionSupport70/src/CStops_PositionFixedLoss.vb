Imports System.Math
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
'''Position Wide Fixed (False)  Stop
''' </summary>
''' <remarks>
'''Date:       October 2006                                      
'''Revision:   Add Summary
''' </remarks>
Public Class CStops_PositionFixedLoss : Inherits CStopBase
    ''' <summary>   Gets the paraadjstable. </summary>
    ''' <param name="nParamIndex">  Zero-based index of the parameter index. </param>
    ''' <value>
    '''     true if paramadjustable, false if not.
    ''' </value>
    Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Only this one parameter may be adjusted. CalculateParam writes its derived value
                ' back into the same parameter.
                ParamAdjustable = nParamIndex = P1           ' Loss Differential
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>   Gets the positionbased flag. </summary>
    ''' <value>
    '''     true if positionbased, false if not.
    ''' </value>
    Overrides ReadOnly Property PositionBased() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                PositionBased = True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary> Summary Property </summary>
    Overrides ReadOnly Property Summary() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' CurrencyPercent has no case of its own and falls through to the text without a
                ' unit.
                Select Case mnUnit
                    Case enuPriceUnit.enuPriceUnitPoints
                        Summary = "Position Fixed Loss Stop with a stop of " + mafParamValue(0).ToString + " points."
                    Case enuPriceUnit.enuPriceUnitPercent
                        Summary = "Position Fixed Loss Stop with a stop of " + mafParamValue(0).ToString + " percent."
                    Case enuPriceUnit.enuPriceUnitATR

                        Summary = "Position Fixed Loss Stop with a stop of " + mafParamValue(0).ToString + " ATR."
                    Case Else
                        Summary = "Position Fixed Loss Stop with a stop of " + mafParamValue(0).ToString + "."
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary> Calculate exit. </summary>
    ''' <param name="bLong">           Specifies whether entry was long or short. </param>
    ''' <param name="oDP">             Reference to the Data Provider object. </param>
    ''' <param name="oIndicators">     Manages the indicators ( Currently not used ) </param>
    ''' <param name="lEntryRec">       Bar index of entry. </param>
    ''' <param name="fEntryValue">     Entry value, price if system based but option premium if position based.</param>
    ''' <param name="bCloseThruStop">  Specifies if intrabar exits should accept just the Open ( false) and thus miss actual stop hits or should try to match the actual Long (high) or short (low) stop. </param>
    ''' <param name="anLongAdvisor">   Array of longadvisors </param>
    ''' <param name="anShortAdvisor">  Array of shortadvisors </param>
    ''' <param name="aoPositions">     Array of position objects. </param>
    ''' <param name="tExitInfo">       User defined type of exit information.  Set or change exit information get a signal and exit level.  See definition. </param>
    ''' <remarks>
    ''' This routine sets the stop level given the input parameters. To exit on
    ''' the current bar, the bar index and level must be set in tExitInfo.
    ''' 
    ''' To indicate the stop is active, set tExitInfo.Active = True. All positions must
    ''' exit at the same stop level.
    ''' </remarks>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oIndicators As CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, _
                                       ByVal fEntryValue As Single, _
                                       ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Short, _
                                       ByVal anShortAdvisor() As Short, _
                                       ByVal aoPositions() As CPositionInfo, _
                                       ByRef tExitInfo As INSStops.TypeExitInfo)
        Dim sNativeInfo As String = String.Empty
        ' CalculateExitEx writes one level per bar into an array indexed by bar number. The
        ' scratch array must therefore span all NumRec bars, even though only tExitInfo is
        ' returned here.
        Try
            'Dummy stop level array
            Dim afStopLevels(oDP.NumRec - 1) As Single

            ' calculate exit levels
            CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, aoPositions, tExitInfo, afStopLevels)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' CalculateExitEx has no handler of its own, so its exceptions surface here.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary> Plot. </summary>
    ''' <param name="oDp">              Reference to the Data provider object. </param>
    ''' <param name="oSignals">         Reference to the Signals object. </param>
    ''' <param name="oIndicators">      Reference to the Indicators object. </param>
    ''' <param name="oPlot">            Plotting object. </param>
    ''' <param name="anLongAdvisor">    Array of longadvisors </param>
    ''' <param name="anShortAdvisor">  Array of longadvisors </param>
    ''' <remarks>
    ''' Overload with a procedure such that the stop will plot it self.  Suggested
    ''' code for multiple positions is to make sure there is an exit before plotting
    ''' a stop level for a given entry.
    ''' 
    ''' </remarks>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oSignals As CSignalsBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotBase, _
                              ByVal anLongAdvisor() As Short, _
                              ByVal anShortAdvisor() As Short)
        Dim sNativeInfo As String = String.Empty
        Dim afStops() As Single
        Dim afPlotPoints()() As Single
        Dim afLinePoints()() As Single
        Dim lBeginPlot() As Integer 'lBeginPlot(i) -> Position of point i in price array Plot function
        Dim alXCoord() As Short     'Contains the relative X coordinate of point i.
        Dim nNumPoints As Integer
        Dim bTradeIsLong As Boolean
        Dim lEntryRec As Integer
        Dim fEntryLevel As Single
        Dim lExitRec As Integer
        Dim lOrderNum As Integer
        Dim lFilledCts As Integer
        Dim bMoreTrades As Boolean
        Dim aoPositions() As CPositionInfo
        Try
            ' One array holds the levels of every trade. Each trade writes only the bars it scans,
            ' and its polyline is taken from its own entry to exit bars.
            ReDim afStops(oDP.NumRec - 1)

            'get first trade
            bMoreTrades = oSignals.GetNextTrade(0, lEntryRec, lExitRec, lOrderNum, lFilledCts, fEntryLevel, bTradeIsLong, aoPositions)


            ' The loop also ends at a trade whose entry bar is 0 or less, because the stop reads
            ' the bar before entry.
            While bMoreTrades And lEntryRec > 0
                'Fill variable afStops with the stoplevels of current trade
                Dim typExitInfo As INSStops.TypeExitInfo = Nothing
                ' Each trade gets a fresh exit record, and nExitBar bounds the scan at the trade's
                ' recorded exit. Passing False for bCloseThruStop makes the levels be tested
                ' against highs and lows.
                typExitInfo.nExitBar = lExitRec
                CalculateExitEx(bTradeIsLong, oDP, oIndicators, lEntryRec, fEntryLevel, False, anLongAdvisor, anShortAdvisor, aoPositions, typExitInfo, afStops)

                ' Compute plot Points and Discontinuities
                PlotPolyLine(lEntryRec, lExitRec, afStops, 0, afPlotPoints, afLinePoints, lBeginPlot, alXCoord, nNumPoints)

                'Scan next RecStart  and RecEnd pair
                bMoreTrades = oSignals.GetNextTrade(lOrderNum, lEntryRec, lExitRec, lOrderNum, lFilledCts, fEntryLevel, bTradeIsLong, aoPositions)
            End While

            ' Plot the lines
            PlotPriceMultiPolyLine(oPlot, _
                                   0, oDP.NumRec - 1, _
                                   afPlotPoints, afLinePoints, lBeginPlot, alXCoord, nNumPoints, _
                                   manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the loss amount into a position value, maps that value to a price level, then walks
    ''' the bars from entry. Each bar is tested against the level set on the previous bar and
    ''' recorded in afStopLevels. A hit moves nExitBar to that bar. The walk also ends quietly at
    ''' the nearest option expiry.
    ''' </summary>
    Private Sub CalculateExitEx( _
                                ByVal bLong As Boolean, _
                                ByVal oDP As CNSDPBase, _
                                ByVal oIndicators As CIndicatorLibBase, _
                                ByVal lEntryRec As Integer, _
                                ByVal fEntryValue As Single, _
                                ByVal bCloseThruStop As Boolean, _
                                ByVal anLongAdvisor() As Short, _
                                ByVal anShortAdvisor() As Short, _
                                ByVal aoPositions() As CPositionInfo, _
                                ByRef tExitInfo As INSStops.TypeExitInfo, _
                                ByRef afStopLevels() As Single _
                                )


        ' This is set before any early return, so every bail-out below still reports an active
        ' stop with nExitBar unchanged.
        tExitInfo.bActive = True
        ' The bar before entry supplies the close, the ATR and the first level, so entry must be
        ' at bar 1 or later.
        If lEntryRec <= 0 Then
            Exit Sub
        End If
        If oDP.Close(lEntryRec - 1) < 0 Then
            Exit Sub
        End If
        ' Handles special cases
        If mnUnit = enuPriceUnit.enuPriceUnitATR AndAlso CInt(mafParamValue(P2)) <= 0 Then Exit Sub

        Dim afHigh() As Single          'Array of  high prices from NSDP
        Dim afLow() As Single           'Array of  low prices from NSDP
        Dim bCurrPositive As Boolean
        Dim bOptionsPresent As Boolean
        Dim dtNext As Date
        Dim fPosValueAtStart As Double
        Dim fCurrentPriceLevel As Single
        Dim fStopValue As Single
        Dim lFirstRecEx As Integer
        Dim lRec As Integer
        Dim lPos As Integer

        ' calculate the first day we can exit
        If mafParamValue(P3) > 0 Then
            ' The last scanned bar is capped at P3 bars after entry when that comes before the
            ' current exit. Example: entry 50, P3 of 10 and exit 80 scan bars 50 to 60; with exit
            ' 55 the scan covers 50 to 55.
            If lEntryRec + mafParamValue(P3) < tExitInfo.nExitBar Then
                lFirstRecEx = lEntryRec + CInt(mafParamValue(P3))
            Else
                lFirstRecEx = tExitInfo.nExitBar
            End If
        Else
            lFirstRecEx = tExitInfo.nExitBar
        End If

        ' With bCloseThruStop set, both arrays hold closes, so only a close through the level
        ' fires the stop. Otherwise the bar's low or high is tested.
        If bCloseThruStop Then
            afHigh = oDP.ArrClose()
            afLow = oDP.ArrClose()
        Else
            afHigh = oDP.ArrHigh()
            afLow = oDP.ArrLow()
        End If

        ' get nearest expiration
        dtNext = oDP.Date(oDP.NumRec - 1).AddDays(1)
        ' The search starts one day past the last bar. Without option legs, the expiry test in the
        ' bar loop therefore never stops a bar dated up to the last bar.
        For lPos = 0 To aoPositions.Length - 1
            If aoPositions(lPos).SymbolType = enuSymbolType.enuSymbolTypeOption _
            AndAlso aoPositions(lPos).Contract.ExpirationDate < dtNext Then
                dtNext = aoPositions(lPos).Contract.ExpirationDate
            End If
        Next

        ' get value of position at beginning of stop
        fPosValueAtStart = CTradeStats.PositionValueAtEntry(aoPositions)

        ' position value at which the stop fires
        fStopValue = fPosValueAtStart - CalculateOffset(aoPositions, oDP, lEntryRec)

        ' Values near zero are clamped to a magnitude of 0.001, keeping their sign. Example:
        ' 0.0004 becomes 0.001, -0.0002 becomes -0.001, and 0 becomes 0.001.
        If Abs(fStopValue) <= 0.001F Then fStopValue = 0.001F * TIIf(fStopValue < 0, -1.0F, 1.0F)

        ' determine if any options present
        For lPos = 0 To aoPositions.Length - 1
            ' Once the flag is set it stays True, so it ends True if any leg is an option.
            If Not bOptionsPresent AndAlso aoPositions(lPos).SymbolType <> enuSymbolType.enuSymbolTypeOption Then
                bOptionsPresent = False
            Else
                bOptionsPresent = True
            End If
        Next

        ' calculate next level
        If Not PositionValueToPrice(fStopValue, aoPositions, oDP, lEntryRec - 1, oDP.Close(lEntryRec - 1), True, fCurrentPriceLevel, bCurrPositive) Then Exit Sub

        ' The first level is derived at the bar before entry, with that bar's close passed in, and
        ' is then rounded to the tick size.
        fCurrentPriceLevel = RoundLevel(fCurrentPriceLevel, oDP.TickSize)

        ' Current and next levels start equal, so the entry bar is tested against this level.
        tExitInfo.fNextLossLevel = fCurrentPriceLevel
        tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

        'Find Curr and nextLevels for each Date
        For lRec = lEntryRec To lFirstRecEx
            ' stop has passed expiration, don't use it
            If oDP.Date(lRec) >= dtNext Then
                ' From the nearest expiry date on, no stop applies. The walk ends with nExitBar
                ' unchanged.
                Exit Sub
            End If

            ' The level tested on a bar is the one derived at the end of the previous bar, so a
            ' bar's own prices never move its own stop.
            tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

            ' The level is recorded before the hit test, so the bar where the stop fires still
            ' shows its level when plotted.
            afStopLevels(lRec) = tExitInfo.fCurrentLossLevel
            ' Test for and set Exit Stop (if hit exit position )
            If tExitInfo.bActive Then
                ' When bCurrPositive is set, the level is hit by a low at or below it. Otherwise
                ' it is hit by a high at or above it.
                If (bCurrPositive) Then
                    If (afLow(lRec) <= tExitInfo.fCurrentLossLevel) Then
                        tExitInfo.nExitBar = lRec
                        tExitInfo.bDirection = bCurrPositive
                        tExitInfo.nSigExit = TL1StopCodes.ToClosePosition
                        Exit Sub
                    End If
                Else
                    If (afHigh(lRec) >= tExitInfo.fCurrentLossLevel) Then
                        tExitInfo.nExitBar = lRec
                        tExitInfo.bDirection = bCurrPositive
                        tExitInfo.nSigExit = TL1StopCodes.ToClosePosition
                        Exit Sub
                    End If
                End If
            End If
            ' Without option legs, the level from the bar before entry holds for the whole walk.
            ' With option legs it is re-derived at each bar, seeded with the previous level, and a
            ' failed conversion ends the walk.
            If bOptionsPresent Then
                ' make sure options exist (we may not have seen their price in the past to initialize calculation
                If Not PositionValueToPrice(fStopValue, aoPositions, oDP, lRec, tExitInfo.fNextLossLevel, True, fCurrentPriceLevel, bCurrPositive) Then Exit Sub

                fCurrentPriceLevel = RoundLevel(fCurrentPriceLevel, oDP.TickSize)
            End If

            tExitInfo.fNextLossLevel = fCurrentPriceLevel
            ' bDirection is kept in step with the level that the next bar will be tested against.
            tExitInfo.bDirection = bCurrPositive

        Next lRec

    End Sub


    ''' <summary> Calculate parameter. </summary> 
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, _
                                        ByRef fStopLevel As Single, _
                                        ByVal oDP As CNSDPBase, _
                                        ByVal oIndicators As CIndicatorLibBase, _
                                        ByVal lEntryRec As Integer, _
                                        ByVal lEndRec As Integer, _
                                        ByVal bLong As Boolean, _
                                        ByVal aoPositions() As CPositionInfo _
                                        )
        ' Derives the parameter from a given stop level. It values the positions at the date of
        ' lEndRec with fStopLevel passed as the price, takes the drop from the entry value, and
        ' converts that drop to the current unit.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim fOffset As Single
            Dim fStopValue As Double
            ' An entry at bar 0 or before leaves the parameter as it was.
            If lEntryRec <= 0 Then
                Exit Sub
            End If
            'Calculate Stop Value at EndRec
            fStopValue = CTradeStats.PositionValue(aoPositions, oDP, oDP.Date(lEndRec), fStopLevel)

            ' Example: an entry value of 1000 and a value of 850 at the stop level give an offset
            ' of 150.
            fOffset = CTradeStats.PositionValueAtEntry(aoPositions) - fStopValue
            mafParamValue(P1) = CalculateParamFromOffset(aoPositions, oDP, lEntryRec, fOffset)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Converts the loss parameter into a drop in position value. CurrencyPercent and any unit
    ''' without a case give 0, which places the stop at the entry value.
    ''' </summary>
    Private Function CalculateOffset(ByVal aoPositions() As CPositionInfo, ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer) As Single
        Dim fResult As Single
        Select Case mnUnit


            Case enuPriceUnit.enuPriceUnitPercent
                ' Percent of margin. Example: a margin of 2000 and a parameter of 10 give 2000 ×
                ' 10 × 0.01 = 200.
                fResult = CTradeStats.Margin(aoPositions, 1.0F) * mafParamValue(0) * 0.01
            Case enuPriceUnit.enuPriceUnitPoints
                fResult = mafParamValue(0)

            Case enuPriceUnit.enuPriceUnitATR
                Dim fATR As Single
                ' ATR over P2 bars, taken at the bar before entry. Example: an ATR of 1.5 with a
                ' parameter of 3 gives 4.5.
                fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(P2)))
                fResult = fATR * mafParamValue(0)
            Case enuPriceUnit.enuPriceUnitCurrencyPercent
                fResult = 0

        End Select
        Return fResult
    End Function

    ''' <summary>
    ''' This is the inverse of CalculateOffset: it turns a drop in value back into the parameter's
    ''' unit. A unit with no case returns 0.
    ''' </summary>
    Private Function CalculateParamFromOffset(ByVal aoPositions() As CPositionInfo, ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fOffset As Single) As Single
        Dim fNumSharesORContracts As Double
        Select Case mnUnit

            Case enuPriceUnit.enuPriceUnitPercent
                fNumSharesORContracts = CTradeStats.Margin(aoPositions, 1.0F)
                ' With zero margin the current parameter is returned rather than dividing by zero.
                ' Example: an offset of 200 on a margin of 2000 gives 10.
                If fNumSharesORContracts = 0 Then
                    Return mafParamValue(0)
                Else
                    Return fOffset * 100 / fNumSharesORContracts
                End If
            Case enuPriceUnit.enuPriceUnitPoints
                Return fOffset
            Case enuPriceUnit.enuPriceUnitATR
                Dim fATR As Single
                fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(P2)))
                ' The offset is divided only by a positive ATR below 1.0E+38; otherwise the
                ' current parameter is kept. Example: an offset of 4.5 over an ATR of 1.5 gives 3.
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                    Return fOffset / fATR
                Else
                    Return mafParamValue(0)
                End If
            Case enuPriceUnit.enuPriceUnitCurrencyPercent
                Return 0
        End Select
    End Function
End Class
