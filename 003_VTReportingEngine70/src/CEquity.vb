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

End Class
