Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's chart window: View > Charts, the symbol box, and Test > Charting.
''' </summary>
Partial Public Class CCoreLib

    Private Const CHART_TEST_INDICATOR As String = "VTIndi70.CWILLR"
    Private Const CHART_TEST_SYSTEM As String = "VTDChannelSystem70.CSystemDCC"

    ''' <summary>
    ''' The chart window open, Nothing while none is.
    ''' </summary>
    Private mfrmChart As frmChart

    ''' <summary>
    ''' View > Charts: closes the chart window, or opens the chart of the focus list's selected
    ''' symbol, else of the symbol box's, else of the profile's first symbol.
    ''' </summary>
    Public Sub mnuViewChartsClick() Implements IVTMDIMain.mnuViewChartsClick
        If Not mfrmChart Is Nothing Then
            mfrmChart.Close()
            Exit Sub
        End If
        Dim sSymbol As String = String.Empty
        If Not mafrmFocusList(0) Is Nothing Then sSymbol = mafrmFocusList(0).SelectedSymbol
        If sSymbol.Length = 0 AndAlso Not moMainUI Is Nothing Then sSymbol = moMainUI.txtSymbolText.Trim
        If sSymbol.Length = 0 AndAlso TypeOf goWorld Is CWorld AndAlso CType(goWorld, CWorld).NumSymbols > 0 Then sSymbol = CType(goWorld, CWorld).SymbolData(0).Symbol
        ReplaceChart(sSymbol, False, False)
    End Sub

    ''' <summary>
    ''' Enter in the symbol box: the symbol's chart.
    ''' </summary>
    Public Sub txtSymbolKeyPress(ByVal sSymbol As String) Implements IVTMDIMain.txtSymbolKeyPress
        ReplaceChart(sSymbol.Trim.ToUpperInvariant, False, False)
    End Sub

    ''' <summary>
    ''' Shows sSymbol's daily chart in the chart window: a symbol of the profile, else one the data
    ''' store holds; an unknown symbol is reported.
    ''' </summary>
    Public Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean) Implements IVTMDIMain.ReplaceChart
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sBaseSymbol As String = Nothing, sName As String = Nothing, sGroup As String = Nothing
            Dim sCountry As String = Nothing, sExchange As String = Nothing
            Dim nSymbolType As enuSymbolType = enuSymbolType.enuSymbolTypeStock
            Dim tInfo As TypeSymbolInfo = Nothing

            If goWorld.FindSymbolEx(sSymbol, sBaseSymbol, sName, sCountry, sExchange, sGroup, nSymbolType) Then
                sSymbol = sBaseSymbol
            ElseIf Not bRequireInProfile AndAlso sSymbol.Length > 0 AndAlso Not goGlobals.goLoadSave Is Nothing AndAlso goGlobals.goLoadSave.GetSymbolInfo(String.Empty, sSymbol, tInfo) Then
                sCountry = tInfo.sCountry
                sExchange = tInfo.sExchange
            Else
                ReportTest(TL("Charts"), TL("Symbol not found: %1", sSymbol))
                Exit Sub
            End If

            ShowChart(sSymbol, sCountry, sExchange, nSymbolType, enuPeriodicity.enuPeriodDaily, 1)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the symbol's bars of that timeframe in the chart window, in place of the chart shown.
    ''' </summary>
    Private Sub ShowChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        If Not mfrmChart Is Nothing Then mfrmChart.Close()
        mfrmChart = New frmChart(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
        AddHandler mfrmChart.FormClosed, AddressOf ChartClosed
        If Not moMainUI Is Nothing Then mfrmChart.MdiParent = CType(moMainUI, Form)
        mfrmChart.Show()
        If Not moMainUI Is Nothing Then moMainUI.mnuViewChartsChecked = True
    End Sub

    ''' <summary>
    ''' The open chart window of a symbol's bars of a periodicity/compression; Nothing while none
    ''' is.
    ''' </summary>
    Private Shared Function FindChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As frmChart
        Return Application.OpenForms.OfType(Of frmChart).FirstOrDefault(Function(frm) String.Equals(frm.RTData.Symbol, sSymbol, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(frm.RTData.Country, sCountry, StringComparison.OrdinalIgnoreCase) AndAlso frm.RTData.SymbolType = nSymbolType AndAlso frm.Periodicity = nPeriodicity AndAlso frm.Compression = nCompression)
    End Function

    Private Sub ChartClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        If sender Is mfrmChart Then mfrmChart = Nothing
        If mfrmChart Is Nothing AndAlso Not moMainUI Is Nothing Then moMainUI.mnuViewChartsChecked = False
    End Sub

    ''' <summary>
    ''' Test > Charting: opens the chart of the test data set, adds an indicator in a pane of its
    ''' own, a trading system and a drawing tool through the chart's members, redraws, and reports
    ''' each step.
    ''' </summary>
    Public Sub mnuTestChartingClick() Implements IVTMDIMain.mnuTestChartingClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sResult As String
            WriteTestData(enuPeriodicity.enuPeriodDaily, 1)
            ReplaceChart(TEST_SYMBOL, False, False)
            If mfrmChart Is Nothing Then Exit Sub
            Dim oChart As CChart = mfrmChart.Chart
            sResult = TL("Chart of %1: %2 bars", TEST_SYMBOL, mfrmChart.RTData.DP(enuPeriodicity.enuPeriodDaily, 1).NumRec)

            Dim oIndicator As CIndicatorBase = CType(CreateObject(CHART_TEST_INDICATOR), CIndicatorBase)
            oIndicator.NumParameters = 1
            oIndicator.ParameterValue(0) = 14
            Dim nZone As enuPCDChartZone = CType(oChart, IOTPicture).GetPlotArea(CHART_TEST_INDICATOR, enuPlotType.enuPlotTypeIndicator)
            sResult &= vbCrLf & TL("Indicator %1: %2", CHART_TEST_INDICATOR, If(oChart.AddIndicator(oIndicator, CHART_TEST_INDICATOR, nZone) Is Nothing, TL("failed"), TL("plotted")))

            Dim oSystem As CSystemBase = CType(CreateObject(CHART_TEST_SYSTEM), CSystemBase)
            oSystem.NumParameters = 2
            oSystem.ParameterValue(0) = 20
            oSystem.ParameterValue(1) = 4
            sResult &= vbCrLf & TL("System %1: %2", CHART_TEST_SYSTEM, If(oChart.AddSystem(oSystem, CHART_TEST_SYSTEM) Is Nothing, TL("failed"), TL("plotted")))

            Dim oDP As COTDPBase = mfrmChart.RTData.DP(enuPeriodicity.enuPeriodDaily, 1)
            Dim oTarget As IOTGraph = New VTGraphs70.CDrawTarget
            oChart.AddGraph(oTarget, enuPCDChartZone.enuChartZonePricePlot)
            oTarget.SetProperties(enuTrendlineProp.enuLinePropDate1, oDP.[Date](oDP.NumRec - 1))
            oTarget.SetProperties(enuTrendlineProp.enuLinePropPrice1, oDP.Close(oDP.NumRec - 1))
            sResult &= vbCrLf & TL("Drawing tool %1: %2", oTarget.Name, If(oTarget.IsEmpty, TL("failed"), TL("drawn")))

            mfrmChart.Redraw()
            sResult &= vbCrLf & TL("Redrawn")
            ReportTest(TL("Charting"), sResult)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

End Class
