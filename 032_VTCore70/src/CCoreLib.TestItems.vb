Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's Test items on the program's own ways: Test > Locale (Set To International, Reset To
''' English), Links, Transforms, Sizing and Page Up/Down.
''' </summary>
Partial Public Class CCoreLib

    ''' <summary>
    ''' The international locale writes numbers with a decimal comma.
    ''' </summary>
    Private Const LOCALE_INTERNATIONAL As String = "de-DE"
    Private Const LOCALE_ENGLISH As String = "en-US"
    Private Const INI_SECTION_TEST As String = "Test"
    Private Const INI_ITEM_LOCALE_VALUE As String = "Locale Value"
    Private Const LOCALE_TEST_VALUE As Single = 1234.56
    ''' <summary>
    ''' Half a cent, the tick of the test data set: a price loaded back may differ by less.
    ''' </summary>
    Private Const PRICE_TOLERANCE As Single = 0.005
    ''' <summary>
    ''' The symbols of the test exchange that Test > Locale and Test > Links write to the data
    ''' store, with data set 2 of the test data.
    ''' </summary>
    Private Const LOCALE_TEST_SYMBOL As String = "TESTLOCALE"
    Private Const LINK_TEST_SYMBOL As String = "TESTLINK"
    Private Const TEST_ITEM_DATA_SET As Integer = 2
    Private Const TEST_ITEM_BARS As Integer = 200

    ''' <summary>
    ''' Test > Locale > Set To International.
    ''' </summary>
    Public Sub mnuTestLocaleSetToInternationalClick() Implements IVTMDIMain.mnuTestLocaleSetToInternationalClick
        TestLocale(LOCALE_INTERNATIONAL)
    End Sub

    ''' <summary>
    ''' Test > Locale > Reset To English.
    ''' </summary>
    Public Sub mnuTestLocaleResetToEnglishClick() Implements IVTMDIMain.mnuTestLocaleResetToEnglishClick
        TestLocale(LOCALE_ENGLISH)
    End Sub

    ''' <summary>
    ''' Switches the program's culture (the menu item of the culture checked) and runs under it a
    ''' value through the settings table and the test data set through the data store, reporting
    ''' what did not come back equal.
    ''' </summary>
    Private Sub TestLocale(ByVal sCulture As String)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oCulture As New CultureInfo(sCulture)
            Thread.CurrentThread.CurrentCulture = oCulture
            CultureInfo.DefaultThreadCurrentCulture = oCulture
            If Not moMainUI Is Nothing Then
                moMainUI.mnuTestLocaleSetToInternationalChecked = (sCulture = LOCALE_INTERNATIONAL)
                moMainUI.mnuTestLocaleResetToEnglishChecked = (sCulture = LOCALE_ENGLISH)
            End If
            Dim sResult As String = TL("%1, decimal separator ""%2"", %3", oCulture.Name, oCulture.NumberFormat.NumberDecimalSeparator, LOCALE_TEST_VALUE.ToString)

            goGlobals.goIni.SaveData(INI_SECTION_TEST, INI_ITEM_LOCALE_VALUE, LOCALE_TEST_VALUE)
            Dim fValue As Single = goGlobals.goIni.LoadData(INI_SECTION_TEST, INI_ITEM_LOCALE_VALUE, 0.0!)
            sResult &= vbCrLf & TL("Settings: %1 saved, %2 loaded", LOCALE_TEST_VALUE, fValue) & If(fValue = LOCALE_TEST_VALUE, String.Empty, " " & TL("(not equal)"))

            Dim oDP As VTVotingEngine70.CDP = SaveTestSymbol(LOCALE_TEST_SYMBOL)
            Dim adDate() As Date = Nothing
            Dim afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
            Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
            Dim dLastUpdated As Date
            Dim nLoaded As Integer = goGlobals.goLoadSave.LoadData(LOCALE_TEST_SYMBOL, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock, String.Empty, goWorld.ProfileMode, 0, Nothing, enuPeriodicity.enuPeriodDaily, 1, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated)
            Dim nUnequal As Integer
            For j As Integer = 0 To Math.Min(nLoaded, oDP.NumRec) - 1
                If adDate(j) <> oDP.Date(j) OrElse Math.Abs(afClose(j) - oDP.Close(j)) > PRICE_TOLERANCE OrElse Math.Abs(afHigh(j) - oDP.High(j)) > PRICE_TOLERANCE Then nUnequal += 1
            Next j
            sResult &= vbCrLf & TL("Data store: %1 bars saved, %2 loaded, %3 not equal", oDP.NumRec, nLoaded, nUnequal)

            ReportTest(TL("Locale"), sResult)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes data set 2 of the test data, daily bars, to the data store under sSymbol of the
    ''' test exchange and gives it back.
    ''' </summary>
    Private Function SaveTestSymbol(ByVal sSymbol As String) As VTVotingEngine70.CDP
        Dim oDP As New VTVotingEngine70.CDP

        oDP.Initialize(sSymbol, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
        Call New CTesting().CreateDataSet(TEST_ITEM_DATA_SET, oDP, TEST_ITEM_BARS, enuPeriodicity.enuPeriodDaily, 1, False)
        goGlobals.goLoadSave.SaveData(sSymbol, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock, sSymbol, String.Empty, goWorld.ProfileMode, enuPeriodicity.enuPeriodDaily, 1, False, oDP.NumRec, oDP.ArrDate, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, oDP.ArrOpenInt, 0)
        Return oDP
    End Function

    ''' <summary>
    ''' A chart window of a test symbol's daily bars, shown in the main window.
    ''' </summary>
    Private Function OpenTestChart(ByVal sSymbol As String) As frmChart
        Dim frm As New frmChart(sSymbol, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1)

        If Not moMainUI Is Nothing Then frm.MdiParent = CType(moMainUI, Form)
        frm.Show()
        Return frm
    End Function

    ''' <summary>
    ''' True when the chart shows bars and its price scale spans the lows and highs of the bars
    ''' shown, with at most 10% of their range more above and below.
    ''' </summary>
    Private Shared Function ScaleFollows(ByVal oChart As CChart) As Boolean
        Dim oDP As IOTDP = CType(oChart, INSChart).DP
        Dim nShown As Integer = CType(oChart, INSChart).NumRec
        If oDP Is Nothing OrElse oDP.NumRec = 0 OrElse nShown <= 0 Then Return False
        Dim nLast As Integer = oDP.FindRecordByDate(CType(oChart, INSChart).RightDate)
        Dim fLow As Single = Single.MaxValue, fHigh As Single = Single.MinValue

        For j As Integer = Math.Max(0, nLast - nShown + 1) To nLast
            fLow = Math.Min(fLow, oDP.Low(j))
            fHigh = Math.Max(fHigh, oDP.High(j))
        Next j
        Dim tScale As tScale = CType(oChart, IOTPicture).UserScales(CType(oChart, IOTPicture).GetScale(enuPCDChartZone.enuChartZonePricePlot)).tUserScale
        Return tScale.fOriginY <= fLow AndAlso tScale.fOriginY + tScale.fHeight >= fHigh AndAlso tScale.fHeight <= (fHigh - fLow) * 1.2 + 0.001
    End Function

    ''' <summary>
    ''' What of a symbol change did not follow to a chart window: its symbol, its own timeframe,
    ''' its bars or its price scale; empty when all did.
    ''' </summary>
    Private Shared Function NotFollowed(ByVal frm As frmChart, ByVal sSymbol As String) As String
        Dim oDP As IOTDP = CType(frm.Chart, INSChart).DP
        Dim colFailed As New Generic.List(Of String)

        If Not String.Equals(frm.RTData.Symbol, sSymbol, StringComparison.OrdinalIgnoreCase) Then colFailed.Add(TL("symbol"))
        If oDP Is Nothing OrElse oDP.Periodicity <> frm.Periodicity OrElse oDP.Compression <> frm.Compression Then colFailed.Add(TL("timeframe"))
        If oDP Is Nothing OrElse Not oDP Is frm.RTData.DP(frm.Periodicity, frm.Compression) OrElse oDP.NumRec = 0 Then colFailed.Add(TL("bars"))
        If Not ScaleFollows(frm.Chart) Then colFailed.Add(TL("scale"))
        Return String.Join(", ", colFailed.ToArray)
    End Function

    ''' <summary>
    ''' Test > Links: two chart windows of the test data set; one changes symbol, and the other,
    ''' linked, must follow it; locked on its symbol, it must not follow the change back. Reports
    ''' what did not follow.
    ''' </summary>
    Public Sub mnuTestLinksClick() Implements IVTMDIMain.mnuTestLinksClick
        Dim sNativeInfo As String = String.Empty
        Dim afrm(1) As frmChart
        Try
            Dim sResult As String
            Dim sFailed As String
            WriteTestData(enuPeriodicity.enuPeriodDaily, 1)
            SaveTestSymbol(LINK_TEST_SYMBOL)
            afrm(0) = OpenTestChart(TEST_SYMBOL)
            afrm(1) = OpenTestChart(TEST_SYMBOL)

            afrm(0).ChangeSymbol(LINK_TEST_SYMBOL, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock)
            sFailed = NotFollowed(afrm(1), LINK_TEST_SYMBOL)
            sResult = TL("%1 to %2: the linked chart %3", TEST_SYMBOL, LINK_TEST_SYMBOL, If(sFailed.Length = 0, TL("followed"), TL("did not follow: %1", sFailed)))

            afrm(1).Chart.LockSymbol = True
            afrm(0).ChangeSymbol(TEST_SYMBOL, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock)
            sFailed = NotFollowed(afrm(0), TEST_SYMBOL)
            sResult &= vbCrLf & TL("%1 back to %2: the chart changed %3", LINK_TEST_SYMBOL, TEST_SYMBOL, If(sFailed.Length = 0, TL("fully"), TL("but not its %1", sFailed)))
            sResult &= vbCrLf & TL("The symbol-locked chart %1", If(String.Equals(afrm(1).RTData.Symbol, LINK_TEST_SYMBOL, StringComparison.OrdinalIgnoreCase), TL("kept %1", LINK_TEST_SYMBOL), TL("did not keep %1", LINK_TEST_SYMBOL)))
            ReportTest(TL("Links"), sResult)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        Finally
            For Each frm As frmChart In afrm
                If Not frm Is Nothing Then frm.Close()
            Next frm
        End Try
    End Sub

    ''' <summary>
    ''' Test > Transforms: runs the profile's symbols through the map's transform and reports each
    ''' symbol's signal and colour; a colour nearer another side's colour (up, median, down) than
    ''' its signal's, or a signal the transform did not take, is a failure.
    ''' </summary>
    Public Sub mnuTestTransformsClick() Implements IVTMDIMain.mnuTestTransformsClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTransform As VTProcess70.CTransform = VTProcess70.goTransform
            Dim oWorld As CWorld = TryCast(goWorld, CWorld)
            Dim asSides() As String = {TL("short"), TL("flat"), TL("long")}
            Dim anSideColors() As Integer = {oTransform.ColorDown, oTransform.ColorMedian, oTransform.ColorUp}
            Dim alColors() As Integer = Nothing
            Dim sResult As String = String.Empty
            Dim nFailed As Integer

            goWorld.Transform()
            oTransform.CalculateContinuousColorBar(True, alColors)
            For n As Integer = 0 To If(oWorld Is Nothing, 0, oWorld.NumSymbols) - 1
                Dim nHeight, nTrailHeight, nSignal As Integer
                Dim nSignalColor, nRadius, nBodyColor, nRoofColor As Byte
                Dim bDataLoaded As Boolean
                Dim nExpected As Integer = CType(oWorld.SymbolAnalysis(n), IAnalyze).CurrentSignal(oTransform.Periodicity, oTransform.Compression)
                oWorld.SymbolAnalysis(n).Geometry.GetGeometryData(nHeight, nTrailHeight, nSignal, nSignalColor, nRadius, nBodyColor, nRoofColor, bDataLoaded)

                Dim nSide As Integer = VTProcess70.CTransform.SignalSide(nExpected) + 1
                Dim nNearest As Integer = 0
                For j As Integer = 1 To anSideColors.Length - 1
                    If ColorDistance(alColors(nSignalColor), anSideColors(j)) < ColorDistance(alColors(nSignalColor), anSideColors(nNearest)) Then nNearest = j
                Next j
                Dim bFailed As Boolean = nSignal <> nExpected OrElse nNearest <> nSide
                If bFailed Then nFailed += 1
                sResult &= vbCrLf & TL("%1: %2 (signal %3), colour %4 (%5)%6", oWorld.SymbolData(n).Symbol, asSides(nSide), nExpected, Hex(alColors(nSignalColor)), asSides(nNearest), If(bFailed, " " & TL("- wrong"), String.Empty))
            Next n
            ReportTest(TL("Transforms"), TL("%1 symbols coloured by signal in %2, %3 wrong", If(oWorld Is Nothing, 0, oWorld.NumSymbols), CPeriod.GetDescription(oTransform.Periodicity, oTransform.Compression, CPeriod.enuCPeriodDescription.enuRegular), nFailed) & sResult)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' The sum of the differences of two colours' four bytes.
    ''' </summary>
    Private Shared Function ColorDistance(ByVal lColor1 As Integer, ByVal lColor2 As Integer) As Integer
        Dim nDistance As Integer

        For nShift As Integer = 0 To 24 Step 8
            nDistance += Math.Abs(((lColor1 >> nShift) And &HFF) - ((lColor2 >> nShift) And &HFF))
        Next nShift
        Return nDistance
    End Function

    ''' <summary>
    ''' Test > Sizing: moves and sizes the main window through IVTMDIMainUI (its child area must
    ''' follow), then narrows, widens and moves a chart window of the test data set (the bars shown
    ''' and the scale must follow its width); the main window goes back where it was.
    ''' </summary>
    Public Sub mnuTestSizingClick() Implements IVTMDIMain.mnuTestSizingClick
        Const MOVE_BY As Integer = 20
        Const SHRINK_BY As Integer = 100
        Dim sNativeInfo As String = String.Empty
        Dim frm As frmChart = Nothing
        Try
            Dim colFailed As New Generic.List(Of String)
            Dim sResult As String = String.Empty

            If Not moMainUI Is Nothing Then
                Dim oForm As Form = CType(moMainUI, Form)
                Dim nState As Integer = moMainUI.WindowState
                moMainUI.WindowState = FormWindowState.Normal
                Dim tBounds As System.Drawing.Rectangle = oForm.Bounds
                Dim fScaleWidth As Single = moMainUI.ScaleWidth
                Dim fScaleHeight As Single = moMainUI.ScaleHeight

                moMainUI.Move(tBounds.X + MOVE_BY, tBounds.Y + MOVE_BY)
                If oForm.Location <> New System.Drawing.Point(tBounds.X + MOVE_BY, tBounds.Y + MOVE_BY) Then colFailed.Add(TL("main window position"))
                moMainUI.Size(tBounds.Width - SHRINK_BY, tBounds.Height - SHRINK_BY)
                If oForm.Size <> New System.Drawing.Size(tBounds.Width - SHRINK_BY, tBounds.Height - SHRINK_BY) Then colFailed.Add(TL("main window size"))
                If moMainUI.ScaleWidth >= fScaleWidth OrElse moMainUI.ScaleHeight >= fScaleHeight Then colFailed.Add(TL("main window scale"))
                sResult = TL("Main window moved by %1 and shrunk by %2: scale %3 x %4 to %5 x %6", MOVE_BY, SHRINK_BY, fScaleWidth, fScaleHeight, moMainUI.ScaleWidth, moMainUI.ScaleHeight)
                moMainUI.Move(tBounds.X, tBounds.Y)
                moMainUI.Size(tBounds.Width, tBounds.Height)
                moMainUI.WindowState = nState
            End If

            WriteTestData(enuPeriodicity.enuPeriodDaily, 1)
            frm = OpenTestChart(TEST_SYMBOL)
            frm.WindowState = FormWindowState.Normal
            Dim oChart As INSChart = frm.Chart
            Dim nWide As Integer = oChart.NumRec
            frm.Width \= 2
            Dim nNarrow As Integer = oChart.NumRec
            If nNarrow >= nWide OrElse Not ScaleFollows(frm.Chart) Then colFailed.Add(TL("chart narrowed"))
            frm.Width *= 2
            Dim nWidened As Integer = oChart.NumRec
            If nWidened <= nNarrow OrElse Not ScaleFollows(frm.Chart) Then colFailed.Add(TL("chart widened"))
            frm.Location = New System.Drawing.Point(frm.Left + MOVE_BY, frm.Top + MOVE_BY)
            If oChart.NumRec <> nWidened Then colFailed.Add(TL("chart moved"))
            sResult &= vbCrLf & TL("Chart window of %1: %2 bars shown, %3 at half its width, %4 widened again", TEST_SYMBOL, nWide, nNarrow, nWidened)

            ReportTest(TL("Sizing"), If(colFailed.Count = 0, TL("All followed"), TL("Did not follow: %1", String.Join(", ", colFailed.ToArray))) & vbCrLf & sResult.Trim)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        Finally
            If Not frm Is Nothing Then frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Test > Page Up/Down: pages a chart window of the test data set back to its first bar with
    ''' Page Up and forward again with Page Down; on every page the chart must show as many bars
    ''' as at first and its scale must follow them, and the last page must end at the last bar.
    ''' </summary>
    Public Sub mnuTestPageUpDownClick() Implements IVTMDIMain.mnuTestPageUpDownClick
        Dim sNativeInfo As String = String.Empty
        Dim frm As frmChart = Nothing
        Try
            WriteTestData(enuPeriodicity.enuPeriodDaily, 1)
            frm = OpenTestChart(TEST_SYMBOL)
            Dim oChart As INSChart = frm.Chart
            Dim oDP As IOTDP = oChart.DP
            Dim nShown As Integer = oChart.NumRec
            Dim dLast As Date = oChart.RightDate
            Dim nPages, nFailed As Integer
            Dim dFirst As Date

            Do While oDP.FindRecordByDate(oChart.RightDate) - oChart.NumRec + 1 > 0 AndAlso nPages < oDP.NumRec
                frm.Chart.KeyDown(Keys.PageUp, 0)
                nPages += 1
                If oChart.NumRec <> nShown OrElse Not ScaleFollows(frm.Chart) Then nFailed += 1
            Loop
            dFirst = oDP.Date(oDP.FindRecordByDate(oChart.RightDate) - oChart.NumRec + 1)
            For j As Integer = 1 To nPages
                frm.Chart.KeyDown(Keys.PageDown, 0)
                If oChart.NumRec <> nShown OrElse Not ScaleFollows(frm.Chart) Then nFailed += 1
            Next j
            frm.Redraw()

            ReportTest(TL("Page Up/Down"), TL("%1 of %2 bars shown; %3 pages back to %4 and forward to %5 (last bar %6); %7 pages where the bars or the scale did not follow", nShown, oDP.NumRec, nPages, dFirst.ToShortDateString, oChart.RightDate.ToShortDateString, dLast.ToShortDateString, nFailed + If(oChart.RightDate = dLast, 0, 1)))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        Finally
            If Not frm Is Nothing Then frm.Close()
        End Try
    End Sub

End Class
