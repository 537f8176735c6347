' Models one condition of a trade plan: a list of plan orders, an optional virtual trigger that is
' either a compiled stop or a scripted Boolean rule, and the state left by evaluating it. ToBinary
' and FromBinary share one stream layout whose order and stop sections appear only for certain
' condition and virtual types. When loading or cloning, a live stop is rebuilt by name from a stop
' collection and given the saved parameter values. TestStop and TestTickStop run the stop's
' CalculateExit and cache rounded current and next levels and the met flag, while the TestVBA
' variants load a script function and look for the first true bar. The live stop (moStop) and its
' serializable snapshot (mtStopInfo) are kept in step by the Stop setter and RefreshStopInfo, both
' through UpdateStopInfo.
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBrokerageUtility70
Imports VTUtility70

''' <summary>
''' Every interface member is implemented Private, so callers reach it only through ITradeCondition;
''' NextLevel is the one Public member and ConditionTypeToString the one Friend helper.
''' </summary>
Public Class CTradeCondition
    Implements ITradeCondition

    ''' <summary>
    ''' Decides which sections ToBinary, FromBinary and Clone handle: orders for enuOrder and
    ''' enuBoth, stop info for enuVirtual, or for enuBoth when the virtual type is enuStop.
    ''' </summary>
    Private mnConditionType As ITradeCondition.enuConditionType
    ''' <summary>
    ''' Picks stop or VBA rule for the summary and validation; with enuBoth it also decides whether
    ''' stop info is serialized.
    ''' </summary>
    Private mnVirtualType As ITradeCondition.enuVirtualType
    ''' <summary>
    ''' Live stop used by the tests and Plot; it stays Nothing after loading when its name is not in
    ''' the stop collection, and then only mtStopInfo holds the settings.
    ''' </summary>
    Private moStop As CStopBase
    ''' <summary>
    ''' Serializable snapshot of the stop: name, parameter names and values, entry calc option,
    ''' close-price flag and unit.
    ''' </summary>
    Private mtStopInfo As ITradeCondition.TypeStopInfo
    Private mlistOrders As New List(Of ITradePlanOrder)
    ''' <summary>
    ''' ValidateCondition accepts 0 or a step index after the current step and below the step total.
    ''' </summary>
    Private mnNextStep As Integer
    ''' <summary>
    ''' Written by the stop tests and TestVBARule; TestVBARule only ever sets it to True.
    ''' </summary>
    Private mbConditionMet As Boolean
    Private mbSatisfied As Boolean
    Private mdDateSatisfied As Date
    Private mdDateModified As Date
    ''' <summary>
    ''' Reachable only through its property; neither serialized nor copied by Clone.
    ''' </summary>
    Private mdPriorDateModified As Date
    ''' <summary>
    ''' Cached by the stop tests after rounding to the tick size; serialized and cloned.
    ''' </summary>
    Private mdCurrentLevel As Double
    ''' <summary>
    ''' Cached by the stop tests; cloned but not serialized, so a loaded condition starts at 0.
    ''' </summary>
    Private mdNextLevel As Double
    Private mbStopAlwaysActive As Boolean
    Private mbSimBasedTesting As Boolean 'Flag for sim based testing of the TradeCondition object.
    ''' <summary>
    ''' The Adjusting getter ORs this with the Adjusting flag of each order.
    ''' </summary>
    Private mbAdjusting As Boolean
    Private mdAdjustedOffset As Double
    ''' <summary>
    ''' Starts empty rather than Nothing; ToBinary writes an empty string if it is set to Nothing.
    ''' </summary>
    Private msVBARule As String = String.Empty

    ''' <summary>
    ''' Display text for a condition type; any other value, enuUndefined included, falls to the Else
    ''' branch, so a value of 7 gives "Unknown condition type(7)".
    ''' </summary>
    Friend Shared Function ConditionTypeToString(ByVal nConditionType As ITradeCondition.enuConditionType) As String

        Select Case nConditionType
            Case ITradeCondition.enuConditionType.enuVirtual
                ConditionTypeToString = "Virtual Condition"
            Case ITradeCondition.enuConditionType.enuOrder
                ConditionTypeToString = "Order"
            Case ITradeCondition.enuConditionType.enuBoth
                ConditionTypeToString = "Virtual Condition + Order"
            Case Else
                ConditionTypeToString = "Unknown condition type(" & CInt(nConditionType) & ")"
        End Select

    End Function

    ''' <summary>
    ''' Writes the fields in the order ITradeCondition_FromBinary reads them.
    ''' </summary>
    Private Sub ITradeCondition_ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements ITradeCondition.ToBinary

        ' Both enums are written as Int16, which is what FromBinary reads back, so their values
        ' must fit in 16 bits.
        oWriter.Write(CShort(mnConditionType))
        oWriter.Write(CShort(mnVirtualType))

        ' An Int32 count goes first so FromBinary knows how many CTradePlanOrder objects to
        ' create; each order then writes its own fields.
        If mnConditionType = ITradeCondition.enuConditionType.enuOrder Or _
            mnConditionType = ITradeCondition.enuConditionType.enuBoth Then
            oWriter.Write(mlistOrders.Count)
            For Each oOrder As ITradePlanOrder In mlistOrders
                oOrder.ToBinary(oWriter)
            Next
        End If

        ' A pure virtual condition writes a stop section even when its virtual type is VBA,
        ' whereas enuBoth writes one only for a stop; FromBinary applies the same test, so the two
        ' conditions must stay identical.
        If mnConditionType = ITradeCondition.enuConditionType.enuVirtual Or _
        (mnConditionType = ITradeCondition.enuConditionType.enuBoth And mnVirtualType = ITradeCondition.enuVirtualType.enuStop) Then
            ' FromBinary reads this section as a byte-length name, an Int32 parameter count, a
            ' byte-length name and Single value for each parameter, then an Int32 entry option, a
            ' Boolean and an Int16 unit.
            StopInfoToBinary(oWriter, mtStopInfo, True)
        End If

        oWriter.Write(mdCurrentLevel)
        ' Dates are stored as OLE Automation doubles, which ToOADate and FromOADate convert both
        ' ways.
        oWriter.Write(mdDateSatisfied.ToOADate)
        oWriter.Write(mdDateModified.ToOADate)
        oWriter.Write(mbConditionMet)
        oWriter.Write(mbSatisfied)
        oWriter.Write(mnNextStep)
        ' BinaryWriter.Write(String) throws on Nothing, so a rule set to Nothing is written as an
        ' empty string and read back as empty.
        oWriter.Write(If(msVBARule, String.Empty))
        oWriter.Write(mbStopAlwaysActive)
        oWriter.Write(mbSimBasedTesting)

    End Sub

    ''' <summary>
    ''' Reads fields in exactly the order ToBinary writes them. Orders are appended to the existing
    ''' list, so loading into a condition that already holds orders adds to them. colStops and
    ''' oOTUtility are used only to rebuild the live stop; if colStops is Nothing or lacks the name,
    ''' moStop keeps its current value.
    ''' </summary>
    Private Sub ITradeCondition_FromBinary(ByVal oReader As System.IO.BinaryReader, ByVal colStops As System.Collections.SortedList, ByVal oOTUtility As IOTUtility) Implements ITradeCondition.FromBinary

        Dim nLength As Integer
        Dim nCount As Integer
        Dim oOrder As ITradePlanOrder
        Dim i As Integer

        mnConditionType = CType(oReader.ReadInt16(), ITradeCondition.enuConditionType)

        mnVirtualType = CType(oReader.ReadInt16(), ITradeCondition.enuVirtualType)

        If mnConditionType = ITradeCondition.enuConditionType.enuOrder Or _
            mnConditionType = ITradeCondition.enuConditionType.enuBoth Then

            nCount = oReader.ReadInt32

            For i = 0 To nCount - 1

                ' Each order reads its own fields from the same reader, which moves the stream
                ' past all the orders before the stop section.
                oOrder = New CTradePlanOrder
                oOrder.FromBinary(oReader)
                mlistOrders.Add(oOrder)

            Next i

        End If

        If mnConditionType = ITradeCondition.enuConditionType.enuVirtual Or _
        (mnConditionType = ITradeCondition.enuConditionType.enuBoth And mnVirtualType = ITradeCondition.enuVirtualType.enuStop) Then

            ' The name length is a single byte, so a name read this way holds at most 255
            ' characters.
            nLength = oReader.ReadByte
            mtStopInfo.sName = New String(oReader.ReadChars(nLength))
            mtStopInfo.nNumParams = oReader.ReadInt32

            ' The stop is built only when its saved name is a key in the collection; the settings
            ' are still read from the stream either way, so the stream stays aligned.
            If Not colStops Is Nothing AndAlso colStops.ContainsKey(mtStopInfo.sName) Then
                moStop = oOTUtility.CreateStop(colStops(mtStopInfo.sName))
            End If

            ' With a count of 0 the arrays are not resized and the loop below does not run.
            If (mtStopInfo.nNumParams > 0) Then

                ReDim mtStopInfo.asParamNames(mtStopInfo.nNumParams - 1)
                ReDim mtStopInfo.afParamValues(mtStopInfo.nNumParams - 1)

            End If

            For i = 0 To mtStopInfo.nNumParams - 1

                nLength = oReader.ReadByte
                mtStopInfo.asParamNames(i) = New String(oReader.ReadChars(nLength))
                mtStopInfo.afParamValues(i) = oReader.ReadSingle

                'Added ability to test a stop condition as order condition with all stop parameters (due to reaction based stop conditions on orders)
                If Not moStop Is Nothing AndAlso moStop.Compiled Then
                    ' A saved value goes to the live stop only when the parameter name at the same
                    ' index matches, ignoring case. If the stop's parameter order has changed,
                    ' mismatched slots keep whatever CreateStop gave them, while mtStopInfo still
                    ' holds the saved values.
                    If (StrComp(mtStopInfo.asParamNames(i), moStop.ParameterName(i), CompareMethod.Text) = 0) Then
                        moStop.ParameterValue(i) = mtStopInfo.afParamValues(i)
                    End If
                End If

            Next i

            ' The entry option is stored as Int32 but the unit as Int16; the widths must match
            ' ToBinary's stop section.
            mtStopInfo.nEntryCalcOption = CType(oReader.ReadInt32(), INSStops.enuEntryCalcOptions)
            mtStopInfo.bUseClosePrice = oReader.ReadBoolean
            mtStopInfo.nUnit = CType(oReader.ReadInt16(), enuPriceUnit)

            'Added ability to test a stop condition as order condition with all stop parameter values, open, and price unit (due to reaction based stop conditions on orders)
            If Not moStop Is Nothing AndAlso moStop.Compiled Then
                moStop.EntryCalcOption = mtStopInfo.nEntryCalcOption
                moStop.UseClosePrice = mtStopInfo.bUseClosePrice
                moStop.Unit = mtStopInfo.nUnit
            End If

        End If

        mdCurrentLevel = oReader.ReadDouble
        ' Date.FromOADate is Shared, so calling it through the field does not use the field's old
        ' value.
        mdDateSatisfied = mdDateSatisfied.FromOADate(oReader.ReadDouble)
        mdDateModified = mdDateModified.FromOADate(oReader.ReadDouble)

        mbConditionMet = oReader.ReadBoolean
        mbSatisfied = oReader.ReadBoolean
        mnNextStep = oReader.ReadInt32
        msVBARule = oReader.ReadString
        mbStopAlwaysActive = oReader.ReadBoolean
        mbSimBasedTesting = oReader.ReadBoolean

    End Sub

    ''' <summary>
    ''' Evaluates the stop on bars (the tick flag passed to CalculateExit is False) and reports
    ''' levels, exit bar, activity, threshold and direction through ByRef arguments. If the stop is
    ''' Nothing or not compiled, the level and exit-bar arguments are left unchanged and the
    ''' previous mbConditionMet is returned.
    ''' </summary>
    Private Function ITradeCondition_TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean Implements ITradeCondition.TestStop

        Dim dOpen As Double

        Dim oStopExitInfo As INSStops.TypeExitInfo

        ' Cleared first so callers see inactive and 0 whenever the stop is not evaluated.
        bActive = False
        fThreshold = 0

        If Not moStop Is Nothing AndAlso moStop.Compiled Then

            If moStop.PositionBased Then
                ' A position-based stop cannot be evaluated without at least one position; the
                ' method returns False but leaves mbConditionMet and the cached levels as they
                ' were.
                If aoPositions Is Nothing OrElse aoPositions.Length = 0 Then
                    Return False
                End If
            End If

            ' Copied into the stop before every calculation so the stop uses the condition's
            ' current setting.
            moStop.Active = mbStopAlwaysActive

            ' The caller's exit bar goes in through the structure and the stop's result is read
            ' back into nExitRec below.
            oStopExitInfo.nExitBar = nExitRec

            ' The stop API takes the order level as Single, so the Double is narrowed here.
            moStop.CalculateExit(bLong, oDP, oIndicators, nEntryRec, CType(dRecentOrderLevel, Single), False, anLongAdvisor, anShortAdvisor, aoPositions, oStopExitInfo)

            ' Takes the larger of the loss and profit levels, so when one side is 0 the other is
            ' used: a loss level of 0 and a profit level of 105.5 give 105.5 before tick rounding.
            dCurrentStopLevel = COrderUtils.RoundPrice(Math.Max(oStopExitInfo.fCurrentLossLevel, oStopExitInfo.fCurrentProfitLevel), oDP.TickSize)
            dNextStopLevel = COrderUtils.RoundPrice(Math.Max(oStopExitInfo.fNextLossLevel, oStopExitInfo.fNextProfitLevel), oDP.TickSize)

            nExitRec = oStopExitInfo.nExitBar
            bActive = oStopExitInfo.bActive
            fThreshold = oStopExitInfo.fThreshold
            bDirection = oStopExitInfo.bDirection

            ' Cached for the CurrentLevel and NextLevel properties, serialization and Clone.
            mdCurrentLevel = dCurrentStopLevel
            mdNextLevel = dNextStopLevel

            ' Any exit signal counts as met; a stop that gives none leaves the code at 0.
            mbConditionMet = CInt(oStopExitInfo.nSigExit) <> 0

        End If

        'Changed the stop level of 0 on exit given condition second and beyond
        If mbConditionMet And dCurrentStopLevel > 0 AndAlso Not moStop Is Nothing AndAlso Not moStop.PositionBased Then

            'Set exit open of stop
            If nEntryRec = nExitRec Then
                dOpen = dRecentOrderLevel
            Else
                dOpen = oDP.Open(nExitRec)
            End If

            ' The four branches cover long or short combined with stop-loss or profit type. For a
            ' long stop-loss at 100 with an open of 98, CompareDoubles(98, 100) <= 0 moves the
            ' level to 98; for a short profit target at 50 with an open of 48, the level becomes
            ' 48.
            If bLong And moStop.StopLossType And _
                CompareDoubles(dOpen, dCurrentStopLevel) <= 0 Then

                dCurrentStopLevel = dOpen

            ElseIf Not bLong And moStop.StopLossType And _
                CompareDoubles(dOpen, dCurrentStopLevel) >= 0 Then

                dCurrentStopLevel = dOpen

            ElseIf bLong And Not moStop.StopLossType And _
                CompareDoubles(dOpen, dCurrentStopLevel) >= 0 Then

                dCurrentStopLevel = dOpen

            ElseIf Not bLong And Not moStop.StopLossType And _
                CompareDoubles(dOpen, dCurrentStopLevel) <= 0 Then

                dCurrentStopLevel = dOpen

            End If

        End If

        ' The exit code is written only when the condition is met; otherwise the caller's value is
        ' kept.
        If mbConditionMet Then
            nExitCode = oStopExitInfo.nSigExit
        End If

        Return mbConditionMet

    End Function

    ''' <summary>
    ''' Tick-level variant: passes True as the tick flag, also returns the bar where the stop became
    ''' active, and judges the condition from the current close instead of the signal code. It
    ''' applies no open-gap adjustment and sets no exit code.
    ''' </summary>
    Private Function ITradeCondition_TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, _
    ByRef nActiveBar As Integer) As Boolean Implements ITradeCondition.TestTickStop

        Dim oStopExitInfo As INSStops.TypeExitInfo

        bActive = False

        fThreshold = 0

        If Not moStop Is Nothing AndAlso moStop.Compiled Then

            If moStop.PositionBased Then
                If aoPositions Is Nothing OrElse aoPositions.Length = 0 Then
                    Return False
                End If
            End If

            moStop.Active = mbStopAlwaysActive

            oStopExitInfo.nExitBar = nExitRec
            ' Preset to -1 so that a stop which never sets it counts as active before any bar with
            ' a non-negative index.
            oStopExitInfo.nActiveBar = -1

            moStop.CalculateExit(bLong, oDP, oIndicators, nEntryRec, CType(dRecentOrderLevel, Single), True, anLongAdvisor, anShortAdvisor, aoPositions, oStopExitInfo)

            ' Levels are rounded after taking the maxima, which gives the same values as TestStop.
            dCurrentStopLevel = Math.Max(oStopExitInfo.fCurrentLossLevel, oStopExitInfo.fCurrentProfitLevel)
            dNextStopLevel = Math.Max(oStopExitInfo.fNextLossLevel, oStopExitInfo.fNextProfitLevel)
            nExitRec = oStopExitInfo.nExitBar
            bActive = oStopExitInfo.bActive
            nActiveBar = oStopExitInfo.nActiveBar
            fThreshold = oStopExitInfo.fThreshold

            dCurrentStopLevel = COrderUtils.RoundPrice(dCurrentStopLevel, oDP.TickSize)
            dNextStopLevel = COrderUtils.RoundPrice(dNextStopLevel, oDP.TickSize)

            mdCurrentLevel = dCurrentStopLevel
            mdNextLevel = dNextStopLevel

            ' When the condition has a virtual dependent, this branch is empty, so mbConditionMet
            ' keeps whatever value it had before this call.
            If COrderUtils.HasVirtualDependent(Me) Then
                'If the stop triggered PRIOR to the bar we are using as the entry(signal), then the 
                'trigger condition should not be met. If there were no other conditions on the virtual
                'that were not met, then the new order, bound to that virtual, would execute prematurely.
            Else
                ' The stop must be active and must have become active on a bar before the exit
                ' bar; any other case clears the flag.
                If bActive And oStopExitInfo.nActiveBar < oStopExitInfo.nExitBar Then

                    ' For a price-level stop the close is compared with the loss level when one is
                    ' set, otherwise with the profit level. A long position with a loss level of
                    ' 100 and a close of 99.5 is met; a long position with no loss level, a profit
                    ' level of 110 and a close of 110 is met, because >= holds.
                    If moStop.PositionBased = False And CompareDoubles(dCurrentStopLevel, 0) <> 0 Then
                        If bLong Then
                            If oStopExitInfo.fCurrentLossLevel > 0 Then
                                mbConditionMet = (CompareDoubleToSingle(dCurrentClose, oStopExitInfo.fCurrentLossLevel) <= 0)
                            Else
                                mbConditionMet = (CompareDoubleToSingle(dCurrentClose, oStopExitInfo.fCurrentProfitLevel) >= 0)
                            End If
                        Else
                            If oStopExitInfo.fCurrentLossLevel > 0 Then
                                mbConditionMet = (CompareDoubleToSingle(dCurrentClose, oStopExitInfo.fCurrentLossLevel) >= 0)
                            Else
                                mbConditionMet = (CompareDoubleToSingle(dCurrentClose, oStopExitInfo.fCurrentProfitLevel) <= 0)
                            End If
                        End If
                    Else
                        ' Position-based stops and stops with a zero level fall back to the stop's
                        ' exit signal.
                        mbConditionMet = CInt(oStopExitInfo.nSigExit) <> 0
                    End If

                Else
                    mbConditionMet = False
                End If

            End If

        End If

        Return mbConditionMet

    End Function

    ''' <summary>
    ''' Fetches the compiled rule for this mode, symbol, step and condition, then lets TestVBARule
    ''' look for the first true bar between nEntryRec and nExitRec.
    ''' </summary>
    Private Function ITradeCondition_TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean Implements ITradeCondition.TestVBA

        Dim oFunction As VTVBA70.CVBAFuncBool

        oFunction = VTVBA70.CVBAUtils.FunctionObject(nMode, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, nStep, nCondition)
        ITradeCondition_TestVBA = TestVBARule(oFunction, oDP, oIndicators, nEntryRec, anLongScore, anShortScore, nExitRec)

    End Function

    ''' <summary>
    ''' Strategy variant: the module name is "_" + strategy + "_" + block, so strategy "Alpha" with
    ''' block "3" gives "_Alpha_3". The script folder under AppPath's VBA directory and the function
    ''' name are both derived from that module.
    ''' </summary>
    Private Function ITradeCondition_TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean Implements ITradeCondition.TestVBA_Strategy

        Dim oFunction As VTVBA70.CVBAFuncBool
        Dim sName As String
        Dim sPath As String
        Dim sModule As String

        sModule = "_" & sStrategyName & "_" & sBlockID
        sPath = AppPath() & "\VBA" & VTVBA70.CIDE.GetScriptDirectory(enumVBAScriptType.enuTradePlans, sModule)
        sName = VTVBA70.CVBAUtils.GetFunctionName(sModule, nStep, nCondition)
        ' Created with New, so the object is never Nothing when it reaches TestVBARule.
        oFunction = New VTVBA70.CVBAFuncBool(sPath & "\" & sName)

        ITradeCondition_TestVBA_Strategy = TestVBARule(oFunction, oDP, oIndicators, nEntryRec, anLongScore, anShortScore, nExitRec)

    End Function

    ''' <summary>
    ''' Evaluates the strategy rule from bar 0 and returns one Boolean per record; the array is
    ''' sized to NumRec before the call, so callers can index any bar.
    ''' </summary>
    Private Function ITradeCondition_TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean() Implements ITradeCondition.TestVBA_Strategy

        Dim oFunction As VTVBA70.CVBAFuncBool
        Dim sName As String
        Dim sPath As String
        Dim sModule As String
        Dim abVBAResults() As Boolean

        sModule = "_" & sStrategyName & "_" & sBlockID
        sPath = AppPath() & "\VBA" & VTVBA70.CIDE.GetScriptDirectory(enumVBAScriptType.enuTradePlans, sModule)
        sName = VTVBA70.CVBAUtils.GetFunctionName(sModule, nStep, nCondition)
        oFunction = New VTVBA70.CVBAFuncBool(sPath & "\" & sName)

        ReDim abVBAResults(oDP.NumRec - 1)

        If (oFunction Is Nothing) Then Return abVBAResults

        oFunction.GetBooleanData(oDP, 0, oIndicators, anLongScore, anShortScore, abVBAResults)
        ' The function object is disposed as soon as its results are copied out.
        oFunction.Dispose()

        ITradeCondition_TestVBA_Strategy = abVBAResults

    End Function

    ''' <summary>
    ''' Applies saved line settings to each stop line before drawing, read by section "Stop_" + name
    ''' + "_0" and keys such as "LineColor_1". The stop's own defaults apply when no setting is
    ''' saved, and the width defaults to 1.
    ''' </summary>
    Private Sub ITradeCondition_Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, ByVal anShortScore() As Short) Implements ITradeCondition.Plot

        Dim i As Integer

        If Not (moStop Is Nothing) AndAlso moStop.Compiled Then

            moStop.Active = mbStopAlwaysActive

            For i = 0 To moStop.NumLines - 1

                ' The settings store colors as Win32 integers, so the default is converted with
                ' ToWin32 and the result converted back with FromWin32.
                moStop.LineColor(i) = System.Drawing.ColorTranslator.FromWin32(oDisplaySettings.LineColor("Stop_" & moStop.Name & "_0", "LineColor_" & CStr(i), System.Drawing.ColorTranslator.ToWin32(moStop.LineColorDefault(i))))
                moStop.LineStyle(i) = oDisplaySettings.LineStyle("Stop_" & moStop.Name & "_0", "LineStyle_" & CStr(i), moStop.LineStyleDefault(i))
                moStop.LineWidth(i) = oDisplaySettings.LineWidth("Stop_" & moStop.Name & "_0", "LineWidth_" & CStr(i), 1)

            Next i

            moStop.Plot(oDP, oSignals, oIndicators, oSystemPlot, anLongScore, anShortScore)

        End If

    End Sub

    ''' <summary>
    ''' Summarizes a trade condition's overall structure/content and returns 
    ''' a string with that information.
    ''' 
    ''' RULES:
    '''     (1) If a function can be called from within this function, it should because the processes required in
    '''         building the summary of the property setting may also be required in rebuilding the properties at load.
    ''' </summary>
    ''' <returns>String containing the primary properties/settings required to rebuild the condition.</returns>
    ''' <remarks></remarks>
    Private Function ITradeCondition_ConditionSummary() As String Implements ITradeCondition.ConditionSummary

        ' Order-only conditions and unlisted virtual types return Nothing; stop virtuals return
        ' the stop name and VBA virtuals a fixed label.
        ITradeCondition_ConditionSummary = Nothing

        'There is no point of adding virtual enter and exit descriptions here 
        'because the string is inherited from the CVirtual object and set to 
        'the condition item at runtime in VirtualsWorksheet.IterateNodes().
        If (mnConditionType = ITradeCondition.enuConditionType.enuVirtual) Or _
            (mnConditionType = ITradeCondition.enuConditionType.enuBoth) Then

            Select Case mnVirtualType
                Case ITradeCondition.enuVirtualType.enuStop
                    ITradeCondition_ConditionSummary = mtStopInfo.sName
                Case ITradeCondition.enuVirtualType.enuVBA
                    ITradeCondition_ConditionSummary = "OmniScript"
            End Select

        End If

    End Function

    ''' <summary>
    ''' Summarizes a trade condition's overall structure and returns a string to 
    ''' be used in a grid.
    ''' </summary>
    ''' <param name="bInTrade">Indicates if the trade plan is being executed in a trade currently or not.</param>
    ''' <param name="fInitialQuantity">Current number of contracts selected for trading.</param>
    ''' <param name="oDP">Price context on which to ground the string.</param>
    ''' <param name="nRec">The bar at which the string is to be interpreted.</param>
    ''' <param name="bShortHand">Indicates whether to return full screen text or abbreviated version of same.</param>
    ''' <returns>String containing the orders content of the trade condition interpreted to a given context.</returns>
    ''' <remarks></remarks>
    Private Function ITradeCondition_OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String Implements ITradeCondition.OrdersSummary

        Dim oOrder As ITradePlanOrder

        ' Joins each order's summary with ", " and then drops the final separator, so orders "A"
        ' and "B" give "A, B"; with no orders the result is "".
        ITradeCondition_OrdersSummary = ""
        If mlistOrders.Count > 0 Then
            For Each oOrder In mlistOrders
                ITradeCondition_OrdersSummary &= oOrder.OrderSummary(bInTrade, fInitialQuantity, oDP, nRec, bShortHand) & ", "
            Next
            ITradeCondition_OrdersSummary = ITradeCondition_OrdersSummary.Remove(ITradeCondition_OrdersSummary.Length() - 2, 2)
        End If

    End Function

    ''' <summary>
    ''' Builds an independent copy: orders are cloned one by one and the stop is rebuilt fresh from
    ''' the stop collection. Returns Nothing when the utility or its stop collection is missing.
    ''' AdjustedOffset and PriorDateModified are not copied.
    ''' </summary>
    Private Function ITradeCondition_Clone(ByVal colStops As System.Collections.SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition Implements ITradeCondition.Clone

        Dim oTC As ITradeCondition
        Dim oStop As CStopBase
        Dim oOrder As ITradePlanOrder
        Dim i As Integer

        oTC = New CTradeCondition

        If oOTUtility Is Nothing Then
            Return Nothing
        End If

        ' The colStops argument is replaced by the collection from oOTUtility, so the caller's
        ' collection plays no part.
        colStops = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)

        If colStops Is Nothing Then
            Return Nothing
        End If

        oTC.ConditionType = mnConditionType
        oTC.VirtualType = mnVirtualType

        'loop through all condition's orders and store them
        If mnConditionType = ITradeCondition.enuConditionType.enuOrder Or _
            mnConditionType = ITradeCondition.enuConditionType.enuBoth Then

            For Each oOrder In mlistOrders
                oTC.Orders().Add(oOrder.Clone)
            Next

        End If

        'if this is a virtual condition, extract the stop information (if this virtual
        'is a stop) or the rule information (if this virtual is VBA)
        If (mnConditionType = ITradeCondition.enuConditionType.enuVirtual) Or _
        (mnConditionType = ITradeCondition.enuConditionType.enuBoth And oTC.VirtualType = ITradeCondition.enuVirtualType.enuStop) Then

            ' Without a stop name the clone keeps no stop and a default stop info.
            If (Not mtStopInfo.sName Is Nothing) AndAlso (mtStopInfo.sName.Length > 0) Then

                If Not colStops Is Nothing AndAlso colStops.ContainsKey(mtStopInfo.sName) Then
                    oStop = oOTUtility.CreateStop(colStops(mtStopInfo.sName))
                End If

                'Make sure we carry the nEntryCalcOption parameter over to the cloned stop
                If Not oStop Is Nothing AndAlso oStop.Compiled Then
                    For i = 0 To mtStopInfo.nNumParams - 1
                        If (StrComp(mtStopInfo.asParamNames(i), oStop.ParameterName(i), CompareMethod.Text) = 0) Then
                            oStop.ParameterValue(i) = mtStopInfo.afParamValues(i)
                        End If
                    Next
                    oStop.EntryCalcOption = mtStopInfo.nEntryCalcOption
                    oStop.UseClosePrice = mtStopInfo.bUseClosePrice
                    oStop.Unit = mtStopInfo.nUnit
                    ' The Stop setter on the clone rebuilds its stop info from the new stop, so
                    ' any parameter whose name did not match shows the new stop's value rather
                    ' than the source's.
                    oTC.Stop = oStop
                Else
                    ' When no compiled stop could be built, the clone keeps only the raw stop info
                    ' and has no live stop.
                    oTC.StopInfo = mtStopInfo
                End If

            End If

        End If

        oTC.CurrentLevel = mdCurrentLevel
        ' Read through the Public property, whose getter returns mdNextLevel.
        oTC.NextLevel = NextLevel

        oTC.ConditionMet = mbConditionMet
        oTC.Satisfied = mbSatisfied
        oTC.DateSatisfied = mdDateSatisfied
        oTC.DateModified = mdDateModified
        oTC.NextStep = mnNextStep
        oTC.VBARule = msVBARule
        oTC.StopAlwaysActive = mbStopAlwaysActive
        oTC.SimBasedTesting = mbSimBasedTesting
        ' Copies only the flag itself; the clone's Adjusting getter also ORs in its cloned orders'
        ' flags.
        oTC.Adjusting = mbAdjusting

        Return oTC

    End Function

    ''' <summary>
    ''' Returns an integer indicating the sort order of the current condition vs. a condition passed in.
    ''' </summary>
    ''' <param name="oTradeCondition">Condition to compare.</param>
    ''' <remarks></remarks>
    Private Function ITradeCondition_CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertFormulae As Boolean) As Integer Implements ITradeCondition.CompareTo

        ' Compares fields in a fixed order and returns at the first difference. Each step calls
        ' CompareTo on the other condition's value, which reverses the usual sign: this condition
        ' met and the other not gives False.CompareTo(True) = -1, so met conditions sort first in
        ' ascending order.
        Dim nIndex As Integer

        ITradeCondition_CompareTo = oTradeCondition.ConditionMet.CompareTo(mbConditionMet)
        If ITradeCondition_CompareTo <> 0 Then
            Return ITradeCondition_CompareTo
        End If

        ITradeCondition_CompareTo = oTradeCondition.ConditionType.CompareTo(mnConditionType)
        If ITradeCondition_CompareTo <> 0 Then
            Return ITradeCondition_CompareTo
        End If

        ITradeCondition_CompareTo = oTradeCondition.DateModified.CompareTo(mdDateModified)
        If ITradeCondition_CompareTo <> 0 Then
            Return ITradeCondition_CompareTo
        End If

        ITradeCondition_CompareTo = oTradeCondition.DateSatisfied.CompareTo(mdDateSatisfied)
        If ITradeCondition_CompareTo <> 0 Then
            Return ITradeCondition_CompareTo
        End If

        ITradeCondition_CompareTo = oTradeCondition.StopAlwaysActive.CompareTo(mbStopAlwaysActive)
        If ITradeCondition_CompareTo <> 0 Then
            Return ITradeCondition_CompareTo
        End If

        ITradeCondition_CompareTo = oTradeCondition.NextStep.CompareTo(mnNextStep)
        If ITradeCondition_CompareTo <> 0 Then
            Return ITradeCondition_CompareTo
        End If

        ITradeCondition_CompareTo = oTradeCondition.Satisfied.CompareTo(mbSatisfied)
        If ITradeCondition_CompareTo <> 0 Then
            Return ITradeCondition_CompareTo
        End If

        ITradeCondition_CompareTo = oTradeCondition.VirtualType.CompareTo(mnVirtualType)
        If ITradeCondition_CompareTo <> 0 Then
            Return ITradeCondition_CompareTo
        End If

        'Compare SimBasedTesting flag.
        ITradeCondition_CompareTo = oTradeCondition.SimBasedTesting.CompareTo(mbSimBasedTesting)
        If ITradeCondition_CompareTo <> 0 Then
            Return ITradeCondition_CompareTo
        End If

        ' When exactly one side has no rule the result is -1, whichever side it is.
        If (oTradeCondition.VBARule Is Nothing And Not msVBARule Is Nothing) Or _
              (msVBARule Is Nothing And Not oTradeCondition.VBARule Is Nothing) Then
            Return -1
        End If

        If Not oTradeCondition.VBARule Is Nothing And Not msVBARule Is Nothing Then

            ' With bInvertFormulae set, the other rule is compared with the inverted form of this
            ' rule, as returned by InvertVBAFormula.
            If bInvertFormulae Then
                ITradeCondition_CompareTo = oTradeCondition.VBARule.CompareTo(VTVBA70.CVBAUtils.InvertVBAFormula(msVBARule))
            Else
                ITradeCondition_CompareTo = oTradeCondition.VBARule.CompareTo(msVBARule)
            End If

        End If
        ' When both rules are Nothing the result is still the 0 from the SimBasedTesting step, so
        ' comparison goes on to the stops.
        If ITradeCondition_CompareTo <> 0 Then
            Return ITradeCondition_CompareTo
        End If

        If (oTradeCondition.Stop Is Nothing And Not moStop Is Nothing) Or _
                (moStop Is Nothing And Not oTradeCondition.Stop Is Nothing) Then
            Return -1

        End If

        ' Stops are compared first by their own CompareTo, then by unit, entry option and
        ' close-price flag.
        If Not oTradeCondition.Stop Is Nothing And Not moStop Is Nothing Then

            ITradeCondition_CompareTo = oTradeCondition.Stop.CompareTo(moStop)
            If ITradeCondition_CompareTo <> 0 Then Return ITradeCondition_CompareTo

            ITradeCondition_CompareTo = oTradeCondition.Stop.Unit.CompareTo(moStop.Unit)
            If ITradeCondition_CompareTo <> 0 Then Return ITradeCondition_CompareTo

            ITradeCondition_CompareTo = oTradeCondition.Stop.EntryCalcOption.CompareTo(moStop.EntryCalcOption)
            If ITradeCondition_CompareTo <> 0 Then Return ITradeCondition_CompareTo

            ITradeCondition_CompareTo = oTradeCondition.Stop.UseClosePrice.CompareTo(moStop.UseClosePrice)
            If ITradeCondition_CompareTo <> 0 Then Return ITradeCondition_CompareTo

        End If

        ' Counts are compared first so the index loop below stays within both lists.
        ITradeCondition_CompareTo = oTradeCondition.Orders.Count.CompareTo(mlistOrders.Count)
        If ITradeCondition_CompareTo <> 0 Then Return ITradeCondition_CompareTo

        For nIndex = 0 To oTradeCondition.Orders().Count - 1

            ITradeCondition_CompareTo = oTradeCondition.Orders()(nIndex).CompareTo(mlistOrders(nIndex))
            If ITradeCondition_CompareTo <> 0 Then Return ITradeCondition_CompareTo

        Next

        Return ITradeCondition_CompareTo

    End Function

    ''' <summary>
    ''' Returns False with a localized message for the first problem it finds; indexes are shown
    ''' 1-based, so step index 0 and condition index 2 read as condition 3 in step 1.
    ''' </summary>
    Private Function ITradeCondition_ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean Implements ITradeCondition.ValidateCondition

        ' No Filters Set
        If (mnConditionType = ITradeCondition.enuConditionType.enuUndefined) Then
            sError = modLocalize.TL("The condition number (%1) in step number (%2) does not have a condition or order.", CInt(nCurrentCondition + 1), CInt(nCurrentStep + 1)) & _
                                   vbCrLf & modLocalize.TL("Make sure it is either removed or setup properly before saving the trade plan.")
            Return (False)
        End If

        ' Check for invalid step reference
        If (mnNextStep > (nTotalSteps - 1)) Or ((mnNextStep <= nCurrentStep) And mnNextStep <> 0) Then
            sError = modLocalize.TL("Step (%2), condition (%1) has an invalid Next Step value.", CInt(nCurrentCondition + 1), CInt(nCurrentStep + 1)) & _
                                   vbCrLf & modLocalize.TL("Make sure it refers to a valid step number.")
            Return (False)
        End If

        If (mnConditionType = ITradeCondition.enuConditionType.enuVirtual) Or _
            (mnConditionType = ITradeCondition.enuConditionType.enuBoth) Then

            ' Check for bad stop usage
            If (mnVirtualType = ITradeCondition.enuVirtualType.enuStop) Then
                ' Only the live stop is checked, so a condition loaded with a stop name missing
                ' from the stop collection fails here.
                If (moStop Is Nothing) Then
                    ' No Stop is set for the condition
                    sError = modLocalize.TL("No stop is set for the stop based condition number (%1) in step (%2).", CInt(nCurrentCondition + 1), CInt(nCurrentStep + 1))
                    Return (False)
                ElseIf (nCurrentStep = 0) And (moStop.EntryCalcOption = INSStops.enuEntryCalcOptions.enuEntry) Then
                    ' Sub step condition cannot refer to the entry level... it doesn't make sense in the context of the trade plan.
                    sError = modLocalize.TL("The condition number (%1) in step (%2) is invalid because you cannot " & vbNewLine & "base the stop level on entry level as you are not entered at that point.", CInt(nCurrentCondition + 1), CInt(nCurrentStep + 1))
                    Return (False)
                End If
            ElseIf (mnVirtualType = ITradeCondition.enuVirtualType.enuVBA) Then
                ' Check for VBA rule set
                If (msVBARule Is Nothing) OrElse (msVBARule.Length = 0) Then
                    sError = modLocalize.TL("VBA rule has not been set for condition number (%1) in step (%2).", CInt(nCurrentCondition + 1), CInt(nCurrentStep + 1))
                    Return (False)
                End If
            End If
        End If

        Return (True)

    End Function

    ''' <summary>
    ''' Re-takes the snapshot after the live stop has been edited directly; it does nothing when the
    ''' stop is Nothing or not compiled.
    ''' </summary>
    Private Sub ITradeCondition_RefreshStopInfo() Implements ITradeCondition.RefreshStopInfo

        UpdateStopInfo(moStop)

    End Sub

    ''' <summary>
    ''' Returns True when any order uses an offset that is not measured in points from a prior fill,
    ''' or when the stop is based on something other than the entry.
    ''' </summary>
    Private Function ITradeCondition_NeedsCurrentData() As Boolean Implements ITradeCondition.NeedsCurrentData

        Dim oOrder As ITradePlanOrder

        If (ITradeCondition_ConditionType = ITradeCondition.enuConditionType.enuBoth) Or (ITradeCondition_ConditionType = ITradeCondition.enuConditionType.enuOrder) Then
            'Attached orders bound to virtual conditions not executing at the price desired but instead executing with a fill at the close of the high/low/entry/offset bar of the virtual condition rather than poductively at the open of the next bar.
            For Each oOrder In mlistOrders
                ' A stop or limit order counts when its offset unit is not none and either the
                ' unit is not points or the direction is not above or below the prior fill. A
                ' points offset above the prior fill does not count; any other unit does.
                If (COrderUtils.IsStopOrder(oOrder.OrderType) And _
                      (oOrder.StopOffsetUnit <> IOrder.enuOffsetUnit.enuOffsetUnitNone) And _
                      ((oOrder.StopOffsetUnit <> IOrder.enuOffsetUnit.enuOffsetUnitPoints) Or (oOrder.StopOffsetDirection <> IOrder.enuOffsetDirection.enuAbovePriorFill And oOrder.StopOffsetDirection <> IOrder.enuOffsetDirection.enuBelowPriorFill))) OrElse _
                      (COrderUtils.IsLimitOrder(oOrder.OrderType) And _
                      (oOrder.LimitOffsetUnit <> IOrder.enuOffsetUnit.enuOffsetUnitNone) And _
                      ((oOrder.LimitOffsetUnit <> IOrder.enuOffsetUnit.enuOffsetUnitPoints) Or (oOrder.LimitOffsetDirection <> IOrder.enuOffsetDirection.enuAbovePriorFill And oOrder.LimitOffsetDirection <> IOrder.enuOffsetDirection.enuBelowPriorFill))) Then
                    Return True
                End If
            Next
        End If

        'We need new stop levels if we're changing entry number...
        If (ITradeCondition_ConditionType = ITradeCondition.enuConditionType.enuBoth) Or (ITradeCondition_ConditionType = ITradeCondition.enuConditionType.enuVirtual) Then
            Dim oSTI As ITradeCondition.TypeStopInfo
            oSTI = ITradeCondition_StopInfo
            ' FromBinary always creates a name string, even an empty one, so a loaded condition
            ' reaches this entry-option check; only a condition whose stop info was never set is
            ' skipped.
            If Not oSTI.sName Is Nothing Then
                If ITradeCondition_StopInfo.nEntryCalcOption <> INSStops.enuEntryCalcOptions.enuEntry Then Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Stops at the first unfilled adjustable order; when there is none, the function returns its
    ''' default value, False.
    ''' </summary>
    Private Function ITradeCondition_HasAdjustableOrders() As Boolean Implements ITradeCondition.HasAdjustableOrders

        Dim oOrder As ITradePlanOrder

        For Each oOrder In mlistOrders
            If Not oOrder.OrderFilled AndAlso COrderUtils.IsAdjustable(oOrder.OrderType) Then
                Return True
            End If
        Next

    End Function

    ''' <summary>
    ''' Case-insensitive match on the order number; the first match is returned, or Nothing when
    ''' none matches.
    ''' </summary>
    Private Function ITradeCondition_OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder Implements ITradeCondition.OrderByNumber

        Dim oOrder As ITradePlanOrder

        For Each oOrder In mlistOrders
            If (StrComp(oOrder.OrderNumber, sOrderNumber, CompareMethod.Text) = 0) Then
                Return oOrder
            End If
        Next

    End Function

    Private Function ITradeCondition_OrderByToken(ByVal sOrderToken As String) As ITradePlanOrder Implements ITradeCondition.OrderByToken

        Dim oOrder As ITradePlanOrder

        For Each oOrder In mlistOrders
            If (StrComp(oOrder.OrderToken, sOrderToken, CompareMethod.Text) = 0) Then
                Return oOrder
            End If
        Next

    End Function

    Private Sub ITradeCondition_RemoveOrderByNumber(ByVal sOrderNumber As String) Implements ITradeCondition.RemoveOrderByNumber

        Dim oOrder As ITradePlanOrder
        Dim oFound As ITradePlanOrder = Nothing

        ' The match is removed after the loop, because removing inside For Each would invalidate
        ' the enumerator; only the first match is removed.
        For Each oOrder In mlistOrders
            If (StrComp(oOrder.OrderNumber, sOrderNumber, CompareMethod.Text) = 0) Then
                oFound = oOrder
                Exit For
            End If
        Next
        If Not oFound Is Nothing Then
            mlistOrders.Remove(oFound)
        End If

    End Sub

    Private Sub ITradeCondition_RemoveOrderByToken(ByVal sOrderToken As String) Implements ITradeCondition.RemoveOrderByToken

        Dim oOrder As ITradePlanOrder
        Dim oFound As ITradePlanOrder = Nothing

        ' Same pattern as RemoveOrderByNumber, keyed on the token.
        For Each oOrder In mlistOrders
            If (StrComp(oOrder.OrderToken, sOrderToken, CompareMethod.Text) = 0) Then
                oFound = oOrder
                Exit For
            End If
        Next
        If Not oFound Is Nothing Then
            mlistOrders.Remove(oFound)
        End If

    End Sub

    Private Function ITradeCondition_SubmittedOrders() As List(Of ITradePlanOrder) Implements ITradeCondition.SubmittedOrders

        Dim oOrder As ITradePlanOrder
        Dim listOrders As New List(Of ITradePlanOrder)

        ' Returns a new list that holds the same order objects, so changes to those orders affect
        ' this condition.
        For Each oOrder In mlistOrders
            If oOrder.OrderSubmitted Then listOrders.Add(oOrder)
        Next

        Return listOrders

    End Function

    Private Function ITradeCondition_ExecutedOrders() As List(Of ITradePlanOrder) Implements ITradeCondition.ExecutedOrders

        Dim oOrder As ITradePlanOrder
        Dim listOrders As New List(Of ITradePlanOrder)

        For Each oOrder In mlistOrders
            If oOrder.OrderFilled Then listOrders.Add(oOrder)
        Next

        Return listOrders

    End Function

    Private Function ITradeCondition_LegOrders(ByVal nLegID As Integer) As List(Of ITradePlanOrder) Implements ITradeCondition.LegOrders

        Dim oOrder As ITradePlanOrder
        Dim listOrders As New List(Of ITradePlanOrder)

        For Each oOrder In mlistOrders
            If oOrder.LegID = nLegID Then listOrders.Add(oOrder)
        Next

        Return listOrders

    End Function

    ''' <summary>
    ''' Returns the live list; Clone adds orders through it, and any caller's Add or Remove changes
    ''' this condition directly.
    ''' </summary>
    Private Function ITradeCondition_Orders() As List(Of ITradePlanOrder) Implements ITradeCondition.Orders

        Return mlistOrders

    End Function

    Private Function ITradeCondition_OrdersCopy() As List(Of ITradePlanOrder) Implements ITradeCondition.OrdersCopy

        ' Shallow copy: a new list of the same order objects, so callers can remove orders from
        ' the condition while walking the copy.
        ITradeCondition_OrdersCopy = New List(Of ITradePlanOrder)
        ITradeCondition_OrdersCopy.AddRange(mlistOrders)

    End Function

    ''' <summary>
    ''' Runs the rule over the series and scans from nEntryRec to nExitRec inclusive. The first true
    ''' bar becomes the new nExitRec and sets mbConditionMet; with results true at bars 12 and 14
    ''' over the range 10 to 15, nExitRec becomes 12. If no bar is true, the met flag is left
    ''' unchanged.
    ''' </summary>
    Private Function TestVBARule(ByVal oFunction As VTVBA70.CVBAFuncBool, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean

        Dim bTestCondition As Boolean
        Dim i As Integer

        Dim abVBAResults() As Boolean

        If Not (oFunction Is Nothing) Then

            ' If GetBooleanData reports failure, no bars are scanned and the result is False.
            If oFunction.GetBooleanData(oDP, 0, oIndicators, anLongScore, anShortScore, abVBAResults) Then
                For i = nEntryRec To nExitRec
                    If abVBAResults(i) Then
                        nExitRec = i
                        mbConditionMet = True
                        bTestCondition = True
                        Exit For
                    End If
                Next
            End If
            oFunction.Dispose()

        End If

        Return bTestCondition

    End Function

    ''' <summary>
    ''' Updates the stop information structureto be consistent with the 
    ''' selected stop after a Stop object is assigned to this object.
    ''' </summary>
    ''' <param name="oStop">Stop object to use to create the information structures.</param>
    ''' <remarks></remarks>
    Private Sub UpdateStopInfo(ByVal oStop As CStopBase)

        ' Does nothing for a Nothing or uncompiled stop, so the previous snapshot stays.
        If Not oStop Is Nothing AndAlso oStop.Compiled Then

            mtStopInfo.sName = oStop.Name

            If oStop.NumParameters > 0 Then
                mtStopInfo.nNumParams = oStop.NumParameters
                ReDim mtStopInfo.asParamNames(mtStopInfo.nNumParams - 1)
                ReDim mtStopInfo.afParamValues(mtStopInfo.nNumParams - 1)

                Dim i As Integer
                For i = 0 To (mtStopInfo.nNumParams - 1)
                    mtStopInfo.asParamNames(i) = oStop.ParameterName(i)
                    mtStopInfo.afParamValues(i) = oStop.ParameterValue(i)
                Next
            Else
                mtStopInfo.nNumParams = 0
                ' ReDim with an upper bound of -1 gives zero-length arrays rather than Nothing, so
                ' loops over the parameter arrays run no times.
                ReDim mtStopInfo.asParamNames(-1)
                ReDim mtStopInfo.afParamValues(-1)
            End If

            mtStopInfo.nEntryCalcOption = oStop.EntryCalcOption
            mtStopInfo.bUseClosePrice = oStop.UseClosePrice
            mtStopInfo.nUnit = oStop.Unit

        End If

    End Sub

    ''' <summary>
    ''' True as soon as any order reports that it is adjusting; with no such order the function
    ''' returns its default value, False.
    ''' </summary>
    Private Function IsOrderAdjusting() As Boolean

        Dim oOrder As ITradePlanOrder

        For Each oOrder In mlistOrders
            If oOrder.Adjusting Then
                Return True
            End If
        Next

    End Function

    Private Property ITradeCondition_ConditionMet() As Boolean Implements ITradeCondition.ConditionMet
        Set(ByVal Value As Boolean)
            mbConditionMet = Value
        End Set
        Get
            Return mbConditionMet
        End Get
    End Property

    Private Property ITradeCondition_ConditionType() As ITradeCondition.enuConditionType Implements ITradeCondition.ConditionType
        Set(ByVal Value As ITradeCondition.enuConditionType)
            mnConditionType = Value
        End Set
        Get
            Return mnConditionType
        End Get
    End Property

    Private Property ITradeCondition_VirtualType() As ITradeCondition.enuVirtualType Implements ITradeCondition.VirtualType
        Set(ByVal Value As ITradeCondition.enuVirtualType)
            mnVirtualType = Value
        End Set
        Get
            Return mnVirtualType
        End Get
    End Property

    Private Property ITradeCondition_Satisfied() As Boolean Implements ITradeCondition.Satisfied
        Set(ByVal Value As Boolean)
            mbSatisfied = Value
        End Set
        Get
            Return mbSatisfied
        End Get
    End Property

    Private Property ITradeCondition_DateSatisfied() As Date Implements ITradeCondition.DateSatisfied
        Set(ByVal Value As Date)
            mdDateSatisfied = Value
        End Set
        Get
            Return mdDateSatisfied
        End Get
    End Property

    Private Property ITradeCondition_DateModified() As Date Implements ITradeCondition.DateModified
        Set(ByVal Value As Date)
            mdDateModified = Value
        End Set
        Get
            Return mdDateModified
        End Get
    End Property

    Private Property ITradeCondition_PriorDateModified() As Date Implements ITradeCondition.PriorDateModified
        Set(ByVal Value As Date)
            mdPriorDateModified = Value
        End Set
        Get
            Return mdPriorDateModified
        End Get
    End Property

    Private Property ITradeCondition_CurrentLevel() As Double Implements ITradeCondition.CurrentLevel
        Set(ByVal Value As Double)
            mdCurrentLevel = Value
        End Set
        Get
            Return mdCurrentLevel
        End Get
    End Property

    Public Property NextLevel() As Double Implements ITradeCondition.NextLevel

        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The exception filter passes the native exception pointers to
                ' FilterNativeException, which fills sNativeInfo for the log; if the handler runs,
                ' the getter ends without a Return and gives 0.
                Return mdNextLevel
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As Double)
            mdNextLevel = Value
        End Set

    End Property

    Private Property ITradeCondition_Stop() As VTBase70.CStopBase Implements ITradeCondition.Stop
        Set(ByVal Value As VTBase70.CStopBase)
            moStop = Value
            ' Keeps mtStopInfo in step with the new stop; a Nothing or uncompiled stop leaves the
            ' previous snapshot in place.
            UpdateStopInfo(Value)
        End Set
        Get
            Return moStop
        End Get
    End Property

    Private Property ITradeCondition_StopInfo() As ITradeCondition.TypeStopInfo Implements ITradeCondition.StopInfo
        Set(ByVal Value As ITradeCondition.TypeStopInfo)
            ' Replaces only the snapshot; the live stop keeps its own settings.
            mtStopInfo = Value
        End Set
        Get
            Return mtStopInfo
        End Get
    End Property

    Private Property ITradeCondition_NextStep() As Integer Implements ITradeCondition.NextStep
        Set(ByVal Value As Integer)
            mnNextStep = Value
        End Set
        Get
            Return mnNextStep
        End Get
    End Property

    Private Property ITradeCondition_VBARule() As String Implements ITradeCondition.VBARule
        Set(ByVal Value As String)
            msVBARule = Value
        End Set
        Get
            Return msVBARule
        End Get
    End Property

    Private Property ITradeCondition_StopAlwaysActive() As Boolean Implements ITradeCondition.StopAlwaysActive
        Set(ByVal Value As Boolean)
            mbStopAlwaysActive = Value
        End Set
        Get
            Return mbStopAlwaysActive
        End Get
    End Property

    Private Property ITradeCondition_SimBasedTesting() As Boolean Implements ITradeCondition.SimBasedTesting
        Set(ByVal Value As Boolean)
            mbSimBasedTesting = Value
        End Set
        Get
            Return mbSimBasedTesting
        End Get
    End Property

    Private Property ITradeCondition_Adjusting() As Boolean Implements ITradeCondition.Adjusting
        Set(ByVal Value As Boolean)
            mbAdjusting = Value
        End Set
        Get
            ' Reports adjusting if either the condition's own flag or any order's flag is set, so
            ' setting this to False does not clear an order that is adjusting.
            Return (mbAdjusting OrElse IsOrderAdjusting)
        End Get
    End Property

    Private Property ITradeCondition_AdjustedOffset() As Double Implements ITradeCondition.AdjustedOffset
        Set(ByVal Value As Double)
            mdAdjustedOffset = Value
        End Set
        Get
            Return mdAdjustedOffset
        End Get
    End Property

End Class
