Public Class CDevPivots

    Friend Shared Function bInitializePivots(ByRef afHigh() As Single, ByRef afLow() As Single, _
                                ByRef afClose() As Single, ByRef nPivotType As Integer, _
                                ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, _
                                ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, _
                                ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, _
                                ByRef bSignalOK As Boolean, ByVal PivotCount As Integer, _
                                ByVal nStart As Integer) As Boolean

        ' This sub initializes the starting high and low pivots. For a simple
        '  ZigZag we don't need 3 high/low points, but for other approaches (as yet
        '  unvented) this could be expanded

        Dim n As Integer

        ' Slot 0 is left out here. Only one of the slot 0 pairs is set below, depending on
        ' direction.
        For n = 1 To PivotCount - 1
            afHighPivot(n) = afClose(nStart)
            afLowPivot(n) = afClose(nStart)
            anLowBar(n) = nStart
            anHighBar(n) = nStart
        Next n

        ' This code sets the initial pivot type. It is hard wired for a 1 bar fractal.
        '   Also sets signal to false 


        If afHigh(nStart) > afHigh(nStart - 1) Then
            nPivotType = 1

            anLowBar(0) = nStart
            afLowPivot(0) = afLow(nStart)
            fNewPivot = afHigh(nStart)
            nNewPivotBar = nStart

        Else
            nPivotType = -1
            anHighBar(0) = nStart
            afHighPivot(0) = afHigh(nStart)
            fNewPivot = afLow(nStart)
            nNewPivotBar = nStart

        End If
        bSignalOK = False
    End Function

    Friend Shared Function bCalculatePivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                                ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, _
                                ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, _
                                ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, _
                                ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, _
                                ByVal fPivotSense As Single, ByRef bSignalOK As Boolean, ByRef afATR() As Single) As Boolean

        ' The purpose of this sub is to independedntly calculate pivots based on the input afMeasure
        ' vector. Inputs are driven singleendently of what is used to create the pivot line
        '
        ' An array (n element) containes the last n-1 pivot points; afPivot(0) is always the current one

        Dim nPivotCount As Integer, n As Integer
        ' The high arrays are indexed with this same count, so they must be at least as long as
        ' the low arrays.
        nPivotCount = afLowPivot.Length()
        bCalculatePivots = False

        If nPivotType > 0 Then
            ' Tracking a High, a new high will reset
            If fHigh > fNewPivot Then                       ' This is a new high, so reseting
                fNewPivot = fHigh
                nNewPivotBar = nRec
            Else                                    ' Otherwise measure against the Pivot Sense to see if we pivot to a low
                ' A reversal needs afMeasure to fall more than fPivotSense ATRs below its value on
                ' the pivot bar. For example, with a pivot-bar measure of 100, sense 2 and ATR
                ' 1.5, the threshold is 97, so 96.9 confirms it.
                If afMeasure(nRec) < afMeasure(nNewPivotBar) - fPivotSense * afATR(nRec) Then
                    ' Need to roll off the n-1 pivots, then add the last pivot
                    For n = nPivotCount - 1 To 1 Step -1
                        ' The copy runs from the top down so that each slot is read before it is
                        ' overwritten. The oldest entry drops off.
                        afHighPivot(n) = afHighPivot(n - 1)
                        anHighBar(n) = anHighBar(n - 1)
                    Next n
                    afHighPivot(0) = fNewPivot
                    anHighBar(0) = nNewPivotBar
                    nPivotType = -1
                    ' The reversal bar's own low is the first candidate for the opposite extreme.
                    fNewPivot = fLow
                    nNewPivotBar = nRec
                    ' bSignalOK is only ever set True here. It stays True until the caller or
                    ' bInitializePivots clears it.
                    bSignalOK = True
                End If
            End If
        ElseIf nPivotType < 0 Then
            ' Tracking a Low, a new Low will reset
            If fLow < fNewPivot Then                       ' This is a new low, so reseting
                fNewPivot = fLow
                nNewPivotBar = nRec
            Else                                    ' New Low 
                If afMeasure(nRec) > afMeasure(nNewPivotBar) + fPivotSense * afATR(nRec) Then
                    ' Need to roll off the n-1 pivots, theenadd to first element
                    For n = nPivotCount - 1 To 1 Step -1
                        afLowPivot(n) = afLowPivot(n - 1)
                        anLowBar(n) = anLowBar(n - 1)
                    Next n
                    afLowPivot(0) = fNewPivot
                    anLowBar(0) = nNewPivotBar
                    nPivotType = 1
                    fNewPivot = fHigh
                    nNewPivotBar = nRec
                    bSignalOK = True
                End If
            End If
        End If

        ' True only once both the oldest and next-oldest slots hold different bars in the low
        ' history and in the high history. Initialisation gives every slot from 1 up the same
        ' start bar, so this stays False until enough pivots of each kind have rolled through.
        ' PivotCount must be at least 2.
        If ((anLowBar(nPivotCount - 1) <> anLowBar(nPivotCount - 2)) And _
            (anHighBar(nPivotCount - 1) <> anHighBar(nPivotCount - 2))) Then
            bCalculatePivots = True
        End If
    End Function

    Friend Shared Function bCalculateGuppyPivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                            ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, _
                            ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, _
                             ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, _
                            ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, _
                            ByRef bSignalOK As Boolean, ByRef fTarget As Single, ByRef afCBL() As Single, ByRef afCBH() As Single) As Single

        ' The purpose of this sub is to independedntly calculate pivots based on the input afMeasure
        ' vector. Inputs are driven singleendently of what is used to create the pivot line
        '
        ' An array (n element) containes the last n-1 pivot points; afPivot(0) is always the current one

        Dim nPivotCount As Integer, n As Integer
        nPivotCount = afLowPivot.Length()
        bCalculateGuppyPivots = False

        If nPivotType > 0 Then
            ' Tracking a High, a new high will reset
            If fHigh > fNewPivot Then                       ' This is a new high, so reseting
                fNewPivot = fHigh
                nNewPivotBar = nRec
                ' The target only ratchets up toward the lower band while a high is tracked, so it
                ' acts as a trailing level.
                fTarget = System.Math.Max(fTarget, afCBL(nRec))
                bCalculateGuppyPivots = 0
            Else                                    ' Otherwise measure against the Pivot Sense to see if we pivot to a low
                ' The pivot is confirmed once afMeasure closes under the trailing target, whatever
                ' the distance.
                If afMeasure(nRec) < fTarget Then
                    ' Need to roll off the n-1 pivots, then add the last pivot
                    For n = nPivotCount - 1 To 1 Step -1
                        afHighPivot(n) = afHighPivot(n - 1)
                        anHighBar(n) = anHighBar(n - 1)
                    Next n
                    afHighPivot(0) = fNewPivot
                    anHighBar(0) = nNewPivotBar
                    nPivotType = -1
                    fNewPivot = fLow
                    nNewPivotBar = nRec
                    bSignalOK = True
                    ' The return value is the level that was crossed. Every non-reversal path
                    ' returns 0.
                    bCalculateGuppyPivots = fTarget
                    ' Low tracking starts its target at the upper band, which then only moves down
                    ' through Min.
                    fTarget = afCBH(nRec)
                Else
                    fTarget = System.Math.Max(fTarget, afCBL(nRec))
                    bCalculateGuppyPivots = 0
                End If
            End If
        ElseIf nPivotType < 0 Then
            ' Tracking a Low, a new Low will reset
            If fLow < fNewPivot Then                       ' This is a new low, so reseting
                fNewPivot = fLow
                nNewPivotBar = nRec
                ' While a new low is being made, the target still trails down with the upper band.
                fTarget = System.Math.Min(fTarget, afCBH(nRec))
                bCalculateGuppyPivots = 0
            Else                                    ' New Low 
                If afMeasure(nRec) > fTarget Then
                    ' Need to roll off the n-1 pivots, theenadd to first element
                    For n = nPivotCount - 1 To 1 Step -1
                        afLowPivot(n) = afLowPivot(n - 1)
                        anLowBar(n) = anLowBar(n - 1)
                    Next n
                    afLowPivot(0) = fNewPivot
                    anLowBar(0) = nNewPivotBar
                    nPivotType = 1
                    fNewPivot = fHigh
                    nNewPivotBar = nRec
                    bSignalOK = True
                    bCalculateGuppyPivots = fTarget
                    fTarget = afCBL(nRec)
                Else
                    fTarget = System.Math.Min(fTarget, afCBH(nRec))
                    bCalculateGuppyPivots = 0
                End If
            End If
        Else
            bCalculateGuppyPivots = 0
        End If

    End Function

End Class
