Imports System.Drawing
Imports VTBase70
Imports VTEditor70
Imports VTUtility70

Partial Public Class CTradePlanManager
    Implements ITradePlanManager
    Implements IOrderEventsNotify
    Implements IPositionEventsNotify
    Implements IOTDataNotifyTicks
    Implements INSAnalyzeNotify

    'Stored Module Level Info for convenience

#Region "   Event Handlers For moTemplateEditor   "

    ''' <summary>
    ''' The template editor, setup window and live window all clone through this same call, each
    ''' passing the manager's mcolAllStops and moOTUtility, so every clone is built from one shared
    ''' stop collection. If Clone throws and the filter catches it, oClone keeps whatever value the
    ''' caller passed in.
    ''' </summary>
    Private Sub moTemplateEditor_OnCloneTradePlan(ByVal oSourcePlan As VTBase70.ITradePlan, ByRef oClone As VTBase70.ITradePlan) Handles moTemplateEditor.OnCloneTradePlan
        Const FUNCTION_NAME As String = "moTemplateEditor_OnCloneTradePlan"
        Dim sInnerExceptionData As String = String.Empty

        Try

            oClone = oSourcePlan.Clone(mcolAllStops, moOTUtility)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            ' This line runs only when FilterNativeException returns True. A When clause is
            ' evaluated before the stack unwinds, so the filter can read
            ' Marshal.GetExceptionPointers at the point of the throw and fill sInnerExceptionData.
            ' That text is appended after the managed stack trace. An exception the filter rejects
            ' is not caught here and passes back to the code that raised the event.
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    'Used to Create the stops
    Private Sub moTemplateEditor_OnCreateStop(ByRef oStop As VTBase70.CStopBase, ByVal sName As String) Handles moTemplateEditor.OnCreateStop
        Const FUNCTION_NAME As String = "moTemplateEditor_OnCreateStop"
        Dim sInnerExceptionData As String = String.Empty

        Try

            ' sName is used as a key into mcolAllStops, and CreateStop receives the stored item
            ' converted with CStr, not the name itself. The plan editor's OnCreateStop handler
            ' below does the same lookup, so both editors build stops from one collection.
            oStop = moOTUtility.CreateStop(CStr(mcolAllStops(sName)))

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

#End Region 'Event Handlers For moTemplateEditor


#Region "   Event Handlers For moTradePlanSetup   "

    Private Sub moTradePlanSetup_OnValidateTradePlan(ByVal oTradePlan As VTBase70.ITradePlan, ByVal oOrderSupport As VTBase70.IOrderSupport, ByVal bRequireBrokerStop As Boolean, ByRef nError As VTBase70.ITradePlan.enuValidationError, ByRef sError As String) Handles moTradePlanSetup.OnValidateTradePlan
        Const FUNCTION_NAME As String = "moTradePlanSetup_OnValidateTradePlan"
        Dim sInnerExceptionData As String = String.Empty

        Try

            ' The validation outcome returns to the window through the ByRef nError and sError,
            ' and the window reads them after RaiseEvent returns. The setup and live windows pass
            ' True as the fourth argument and use the window's broker-stop flag unchanged. The
            ' plan editor's handler passes False and can waive the broker stop.
            ValidateTradePlan(oTradePlan, oOrderSupport, bRequireBrokerStop, True, nError, sError)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    Private Sub moTradePlanSetup_SubmitPlan() Handles moTradePlanSetup.OnSubmitPlan
        Const FUNCTION_NAME As String = "moTradePlanSetup_SubmitPlan"
        Dim sInnerExceptionData As String = String.Empty

        Try
            Dim oOrders As List(Of ITradePlanOrder)
            Dim oTradePlan As VTBase70.ITradePlan
            ' GetValues fills both locals ByRef. The external orders are submitted before
            ' StartTradePlan runs, and this window passes False as the second argument where the
            ' live window passes True.
            moTradePlanSetup.GetValues(oTradePlan, oOrders)
            SubmitExternalOrders(oTradePlan, oOrders)
            StartTradePlan(oTradePlan, False)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    Private Sub moTradePlanSetup_LoadTemplate(ByVal sTemplate As String, ByVal sProfile As String, ByVal bLong As Boolean, ByVal dLastClose As Double, ByRef bCopyLongPlan As Boolean) Handles moTradePlanSetup.OnLoadTemplate
        Const FUNCTION_NAME As String = "moTradePlanSetup_LoadTemplate"
        Dim sInnerExceptionData As String = String.Empty

        Try

            ' Busy and Done bracket the whole load. The returned bCopyLongPlan comes from the
            ' template's CopyLong, so the window learns that flag even though it only asked for
            ' one side.
            goMouse.Busy()
            Dim oTemplate As VTBase70.ITradePlanTemplate = TradePlanTemplate(sTemplate)
            bCopyLongPlan = oTemplate.CopyLong
            Dim oPlan As VTBase70.ITradePlan
            If bLong Then
                oPlan = oTemplate.LongPlan
            Else
                oPlan = oTemplate.ShortPlan
            End If
            ' The window's current SymbolType replaces the template's before CreateSpreadPlan and
            ' TranslatePlan run, so both calls see the symbol type of the window being filled, not
            ' the one saved with the template.
            oPlan.SymbolType = moTradePlanSetup.SymbolType
            CreateSpreadPlan(oPlan, False)
            TranslatePlan(oPlan)
            ' dLastClose comes from the window that raised the event. EnsureActualPriceUnit runs
            ' after translation, so it checks the plan in its translated form.
            EnsureActualPriceUnit(oPlan, dLastClose)
            ' The second argument is False for a template load. When the plan editor sends an
            ' update, it passes True and keeps the window's DirectionLocked value.
            moTradePlanSetup.SetupTradePlan(oPlan, False, bCopyLongPlan, False)
            moOTUtility.RefreshChart(oPlan.Symbol, oPlan.Country, oPlan.Exchange, oPlan.SymbolType)
            goMouse.Done()

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    Private Sub moTradePlanSetup_OnPositionCheck(ByVal oDP As VTBase70.CNSDPBase, ByRef oTradePlan As VTBase70.ITradePlan, ByRef bApplied As Boolean) Handles moTradePlanSetup.OnPositionCheck
        Const FUNCTION_NAME As String = "moTradePlanSetup_OnPositionCheck"
        Dim sInnerExceptionData As String = String.Empty

        Try

            ' The flag is cleared before the call, so the window receives False both when
            ' ApplyTradePlanToPosition throws and when that method leaves the flag unchanged.
            bApplied = False
            ApplyTradePlanToPosition(oDP, oTradePlan, bApplied)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    Private Sub moTradePlanSetup_OnCloneTradePlan(ByVal oSourcePlan As VTBase70.ITradePlan, ByRef oClone As VTBase70.ITradePlan) Handles moTradePlanSetup.OnCloneTradePlan
        Const FUNCTION_NAME As String = "moTradePlanSetup_OnCloneTradePlan"
        Dim sInnerExceptionData As String = String.Empty

        Try

            oClone = oSourcePlan.Clone(mcolAllStops, moOTUtility)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    '''<summary>Starts launching the option finder wizard from the trade plan setup.</summary>
    Private Sub moTradePlanSetup_OnLaunchOptionFinder(ByVal oDP As CNSDPBase, _
                                                      ByVal sTemplate As String, _
                                                      ByVal fInitialQuantity As Single) _
                                                      Handles moTradePlanSetup.OnLaunchOptionFinder
        Const FUNCTION_NAME As String = "moTradePlanSetup_OnLaunchOptionFinder"
        Dim sInnerExceptionData As String = String.Empty

        Try
            ' Nothing is passed as the second argument on this path. The plan the user picks in
            ' the finder returns through moOptionFinder_OnTrade, which reuses moTradePlanSetup
            ' while that field is still set.
            LaunchOptionFinder(oDP, Nothing, sTemplate, fInitialQuantity)
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub


    'Resets the module
    Private Sub moTradePlanSetup_SessionClosed() Handles moTradePlanSetup.OnSessionClosed
        Const FUNCTION_NAME As String = "moTradePlanSetup_SessionClosed"
        Dim sInnerExceptionData As String = String.Empty

        Try
            'Run into this issue with onsessionclosed event when running in multi-threaded and you logoff/start a plan on a symbol with sym counts dropping to zero causing a race condition
            If moTradePlanSetup Is Nothing Then
                Exit Sub
            End If
            Dim nPeriodicity As VTBase70.enuPeriodicity
            Dim nCompression As Short
            Dim sSymbol As String
            Dim sCountry As String
            Dim sExchange As String
            Dim nSymbolType As VTBase70.enuSymbolType
            ' The symbol, country, exchange and type are read while the window still exists,
            ' because the final RefreshChart needs them after the field is set to Nothing.
            moTradePlanSetup.GetSymbolPC(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

            Dim oChild As Form
            ' Owned forms are closed before Shutdown, and only after both steps is the field
            ' released.
            For Each oChild In moTradePlanSetup.OwnedForms
                oChild.Close()
            Next
            moTradePlanSetup.Shutdown()
            moTradePlanSetup = Nothing
            ' Clearing the flag keeps levels taken from the option finder from applying to a later
            ' setup window. mfFinderProfitLevel and mfFinderLossLevel keep their old values, but
            ' the code reads them only together with this flag.
            mbFinderLevels = False
            'The forms will do this in almost all cases
            If Not moTradePlanEditor Is Nothing Then
                moTradePlanEditor.Shutdown()
                moTradePlanEditor = Nothing
            End If

            'Remove link
            moOTUtility.RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub


#End Region '   Event Handlers For moTradePlanSetup

#Region "   Event Handlers For moOptionFinder   "

    ''' <summary>
    ''' Underlying price levels of the profit and loss curves of a plan taken from the option
    ''' finder into the setup window; the chart shows them while that window edits the plan.
    ''' </summary>
    Private mbFinderLevels As Boolean
    ''' <summary>
    ''' This field and mfFinderLossLevel are written only together with mbFinderLevels = True in
    ''' moOptionFinder_OnTrade, and they stay in force until the setup window's SessionClosed
    ''' handler clears that flag.
    ''' </summary>
    Private mfFinderProfitLevel As Single
    Private mfFinderLossLevel As Single

    '''<summary>Takes the plan chosen in the option finder into the setup window it was opened from,
    '''or into a new one opened as for a chart, with the finder's profit and loss levels.</summary>
    Private Sub moOptionFinder_OnTrade(ByVal oTradePlan As VTBase70.ITradePlan, _
                                       ByVal oDP As VTBase70.CNSDPBase, _
                                       ByVal bCopyLong As Boolean, _
                                       ByVal fProfitLevel As Single, _
                                       ByVal fLossLevel As Single) _
                                       Handles moOptionFinder.OnTrade
        Const FUNCTION_NAME As String = "moOptionFinder_OnTrade"
        Dim sInnerExceptionData As String = String.Empty

        Try
            Dim nLastRec As Integer
            Dim dLastDate As Date
            Dim dLastClose As Double
            Dim sError As String = String.Empty
            Dim nOrderAction As VTBase70.IOrder.enuOrderAction

            goMouse.Busy()
            ' The last bar's record index and close are read for oDP. dLastClose is used twice: to
            ' create a setup window when none is open, and later for the price-unit check.
            moDataManager.GetLastBarInfo(oDP, nLastRec, dLastDate, dLastClose)
            ' Without an open setup window, a new one is requested with an order action taken from
            ' the plan's side. A LongSide plan becomes enuBuy and any other plan becomes enuSell.
            ' The SetupTradePlan call below relies on moTradePlanSetup being set after this block.
            If moTradePlanSetup Is Nothing Then
                If oTradePlan.LongSide Then
                    nOrderAction = VTBase70.IOrder.enuOrderAction.enuBuy
                Else
                    nOrderAction = VTBase70.IOrder.enuOrderAction.enuSell
                End If
                If Not CreateTradePlanRealMode(moClient.OrderSupport, oDP, nLastRec, dLastClose, nOrderAction, moOTUtility.ProfileName, False, sError) Then
                    ' On failure the busy cursor is released before the message box appears. When
                    ' sError is empty the handler exits with no message, and the finder levels are
                    ' not taken over.
                    goMouse.Done()
                    If Len(sError) > 0 Then MsgBox(sError, MsgBoxStyle.Information, TL("Could not create or edit Trade Plan!"))
                    Exit Sub
                End If
            End If
            ' Unlike the template loads, the plan keeps its own SymbolType here. It goes through
            ' the same spread, translation and price-unit steps.
            CreateSpreadPlan(oTradePlan, False)
            TranslatePlan(oTradePlan)
            EnsureActualPriceUnit(oTradePlan, dLastClose)
            ' The levels are stored before the window receives the plan and before the chart
            ' refreshes.
            mbFinderLevels = True
            mfFinderProfitLevel = fProfitLevel
            mfFinderLossLevel = fLossLevel
            moTradePlanSetup.SetupTradePlan(oTradePlan, False, bCopyLong, False)
            moOTUtility.RefreshChart(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType)
            goMouse.Done()

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    '''<summary>Releases a finder the user closed and refreshes its chart so the finder's plan
    '''leaves it. Skipped while ShowOptionFinder swaps the finder's graph.</summary>
    Private Sub moOptionFinder_OnSessionClosed() Handles moOptionFinder.OnSessionClosed
        Const FUNCTION_NAME As String = "moOptionFinder_OnSessionClosed"
        Dim sInnerExceptionData As String = String.Empty

        Try
            ' The Nothing check makes a repeated close event do nothing.
            If moOptionFinder Is Nothing OrElse moOptionFinder.UpdatingGraph Then Exit Sub
            Dim nPeriodicity As VTBase70.enuPeriodicity
            Dim nCompression As Short
            Dim sSymbol As String
            Dim sCountry As String
            Dim sExchange As String
            Dim nSymbolType As VTBase70.enuSymbolType
            ' The symbol is read before the field is cleared, because the chart refresh below
            ' needs it afterwards. Unlike the setup window's close, this path only releases the
            ' reference and calls no Shutdown.
            moOptionFinder.GetSymbolPC(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

            moOptionFinder = Nothing

            'Remove link
            moOTUtility.RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

#End Region '   Event Handlers For moOptionFinder

#Region "   Event Handlers For moTradePlanLive   "

    Private Sub moTradePlanLive_OnValidateTradePlan(ByVal oTradePlan As VTBase70.ITradePlan, ByVal oOrderSupport As VTBase70.IOrderSupport, ByVal bRequireBrokerStop As Boolean, ByRef nError As VTBase70.ITradePlan.enuValidationError, ByRef sError As String) Handles moTradePlanLive.OnValidateTradePlan
        Const FUNCTION_NAME As String = "moTradePlanLive_OnValidateTradePlan"
        Dim sInnerExceptionData As String = String.Empty

        Try

            ' This works the same as the setup window's validation: the window's broker-stop flag
            ' is used as given, with True as the fourth argument.
            ValidateTradePlan(oTradePlan, oOrderSupport, bRequireBrokerStop, True, nError, sError)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    Private Sub moTradePlanLive_SubmitPlan() Handles moTradePlanLive.OnSubmitPlan
        Const FUNCTION_NAME As String = "moTradePlanLive_SubmitPlan"
        Dim sInnerExceptionData As String = String.Empty

        Try
            Dim oOrders As List(Of ITradePlanOrder)
            Dim oTradePlan As VTBase70.ITradePlan
            moTradePlanLive.GetValues(oTradePlan, oOrders)
            SubmitExternalOrders(oTradePlan, oOrders)
            ' The external orders go out first, as in the setup window, but this path passes True
            ' as StartTradePlan's second argument.
            StartTradePlan(oTradePlan, True)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    Private Sub moTradePlanLive_LoadTemplate(ByVal sTemplate As String, ByVal sProfile As String, ByVal bLong As Boolean, ByVal dLastClose As Double, ByRef bCopyLongPlan As Boolean) Handles moTradePlanLive.OnLoadTemplate
        Const FUNCTION_NAME As String = "moTradePlanLive_LoadTemplate"
        Dim sInnerExceptionData As String = String.Empty

        Try

            goMouse.Busy()
            Dim oTemplate As VTBase70.ITradePlanTemplate = TradePlanTemplate(sTemplate)
            bCopyLongPlan = oTemplate.CopyLong
            Dim oPlan As VTBase70.ITradePlan
            If bLong Then
                oPlan = oTemplate.LongPlan
            Else
                oPlan = oTemplate.ShortPlan
            End If
            ' This follows the setup window's template load step for step. The only difference is
            ' that the live window's SetupTradePlan takes just the plan and the copy-long flag.
            oPlan.SymbolType = moTradePlanLive.SymbolType
            CreateSpreadPlan(oPlan, False)
            TranslatePlan(oPlan)
            EnsureActualPriceUnit(oPlan, dLastClose)
            moTradePlanLive.SetupTradePlan(oPlan, bCopyLongPlan)
            moOTUtility.RefreshChart(oPlan.Symbol, oPlan.Country, oPlan.Exchange, oPlan.SymbolType)
            goMouse.Done()

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    Private Sub moTradePlanLive_OnCloneTradePlan(ByVal oSourcePlan As VTBase70.ITradePlan, ByRef oClone As VTBase70.ITradePlan) Handles moTradePlanLive.OnCloneTradePlan
        Const FUNCTION_NAME As String = "moTradePlanLive_OnCloneTradePlan"
        Dim sInnerExceptionData As String = String.Empty

        Try

            oClone = oSourcePlan.Clone(mcolAllStops, moOTUtility)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub


    Private Sub moTradePlanLive_SessionClosed() Handles moTradePlanLive.OnSessionClosed
        Const FUNCTION_NAME As String = "moTradePlanLive_SessionClosed"
        Dim sInnerExceptionData As String = String.Empty

        Try
            Dim nPeriodicity As VTBase70.enuPeriodicity
            Dim nCompression As Short
            Dim sSymbol As String
            Dim sCountry As String
            Dim sExchange As String
            Dim nSymbolType As VTBase70.enuSymbolType
            ' The symbol is read first for the closing RefreshChart. Then the live window is shut
            ' down, and the editor too if it is open. Both fields are cleared afterwards, whether
            ' or not an editor existed.
            moTradePlanLive.GetSymbolPC(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

            moTradePlanLive.Shutdown()
            If Not moTradePlanEditor Is Nothing Then moTradePlanEditor.Shutdown()
            moTradePlanLive = Nothing
            moTradePlanEditor = Nothing

            'Remove link
            moOTUtility.RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

#End Region '   Event Handlers For moTradePlanLive

#Region "   Event Handlers For moTradePlanEditor   "

    Private Sub moTradePlanEditor_OnSetupSpreadPlan(ByVal oTradePlan As VTBase70.ITradePlan) Handles moTradePlanEditor.OnSetupSpreadPlan
        Const FUNCTION_NAME As String = "moTradePlanEditor_OnSetupSpreadPlan"
        Dim sInnerExceptionData As String = String.Empty

        Try

            ' The editor asks for spread setup with True as the second argument. Every other
            ' caller in these handlers passes False.
            CreateSpreadPlan(oTradePlan, True)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    Private Sub moTradePlanEditor_OnValidateTradePlan(ByVal oTradePlan As VTBase70.ITradePlan, ByVal oOrderSupport As VTBase70.IOrderSupport, ByVal bRequireBrokerStop As Boolean, ByRef nError As VTBase70.ITradePlan.enuValidationError, ByRef sError As String) Handles moTradePlanEditor.OnValidateTradePlan
        Const FUNCTION_NAME As String = "moTradePlanEditor_OnValidateTradePlan"
        Dim sInnerExceptionData As String = String.Empty

        Try

            ' A set mbOverrideStopRequirement waives the broker stop for plans checked here. For
            ' example, a window that requires a broker stop (True) with the override set gives
            ' True And Not True = False, while with the override clear it stays True. The fourth
            ' argument is False here, unlike the setup and live windows.
            ValidateTradePlan(oTradePlan, oOrderSupport, bRequireBrokerStop And Not mbOverrideStopRequirement, False, nError, sError)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    Private Sub moTradePlanEditor_OnCancelEdit() Handles moTradePlanEditor.OnCancelEdit
        Const FUNCTION_NAME As String = "moTradePlanEditor_OnCancelEdit"
        Dim sInnerExceptionData As String = String.Empty

        Try

            Dim oEditedPlan As VTBase70.ITradePlan
            ' The edited plan is read before any shutdown because the chart refresh needs its
            ' symbol.
            moTradePlanEditor.GetValues(oEditedPlan)
            ' The editor is torn down here only when no setup or live window is open. Otherwise it
            ' stays alive, and those windows' SessionClosed handlers shut it down.
            If moTradePlanSetup Is Nothing AndAlso moTradePlanLive Is Nothing Then
                moTradePlanEditor.Shutdown()
                moTradePlanEditor = Nothing
            End If
            moOTUtility.RefreshChart(oEditedPlan.Symbol, oEditedPlan.Country, oEditedPlan.Exchange, oEditedPlan.SymbolType)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    Private Sub moTradePlanEditor_OnUpdateTradePlan() Handles moTradePlanEditor.OnUpdateTradePlan
        Const FUNCTION_NAME As String = "moTradePlanEditor_OnUpdateTradePlan"
        Dim sInnerExceptionData As String = String.Empty

        Try

            Dim oEditedPlan As VTBase70.ITradePlan
            ' CreateSpreadPlan runs on the edited plan before it is routed. The plan goes to the
            ' setup window first, or to the live window if only that one is open. These windows
            ' keep their own CopyLongPlan, and the setup window also keeps its DirectionLocked
            ' state.
            moTradePlanEditor.GetValues(oEditedPlan)
            CreateSpreadPlan(oEditedPlan, False)
            If Not moTradePlanSetup Is Nothing Then
                moTradePlanSetup.SetupTradePlan(oEditedPlan, True, moTradePlanSetup.CopyLongPlan, moTradePlanSetup.DirectionLocked)
            ElseIf Not moTradePlanLive Is Nothing Then
                moTradePlanLive.SetupTradePlan(oEditedPlan, moTradePlanLive.CopyLongPlan)
            Else
                'The Value has already been realized and it has already started
                moTradePlanEditor.Shutdown()
                moTradePlanEditor = Nothing
                ' The plan is restarted only if moActiveCache still holds its symbol, country,
                ' exchange and type. Otherwise the user is told the changes are lost, and the
                ' handler exits without refreshing the chart.
                If moActiveCache.Contains(oEditedPlan.Symbol, oEditedPlan.Country, oEditedPlan.Exchange, oEditedPlan.SymbolType) Then
                    StartTradePlan(oEditedPlan, False)
                Else
                    MsgBox(TL("The trade plan you were editing has completed while changes were being made.") & vbNewLine & _
                           TL("The changes you have made cannot be saved due to the completion."), _
                           MsgBoxStyle.Information, TL("Trade Plan Submission Failure"))
                    Exit Sub
                End If
                moOTUtility.RefreshChart(oEditedPlan.Symbol, oEditedPlan.Country, oEditedPlan.Exchange, oEditedPlan.SymbolType)
            End If

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    'Used to Create the stops
    Private Sub moTradePlanEditor_OnCreateStop(ByRef oStop As VTBase70.CStopBase, ByVal sName As String) Handles moTradePlanEditor.OnCreateStop
        Const FUNCTION_NAME As String = "moTradePlanEditor_OnCreateStop"
        Dim sInnerExceptionData As String = String.Empty

        Try

            ' This is the same stop creation as the template editor's handler: the name is a key
            ' into mcolAllStops.
            oStop = moOTUtility.CreateStop(CStr(mcolAllStops(sName)))

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

#End Region 'Event Handlers For moTradePlanEditor

    'Handles the user submitting the Plan.
    Private Sub moTradePlanRemote_OnSessionClosed(ByVal bRequireBrokerStop As Boolean) Handles moTradePlanRemote.OnSessionClosed
        Const FUNCTION_NAME As String = "moTradePlanRemote_OnSessionClosed"
        Dim sInnerExceptionData As String = String.Empty

        Try

            Dim fEntry As Single
            Dim oTradePlan As VTBase70.ITradePlan
            ' The values are read whatever the dialog result is, because the chart refresh at the
            ' end needs the plan's symbol even when the dialog was cancelled.
            moTradePlanRemote.GetValues(fEntry, oTradePlan)
            Dim nError As VTBase70.ITradePlan.enuValidationError
            Dim sError As String
            If moTradePlanRemote.DialogResult = System.Windows.Forms.DialogResult.OK Then

                ' The entry quantity is set on a clone, so the plan the dialog holds is not
                ' changed by this step or by validation.
                Dim oPlan As VTBase70.ITradePlan = oTradePlan.Clone(mcolAllStops, moOTUtility)
                oPlan.InitialQuantity = fEntry
                ' This goes through the editor's validation handler, so mbOverrideStopRequirement
                ' can waive the broker stop, and the fourth argument is False here. Only a
                ' result without a validation error starts the plan.
                moTradePlanEditor_OnValidateTradePlan(oPlan, moClient.OrderSupport, bRequireBrokerStop, nError, sError)
                If nError = VTBase70.ITradePlan.enuValidationError.enuNoError Then
                    StartTradePlan(oPlan, False)
                Else
                    MsgBox(sError, MsgBoxStyle.Information, TL("Invalid Trade Plan"))
                End If
            End If
            ' Any result other than OK skips validation and start. The dialog field is cleared on
            ' every path that does not throw, and then the chart is refreshed.
            moTradePlanRemote = Nothing
            moOTUtility.RefreshChart(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

    'Loads the template for the plan sent as parameter.
    'If blong -> long plan from template, else short
    'Template is cloned thus not modified by changes
    Private Sub moTradePlanRemote_OnTemplateLoad(ByVal sTemplate As String, ByVal sProfileName As String, ByVal bLong As Boolean) Handles moTradePlanRemote.OnTemplateLoad
        Const FUNCTION_NAME As String = "moTradePlanRemote_OnTemplateLoad"
        Dim sInnerExceptionData As String = String.Empty

        Try

            goMouse.Busy()
            ' The dialog's current plan supplies the identity the template plan must take over.
            Dim oCurrent As VTBase70.ITradePlan = moTradePlanRemote.TradePlan
            Dim oTemplate As VTBase70.ITradePlanTemplate = TradePlanTemplate(sTemplate)
            Dim oNew As VTBase70.ITradePlan
            If bLong Then
                oNew = oTemplate.LongPlan
            Else
                oNew = oTemplate.ShortPlan
            End If


            ' The account comes from the client's default account. Symbol, country, exchange,
            ' type, periodicity and compression are copied from the dialog's current plan, and
            ' every other setting is left as the template holds it.
            oNew.AccountName = moClient.DefaultAccount.AccountName
            oNew.Symbol = oCurrent.Symbol
            oNew.Country = oCurrent.Country
            oNew.Exchange = oCurrent.Exchange
            oNew.SymbolType = oCurrent.SymbolType
            oNew.Periodicity = oCurrent.Periodicity
            oNew.Compression = oCurrent.Compression
            ' Assigning TradePlan replaces the plan the dialog shows. The chart is then refreshed
            ' for the same symbol, which did not change.
            moTradePlanRemote.TradePlan = oNew

            moOTUtility.RefreshChart(oNew.Symbol, oNew.Country, oNew.Exchange, oNew.SymbolType)
            goMouse.Done()

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInnerExceptionData)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sInnerExceptionData, True)
        End Try
    End Sub

End Class
