' Draws a chart of an options position's profit, as a percent of margin, across a range of
' underlying prices. Initialize stores the inputs, then CalculateProfit fills three parallel
' 101-point arrays, DetermineScales maps them onto the control's pixel area, and Refresh leads to
' the Paint handler, which calls DrawCurves. That order matters because each step reads what the
' one before it wrote. A resize reruns only the scaling, so the profit arrays persist until
' Initialize is called again.
Imports System.Drawing.Drawing2D

Imports VTBase70
Imports VTCore70
Imports VTUtility70

Friend Class ctlProfitCurves

    ''' <summary>
    ''' Pixel margin kept clear on every side of the plot area.
    ''' </summary>
    Private Const OFFSET As Integer = 5
    Private moDP As COTDPBase
    Private mnCurrentRec As Integer
    Private maoPositions() As CPositionInfo
    Private mfCommissionsPerContract As Single
    Private mfIVMultiplier As Single
    Private mfProfitLevel As Single
    Private mfLossLevel As Single
    ''' <summary>
    ''' Parallel arrays indexed 0 to 100: the price at each point, profit at expiration and profit
    ''' at the current bar, each profit being a percent of margin.
    ''' </summary>
    Private mafPrice() As Single
    Private mafProfitAtExpiration() As Single
    Private mafProfitAtCurrentBar() As Single
    ''' <summary>
    ''' Device scale is the pixel rectangle; user scale spans price on X and profit percent on Y.
    ''' </summary>
    Private mtDevScale As tScale
    Private mtUserScale As tScale
    ''' <summary>
    ''' Unpadded profit extremes, kept for the right-hand percent labels.
    ''' </summary>
    Private mfMax As Single
    Private mfMin As Single

    Friend Sub Initialize(ByVal oDP As COTDPBase, ByVal nCurrentRec As Integer, _
                          ByVal aoPositions() As CPositionInfo, ByVal bEditable As Boolean, _
                          ByVal fCommissionsPerContract As Single, ByVal fIVMultiplier As Single, _
                          ByVal fLossLevel As Single, ByVal fProfitLevel As Single)
        moDP = oDP
        maoPositions = aoPositions
        mnCurrentRec = nCurrentRec
        mfCommissionsPerContract = fCommissionsPerContract
        mfIVMultiplier = fIVMultiplier
        mfProfitLevel = fProfitLevel
        mfLossLevel = fLossLevel
        ' Profit is computed before scaling, since DetermineScales reads the arrays
        ' CalculateProfit fills.
        CalculateProfit()
        DetermineScales()
        Refresh()
    End Sub

    Private Sub CalculateProfit()

        ' 1/1/1970 serves as a "not yet set" marker, so the first option found sets the expiration
        ' and later ones only lower it.
        Dim dtExpiration As Date = #1/1/1970#
        Dim dt As Date
        Dim dCurrent As Double
        Dim dMargin As Double
        Dim i As Integer
        Dim iRecord As Integer
        Dim fATR As Single
        Dim fError As Single
        Dim fSpread As Single
        Dim fMax As Single
        Dim fMin As Single

        ' Arrays are sized before the early exits, so with no data they hold 101 zeros rather than
        ' Nothing.
        ReDim mafPrice(100)
        ReDim mafProfitAtExpiration(100)
        ReDim mafProfitAtCurrentBar(100)
        If moDP Is Nothing Then Exit Sub
        If moDP.NumRec <= 0 Then Exit Sub
        ' Builds the price range from option strikes only; fMin = 0 is treated as unset, so the
        ' first strike seen always takes it.
        For i = 0 To maoPositions.Length - 1
            If maoPositions(i).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                If (maoPositions(i).Contract.ExpirationDate < dtExpiration) OrElse (dtExpiration = #1/1/1970#) Then
                    dtExpiration = maoPositions(i).Contract.ExpirationDate
                End If
                If maoPositions(i).Contract.StrikePrice > fMax Then
                    fMax = maoPositions(i).Contract.StrikePrice
                End If
                If (maoPositions(i).Contract.StrikePrice < fMin) Or (fMin = 0) Then
                    fMin = maoPositions(i).Contract.StrikePrice
                End If
            End If
        Next i
        ' Loss and profit levels widen the range only when they exceed one hundredth of the
        ' current close.
        If (mfLossLevel > moDP.Close(mnCurrentRec) / 100) AndAlso (mfLossLevel > fMax) Then
            fMax = mfLossLevel
        End If
        If (mfLossLevel > moDP.Close(mnCurrentRec) / 100) AndAlso ((mfLossLevel < fMin) Or (fMin = 0)) Then
            fMin = mfLossLevel
        End If
        If (mfProfitLevel > moDP.Close(mnCurrentRec) / 100) AndAlso (mfProfitLevel > fMax) Then
            fMax = mfProfitLevel
        End If
        If (mfProfitLevel > moDP.Close(mnCurrentRec) / 100) AndAlso ((mfProfitLevel < fMin) Or (fMin = 0)) Then
            fMin = mfProfitLevel
        End If
        ' With no strikes or levels, the range collapses onto the current close and is widened
        ' only by the ATR padding below.
        If fMin = 0 Then
            fMin = moDP.Close(mnCurrentRec)
        End If
        If fMax = 0 Then
            fMax = fMin
        End If
        ' Without options there is no expiration, so a date one month after the current bar is
        ' used.
        If dtExpiration = #1/1/1970# Then
            dtExpiration = moDP.Date(mnCurrentRec).AddMonths(1)
        End If
        ' Pads ten ATRs each side and clamps at zero. Example: strikes 95 and 105 with ATR 1.5
        ' give a range of 80 to 120.
        fATR = moDP.ATR(mnCurrentRec)
        fMin -= (10 * fATR)
        fMax += (10 * fATR)
        If fMin < 0 Then
            fMin = 0
        End If
        fMin = System.Math.Round(fMin)
        fMax = System.Math.Round(fMax)

        dCurrent = CTradeStats.PositionValueAtEntry(maoPositions)
        fError = CTradeStats.ErrorAtEntry(maoPositions, mnCurrentRec, moDP.Date(mnCurrentRec), moDP.Close(mnCurrentRec))
        fSpread = CTradeStats.CalcOptionBidAskSpread(maoPositions)
        dt = moDP.Date(mnCurrentRec)
        dMargin = CTradeStats.Margin(maoPositions, 1)

        ' Zero margin or entry value is replaced by 1 so the percent formulas below never divide
        ' by zero.
        If dMargin = 0 Then
            dMargin = 1
        End If
        If dCurrent = 0 Then
            dCurrent = 1
        End If
        iRecord = moDP.FindRecordByDate(dt)
        ' Steps by (fMax - fMin)/101, so the last point is forced to fMax. With 80 to 120, i = 50
        ' gives 99.80 and i = 100 gives 120 instead of 119.60.
        For i = 0 To 100
            mafPrice(i) = fMin + (fMax - fMin) * (CSng(i) / 101)
            If i = 100 Then
                mafPrice(i) = fMax
            End If
            ' Profit at expiration (no time value)
            Dim dBaseProfit As Double = CTradeStats.PositionValueWithIV(maoPositions, iRecord, mfIVMultiplier, dtExpiration, mafPrice(i), mfCommissionsPerContract, 0, fSpread)
            ' Percent return on margin. Example: value 1200, entry 1000, margin 4000 gives 5.
            mafProfitAtExpiration(i) = 100 * (dBaseProfit - dCurrent) / dMargin
            ' profit with no IV change but at the current bar date.
            Dim dProfit As Double = CTradeStats.PositionValueWithIV(maoPositions, iRecord, 0, dt, mafPrice(i), mfCommissionsPerContract, fError, fSpread)
            mafProfitAtCurrentBar(i) = 100 * (dProfit - dCurrent) / dMargin
        Next i

    End Sub

    Private Sub DetermineScales()

        Dim fMax As Single
        Dim fMin As Single
        Dim i As Integer
        Const VERTICALSCALEHEIGHT As Integer = 40
        Const HORIZONTALSCALEHEIGHT As Integer = 25

        ' make sure data has been calculated
        If mafProfitAtExpiration Is Nothing Then Exit Sub


        ' set the device scale.
        mtDevScale.fOriginX = OFFSET
        mtDevScale.fOriginY = OFFSET
        ' The plot leaves room at the right for percent labels and at the bottom for price labels.
        mtDevScale.fWidth = Width - 2 * OFFSET - VERTICALSCALEHEIGHT
        mtDevScale.fHeight = Height - 2 * OFFSET - HORIZONTALSCALEHEIGHT
        ' find max and min to scale by
        fMin = mafProfitAtExpiration(0)

        ' fMax starts at zero, so the top of the range is never below zero. Both curves feed the
        ' extremes so neither is clipped.
        For i = 0 To mafProfitAtExpiration.Length - 1
            If mafProfitAtExpiration(i) > fMax Then fMax = mafProfitAtExpiration(i)
            If mafProfitAtExpiration(i) < fMin Then fMin = mafProfitAtExpiration(i)
            If mafProfitAtCurrentBar(i) > fMax Then fMax = mafProfitAtCurrentBar(i)
            If mafProfitAtCurrentBar(i) < fMin Then fMin = mafProfitAtCurrentBar(i)
        Next i
        mfMax = fMax
        mfMin = fMin
        ' make the scale look nice.
        If fMin > -100 Then fMin = TIIf(fMin * 2 < -100, -100, fMin * 2)
        If fMax < 100 Then fMax = 100
        mtUserScale.fOriginX = mafPrice(0)
        ' The origin is at the top with a negative height, so larger profits map to smaller pixel
        ' Y values.
        mtUserScale.fOriginY = fMax
        mtUserScale.fWidth = mafPrice(mafPrice.Length - 1) - mafPrice(0)
        mtUserScale.fHeight = fMin - fMax

    End Sub

    Private Sub DrawCurves(ByVal oGraphics As Graphics)

        Dim i As Integer
        Dim fXDiff As Single
        Dim fXDev As Single
        Dim fYDev As Single
        Dim mtDevPoints() As PointF
        Dim sLabel As String
        Dim penDash As Pen
        Const VERTICALSCALEHEIGHT As Integer = 40

        ' make sure data has been calculated
        If mafProfitAtExpiration Is Nothing Then Exit Sub

        ' Maps profit 0 to a pixel Y and draws the break-even line across the plot.
        CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mafPrice(0), 0, 0, fYDev)
        oGraphics.DrawLine(Pens.Black, mtDevScale.fOriginX, fYDev, mtDevScale.fOriginX + mtDevScale.fWidth, fYDev)

        ' Each option strike gets a vertical black line.
        For i = 0 To maoPositions.Length - 1
            If maoPositions(i).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, maoPositions(i).Contract.StrikePrice, 0, fXDev, 0)
                oGraphics.DrawLine(Pens.Black, fXDev, mtDevScale.fOriginY, fXDev, mtDevScale.fOriginY + mtDevScale.fHeight)
            End If
        Next i
        ' Loss and profit levels appear as dashed red and dark green verticals when positive. Each
        ' pen is disposed right after use.
        If mfLossLevel > 0 Then
            penDash = New Pen(Drawing.Color.Red)
            penDash.DashStyle = Drawing2D.DashStyle.Dash
            CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mfLossLevel, 0, fXDev, 0)
            oGraphics.DrawLine(penDash, fXDev, mtDevScale.fOriginY, fXDev, mtDevScale.fOriginY + mtDevScale.fHeight)
            penDash.Dispose()
        End If
        If mfProfitLevel > 0 Then
            penDash = New Pen(Drawing.Color.DarkGreen)
            penDash.DashStyle = Drawing2D.DashStyle.Dash
            CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mfProfitLevel, 0, fXDev, 0)
            oGraphics.DrawLine(penDash, fXDev, mtDevScale.fOriginY, fXDev, mtDevScale.fOriginY + mtDevScale.fHeight)
            penDash.Dispose()
        End If

        ' The price extremes are labelled under the left and right edges. The right label is
        ' shifted left by its measured width so it stays inside the control.
        sLabel = Format(mtUserScale.fOriginX, "currency")
        oGraphics.DrawString(sLabel, Font, Brushes.Black, mtDevScale.fOriginX - 4, mtDevScale.fOriginY + mtDevScale.fHeight + 5)

        sLabel = Format(mtUserScale.fOriginX + mtUserScale.fWidth, "currency")
        fXDiff = oGraphics.MeasureString(sLabel, Font).Width - 4
        oGraphics.DrawString(sLabel, Font, Brushes.Black, mtDevScale.fOriginX + mtDevScale.fWidth - fXDiff, mtDevScale.fOriginY + mtDevScale.fHeight + 5)

        ' The profit values are percents, so dividing by 100 suits the "0.0%" format, which
        ' multiplies by 100. Labels are centred vertically on their mapped Y.
        sLabel = Format(mfMax / 100, "0.0%")
        CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, 0, mfMax, 0, fYDev)
        oGraphics.DrawString(sLabel, Font, Brushes.Black, mtDevScale.fOriginX + mtDevScale.fWidth, fYDev - Font.GetHeight / 2)

        sLabel = Format(mfMin / 100, "0.0%")
        CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, 0, mfMin, 0, fYDev)
        oGraphics.DrawString(sLabel, Font, Brushes.Black, mtDevScale.fOriginX + mtDevScale.fWidth, fYDev - Font.GetHeight / 2)

        ' The current-bar curve is drawn in gray first, so the blue expiration curve lies on top
        ' where they overlap.
        ReDim mtDevPoints(mafProfitAtCurrentBar.Length - 1)
        For i = 0 To mafProfitAtCurrentBar.Length - 1
            CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mafPrice(i), mafProfitAtCurrentBar(i), mtDevPoints(i).X, mtDevPoints(i).Y)
        Next i
        oGraphics.DrawLines(Pens.DarkGray, mtDevPoints)

        ReDim mtDevPoints(mafProfitAtExpiration.Length - 1)
        For i = 0 To mafProfitAtExpiration.Length - 1
            CUtility.ScaleCoordinates(mtUserScale, False, mtDevScale, False, mafPrice(i), mafProfitAtExpiration(i), mtDevPoints(i).X, mtDevPoints(i).Y)
        Next i
        oGraphics.DrawLines(Pens.Blue, mtDevPoints)

    End Sub

    ' occurs when the user changes the display. We have to recalculate the display mtDevScale.
    Private Sub ctlProfitCurves_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        ' The exception filter fills this with native stack information before the catch block
        ' logs it.
        Dim sNativeStackTrace As String = String.Empty

        Try

            ' Width and Height feed the device scale, so a resize must rescale before repainting.
            DetermineScales()
            Refresh()

        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackTrace)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, True)
        End Try

    End Sub

    Private Sub ctlProfitCurves_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim sNativeStackTrace As String = String.Empty

        Try

            ' Every paint redraws the whole chart from the stored arrays and scales without
            ' recomputing profit.
            DrawCurves(e.Graphics)

        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackTrace)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, True)
        End Try
    End Sub

End Class
