Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' Equity curve of a list of orders on a starting capital. Orders are taken in date order; a
''' positive fQuantity buys, a negative one sells. After each order the equity is the cash plus
''' every open position valued at the last order price of its symbol.
''' </summary>
<ComClass(CEquityClassId, CEquityInterfaceId)> _
Public Class CEquity

    Private Const DEFAULT_STARTING_BALANCE As Double = 100000.0#
    Private Const EQUITY_RESULTS_SECTION As String = "EquityResults"

    Private ReadOnly mcolSimulationMethods As New List(Of CSimulationMethodBase)(New CSimulationMethodBase() {New CPercentOfEquityMethod, New CFixedAmountMethod, New CFixedTradeSizeMethod})

    ''' <summary>
    ''' The ways of sizing trades that the equity runs simulate, in the order LoadEquityResults
    ''' gives their results.
    ''' </summary>
    Public ReadOnly Property SimulationMethods() As List(Of CSimulationMethodBase)
        Get
            Return mcolSimulationMethods
        End Get
    End Property

    ''' <summary>
    ''' Reads the run settings from sSection of oIni; a missing starting balance is 100,000.
    ''' oDP is not read.
    ''' </summary>
    Public Function LoadEquityParameters(ByVal oIni As CIni, ByVal sSection As String, ByVal oDP As CNSDPBase) As CEquityParameters

        Dim sNativeInfo As String = String.Empty
        Dim tParams As New CEquityParameters

        Try
            tParams.dblStartingBalance = CDbl(oIni.LoadData(sSection, "dblStartingBalance", DEFAULT_STARTING_BALANCE))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return tParams

    End Function

    ''' <summary>
    ''' Runs aoOrders on tParams.dblStartingBalance and returns the end equity and the largest
    ''' drawdown. Each order costs fQuantity * fCurrentPrice * dPriceFactor (a factor of 0 counts
    ''' as 1). For example, 10,000 buying 100 at 50, then a 100 sale at 45 and a 100 buy at 40
    ''' marked at 40: the equity goes 10,000, 9,500, 9,500, and the drawdown is 500.
    ''' </summary>
    Public Function RunEquity(ByVal tParams As CEquityParameters, ByVal aoOrders() As CEquityOrder) As CEquityRunDetails

        Dim sNativeInfo As String = String.Empty
        Dim tResult As New CEquityRunDetails

        Try
            Dim dCash As Double = tParams.dblStartingBalance
            Dim dPeak As Double = dCash
            Dim dEquity As Double = dCash
            Dim colQuantity As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
            Dim colValue As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)

            If Not aoOrders Is Nothing Then
                ' A stable sort, so orders of one date keep their given sequence.
                For Each oOrder As CEquityOrder In aoOrders.OrderBy(Function(o) o.dDate)
                    Dim dFactor As Double = oOrder.dPriceFactor
                    If dFactor = 0 Then dFactor = 1.0#
                    Dim sKey As String = oOrder.sSymbol & "|" & oOrder.sExchange
                    Dim dUnitValue As Double = oOrder.fCurrentPrice * dFactor
                    Dim dHeld As Double = 0
                    colQuantity.TryGetValue(sKey, dHeld)
                    colQuantity(sKey) = dHeld + oOrder.fQuantity
                    colValue(sKey) = dUnitValue
                    dCash = dCash - oOrder.fQuantity * dUnitValue

                    dEquity = dCash
                    For Each sHeld As String In colQuantity.Keys
                        dEquity = dEquity + colQuantity(sHeld) * colValue(sHeld)
                    Next
                    If dEquity > dPeak Then dPeak = dEquity
                    If dPeak - dEquity > tResult.dMaxDrawdown Then tResult.dMaxDrawdown = dPeak - dEquity
                Next
            End If
            tResult.dCurrentEquity = dEquity
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return tResult

    End Function

    ''' <summary>
    ''' Reads the last equity run of each method of colMethods from the "EquityResults" section of
    ''' the settings of profile sProfile: items "&lt;method&gt;.dCurrentEquity", ".dMaxDrawdown",
    ''' ".dMargin" and ".afOptimizedParams" (values separated by ";"). atResults gets one entry
    ''' per method, in order (an empty one for a method without a run), or Nothing when the profile
    ''' keeps no run. oDP is not read.
    ''' </summary>
    Public Sub LoadEquityResults(ByVal sProfile As String, ByVal colMethods As List(Of CSimulationMethodBase), ByRef atResults() As CEquityRunDetails, ByVal oDP As CNSDPBase)

        Dim sNativeInfo As String = String.Empty

        Try
            atResults = Nothing
            Dim sPath As String = modAppUtils.AppPath & "\Profiles\" & sProfile & ".otp"
            If Not IO.File.Exists(sPath) Then Exit Sub

            Dim atLoaded(colMethods.Count - 1) As CEquityRunDetails
            Dim bAny As Boolean
            Using oIni As New CIni(sPath, "INI")
                For j As Integer = 0 To colMethods.Count - 1
                    Dim sName As String = colMethods(j).Name
                    atLoaded(j) = New CEquityRunDetails
                    If oIni.LoadData(Of String)(EQUITY_RESULTS_SECTION, sName & ".dCurrentEquity", Nothing) Is Nothing Then Continue For
                    bAny = True
                    With atLoaded(j)
                        .dCurrentEquity = oIni.LoadData(EQUITY_RESULTS_SECTION, sName & ".dCurrentEquity", 0.0#)
                        .dMaxDrawdown = oIni.LoadData(EQUITY_RESULTS_SECTION, sName & ".dMaxDrawdown", 0.0#)
                        .dMargin = oIni.LoadData(EQUITY_RESULTS_SECTION, sName & ".dMargin", 0.0#)
                        Dim sValues As String = oIni.LoadData(EQUITY_RESULTS_SECTION, sName & ".afOptimizedParams", String.Empty)
                        If sValues.Length > 0 Then
                            .tOptimizedParams.afValues = sValues.Split(";"c).Select(Function(sValue) Single.Parse(sValue, Globalization.CultureInfo.InvariantCulture)).ToArray
                        End If
                    End With
                Next
            End Using
            If bAny Then atResults = atLoaded
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' The amount oMethod puts in a trade of aoOrders (oOrder where there are none) out of
    ''' tRun.dCurrentEquity, at the leverage of tRun.dMargin (the part of a trade the account pays
    ''' itself: 0.25 is a leverage of 4; 0 counts as 1). One unit of the trade ties up what
    ''' CTradeStats.Margin gives for it. tRun.bConstraintsMet tells whether the account can take the
    ''' trade: the amount is positive, and what it ties up (the amount over the leverage) added to
    ''' tRun.dABSInvested stays within the equity. For example 10% of 20,000 at a margin of 0.5 is
    ''' 4,000, which ties up 2,000. tParams, oDP and oDetails are not read.
    ''' </summary>
    Public Function PerformInvestmentMethod(ByVal oMethod As CSimulationMethodBase, ByVal oDP As CNSDPBase, ByVal tParams As CEquityParameters, ByVal tRun As CEquityRunDetails, ByVal oOrder As CEquityOrder, ByVal aoOrders() As CEquityOrder, ByVal oDetails As Object) As Double

        Dim sNativeInfo As String = String.Empty
        Dim dAmount As Double

        Try
            Dim dLeverage As Double = 1.0#
            If tRun.dMargin > 0 Then dLeverage = 1.0# / tRun.dMargin
            If aoOrders Is Nothing OrElse aoOrders.Length = 0 Then aoOrders = New CEquityOrder() {oOrder}
            Dim dUnitValue As Double = CTradeStats.Margin(aoOrders, 1.0F)

            dAmount = oMethod.TradeAmount(tRun.dCurrentEquity, dLeverage, dUnitValue)
            tRun.bConstraintsMet = dAmount > 0 AndAlso tRun.dABSInvested + dAmount / dLeverage <= tRun.dCurrentEquity
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return dAmount

    End Function

End Class
