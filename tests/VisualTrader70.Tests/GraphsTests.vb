Imports System.IO
Imports VTBase70
Imports VTCore70
Imports VTGraphs70
Imports VTUtility70
Imports Xunit

''' <summary>
''' Drawing-setting records must survive WriteToBinary followed by LoadFromBinary, and an older
''' trendline record must convert. The core's graph test menus must write their results to the log
''' file.
''' </summary>
Public Class GraphsTests

    <Fact>
    Public Sub TrendlineSettingsComeBackAfterSaveAndLoad()
        ' Two separate objects, so a value can only match after it has passed through the byte
        ' array.
        Dim oSaved As New CDrawSettingsTrendline
        Dim oLoaded As New CDrawSettingsTrendline

        ' Every field gets a value other than its default, so a field that the record drops or
        ' puts out of order shows up as a mismatch.
        oSaved.GraphType = enuGraphType.enuGraphTypeGannLine4
        oSaved.dX1 = New Date(2021, 3, 2, 10, 30, 0)
        oSaved.dX2 = New Date(2021, 4, 6)
        oSaved.fY1 = 101.25!
        oSaved.fY2 = 99.5!
        oSaved.lLineStyle = enuLineStyle.enuLineStyleDash
        oSaved.lLineWidth = 2
        oSaved.lColor = &H123456
        oSaved.nRealLine = 1
        oSaved.nChartZone = 3
        oSaved.lTag = 42
        oSaved.bAlert = True
        oSaved.nPeriod = enuPeriodicity.enuPeriodMinutes
        oSaved.bEnabled = True
        oSaved.nCompression = 15
        oSaved.sTemplate = "Swing"

        Assert.True(oLoaded.LoadFromBinary(oSaved.WriteToBinary()))
        Assert.Equal(enuGraphType.enuGraphTypeGannLine4, oLoaded.GraphType)
        Assert.Equal(New Date(2021, 3, 2, 10, 30, 0), oLoaded.dX1)
        Assert.Equal(New Date(2021, 4, 6), oLoaded.dX2)
        Assert.Equal(101.25!, oLoaded.fY1)
        Assert.Equal(99.5!, oLoaded.fY2)
        Assert.Equal(enuLineStyle.enuLineStyleDash, CType(oLoaded.lLineStyle, enuLineStyle))
        Assert.Equal(2, oLoaded.lLineWidth)
        Assert.Equal(&H123456, oLoaded.lColor)
        Assert.Equal(CByte(1), oLoaded.nRealLine)
        Assert.Equal(CByte(3), oLoaded.nChartZone)
        Assert.Equal(42, oLoaded.lTag)
        Assert.True(oLoaded.bAlert)
        Assert.Equal(enuPeriodicity.enuPeriodMinutes, oLoaded.nPeriod)
        Assert.True(oLoaded.bEnabled)
        Assert.Equal(15S, oLoaded.nCompression)
        Assert.Equal("Swing", oLoaded.sTemplate)
    End Sub

    <Fact>
    Public Sub StrategyFinderCurveSettingsComeBackWithEveryStrategy()
        Dim oSaved As New CDrawSettingsStrategyFinderCurve
        Dim oLoaded As New CDrawSettingsStrategyFinderCurve

        oSaved.nPeriodicity = enuPeriodicity.enuPeriodMinutes
        oSaved.nCompression = 5
        oSaved.nChartZone = enuPCDChartZone.enuChartZoneVolumePlot
        ' Only strategy 19 gets its colour, width and style set. The check on strategy 0 below
        ' shows that entries left at their defaults come back unchanged too.
        oSaved(19) = &H123456
        oSaved.LineWidth(19) = 3
        oSaved.LineStyle(19) = enuLineStyle.enuLineStyleDot

        Assert.True(oLoaded.LoadFromBinary(oSaved.WriteToBinary()))
        Assert.Equal(enuPeriodicity.enuPeriodMinutes, oLoaded.nPeriodicity)
        Assert.Equal(5S, oLoaded.nCompression)
        Assert.Equal(enuPCDChartZone.enuChartZoneVolumePlot, oLoaded.nChartZone)
        Assert.Equal(oSaved(0), oLoaded(0))
        Assert.Equal(&H123456, oLoaded(19))
        Assert.Equal(3S, oLoaded.LineWidth(19))
        Assert.Equal(enuLineStyle.enuLineStyleDot, oLoaded.LineStyle(19))
    End Sub

    <Fact>
    Public Sub RegressionChannelRecordDeclaresTheBytesItHolds()
        Dim oSaved As New CDrawSettingsRegressionChannel
        Dim oLoaded As New CDrawSettingsRegressionChannel

        oSaved.lTag = 42
        oSaved.bExtendRight = True
        Dim abyData() As Byte = oSaved.WriteToBinary()

        ' The record starts with an Int32 that must equal the record's full length in bytes.
        Assert.Equal(abyData.Length, BitConverter.ToInt32(abyData, 0))
        Assert.True(oLoaded.LoadFromBinary(abyData))
        Assert.Equal(42, oLoaded.lTag)
        Assert.True(oLoaded.bExtendRight)
    End Sub

    <Fact>
    Public Sub Version2TrendlineConvertsToTheCurrentVersionWithoutTemplate()
        Dim oCurrent As New CDrawSettingsTrendline
        Dim oLoaded As New CDrawSettingsTrendline

        oCurrent.lTag = 42
        oCurrent.nCompression = 15
        ' A version 2 record is the current one without the template's length byte at its end.
        Dim abyCurrent() As Byte = oCurrent.WriteToBinary()
        ' The upper bound is Length - 2, so the array is one byte shorter than the current record:
        ' for a 100-byte record it has 99 bytes and the last byte is left out.
        Dim abyOld(abyCurrent.Length - 2) As Byte
        Array.Copy(abyCurrent, abyOld, abyOld.Length)
        ' The leading Int32 is rewritten to the shortened length, or the header would no longer
        ' match the bytes it heads.
        BitConverter.GetBytes(abyOld.Length).CopyTo(abyOld, 0)
        ' The Short at offset 5 is set to the length less 5, the count of bytes from offset 5 on:
        ' for 99 bytes it is 94.
        BitConverter.GetBytes(CShort(abyOld.Length - 5)).CopyTo(abyOld, 5)
        ' Sets the version Short at offset 7 to 2.
        BitConverter.GetBytes(2S).CopyTo(abyOld, 7)
        ' The template is set in advance, so the assert below proves that loading clears it and
        ' does not keep the old value.
        oLoaded.sTemplate = "Swing"

        Assert.True(oLoaded.LoadFromBinary(abyOld))
        Assert.Equal(42, oLoaded.lTag)
        Assert.Equal(15S, oLoaded.nCompression)
        Assert.Equal(String.Empty, oLoaded.sTemplate)
        ' Written again, the loaded record carries version 3 at offset 7, so the conversion yields
        ' the current layout.
        Assert.Equal(3S, BitConverter.ToInt16(oLoaded.WriteToBinary(), 7))
    End Sub

    <Fact>
    Public Sub GraphsErrorHandlingTestFromTheCoreLogsMinusOneSolvedAndMinusTwoUnsolved()
        ' A fresh application path; PreInit places the log file there, where the asserts below
        ' read it.
        Dim sAppPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim oCore As New CCoreLib

        Directory.CreateDirectory(sAppPath)
        oCore.PreInit(sAppPath, String.Empty)
        modUtilityMain.gbAutoTesting = True
        oCore.mnuTestErrorHandlingGraphsSolvedClick()
        oCore.mnuTestErrorHandlingGraphsUnsolvedClick()

        Dim sLog As String = File.ReadAllText(Path.Combine(sAppPath, "VisualTrader.log"))
        ' Both test errors must appear, -1 from the solved case and -2 from the unsolved one,
        ' along with the graphs method that raised them.
        Assert.Contains("Error -1: Testing error handling", sLog)
        Assert.Contains("Error -2: Testing error handling", sLog)
        Assert.Contains("COTGraphsLib.TestErrorHandling", sLog)
    End Sub

    <Fact>
    Public Sub GraphicalObjectsTestFindsEveryDrawingToolComingBackEqual()
        Dim sAppPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim oCore As New CCoreLib

        Directory.CreateDirectory(sAppPath)
        oCore.PreInit(sAppPath, String.Empty)
        modUtilityMain.gbAutoTesting = True
        oCore.mnuTestGraphicalObjectsClick()

        Dim sLog As String = File.ReadAllText(Path.Combine(sAppPath, "VisualTrader.log"))
        ' The whole line is matched, count included, so adding or removing a drawing tool changes
        ' the text this test expects.
        Assert.Contains("Graphical objects: 22 drawing tools saved and reloaded, 0 did not come back equal", sLog)
    End Sub

    ''' <summary>
    ''' The option finder's target: added through the core to the open chart of its symbol (to no
    ''' chart of another), set to a bar's date and a price, it gives that bar's TBO and the price,
    ''' and is drawn once selected.
    ''' </summary>
    <Fact>
    Public Sub TargetAddedThroughTheCoreToTheOpenChartGivesItsBarAndPrice()
        ' The target is created outside the lambda, so its state can still be checked after
        ' RunThroughCore returns.
        Dim oTarget As IOTGraph = New CDrawTarget
        Dim bOther, bAdded, bSelected As Boolean
        Dim aoPoints() As PointF = Nothing
        Dim lTBO As Integer

        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                Dim oUtility As IOTUtility = oCore
                ' The charting test opens a chart; the last open frmChart supplies the data whose
                ' keys the target is added under.
                oCore.mnuTestChartingClick()
                Dim oChartDP As IOTDP = CType(Application.OpenForms.OfType(Of frmChart).Last.Chart, INSChart).DP
                With oChartDP
                    ' The chart's keys with the symbol "OTHER" match no open chart, so this add
                    ' must fail; the next add, with the chart's own symbol, must succeed.
                    bOther = oUtility.AddGraph("OTHER", .Country, .Exchange, .SymbolType, .Periodicity, .Compression, oTarget)
                    bAdded = oUtility.AddGraph(.Symbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression, oTarget)
                End With
                ' After a successful add, the target's DataObject holds the chart's bars, so TBO
                ' and Date below describe the same bar.
                Dim oDP As IOTDP = oTarget.DataObject
                ' Index NumRec - 5 is the fifth bar from the end: with 100 bars it is index 95.
                lTBO = oDP.TBO(oDP.NumRec - 5)
                oTarget.SetProperties(enuGraphProp.enuGraphPropChartZone, enuPCDChartZone.enuChartZonePricePlot)
                oTarget.SetProperties(enuTrendlineProp.enuLinePropDate1, oDP.Date(oDP.NumRec - 5))
                oTarget.SetProperties(enuTrendlineProp.enuLinePropPrice1, 123.5!)
                oTarget.SetProperties(-9991S, True)
                ' Read back, the points must be a single PointF with the bar's TBO as X and the
                ' set price as Y.
                aoPoints = CType(oTarget.GetProperties(enuGraphProp.enuGraphPoints), PointF())
                bSelected = oUtility.SelectGraph(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression, oTarget)
            End Sub)

        Assert.False(bOther)
        Assert.True(bAdded)
        Assert.Equal({New PointF(lTBO, 123.5!)}, aoPoints)
        Assert.True(bSelected)
        Assert.True(oTarget.Selected)
        ' After these steps the target must be selected and must not be marked Dirty.
        Assert.False(oTarget.Dirty)
        Assert.DoesNotContain("Error", sLog)
    End Sub

End Class
