Imports System.IO
Imports VTBase70
Imports VTCore70
Imports VTDChannelSystem70
Imports VTIndi70
Imports VTPatternSystemsTwo70
Imports VTVotingEngine70
Imports Xunit

Public Class SystemTests

    ''' <summary>
    ''' The signals sink of the tests: keeps each signal added as its signal and record.
    ''' </summary>
    Private Class CTestSignals
        Inherits CSignalsBase

        Public ReadOnly colSignals As New List(Of Tuple(Of enuSignals, Integer))

        Public Overrides Property AcceptableSignals() As enumAcceptableSignals

        Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer)
            colSignals.Add(Tuple.Create(nSignal, nRec))
        End Sub

        Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
            AddSignal(nSignal, nRec)
        End Sub

        Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer)
            AddSignal(nSignal, nRec)
        End Sub

        Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
            AddSignal(nSignal, nRec)
        End Sub

        Public Overrides Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
            AddSignal(nSignal, nRec)
        End Sub

        Public Overrides Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
            Return False
        End Function

        Public Overrides Sub Reset()
            colSignals.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' Daily bars from 2024-01-01 with the given closes, each bar fHalfRange above and below its
    ''' close.
    ''' </summary>
    Private Shared Function BarsDP(ByVal afClose As List(Of Single), ByVal fHalfRange As Single) As CDP
        Dim oDP As New CDP

        oDP.Initialize("TEST", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
        For j As Integer = 0 To afClose.Count - 1
            oDP.AddBar(#1/1/2024#.AddDays(j), j, afClose(j), afClose(j) + fHalfRange, afClose(j) - fHalfRange, afClose(j), 1000, 0, False)
        Next j
        Return oDP
    End Function

    Private Shared Sub SetParameters(ByVal oSystem As CSystemBase, ByVal ParamArray afValues() As Single)
        oSystem.NumParameters = afValues.Length
        For j As Integer = 0 To afValues.Length - 1
            oSystem.ParameterValue(j) = afValues(j)
        Next j
    End Sub

    <Fact>
    Public Sub DonchianSystemCancelsOnTheBarsThatLeaveTheChannelEdges()
        Dim oSystem As New CSystemDCC
        Dim oSignals As New CTestSignals
        ' Falling closes make a new 5-bar low each bar, then bar 6 turns up: its low 16 stays
        ' above the channel low 14 and it closes at 18, above 14 + (19 - 14) / 4. Bar 1 is the
        ' first below the channel high of bar 0 (21) and closes at 19, below 21 - (21 - 18) / 4.
        Dim oDP As CDP = BarsDP(New List(Of Single) From {20, 19, 18, 17, 16, 15, 18}, 1)

        SetParameters(oSystem, 5, 4)
        oSystem.CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, New CIndicatorLib)

        Assert.Equal({Tuple.Create(enuSignals.enuSignalsCancelShort, 1), Tuple.Create(enuSignals.enuSignalsCancelLong, 6)}, oSignals.colSignals)
    End Sub

    <Fact>
    Public Sub DonchianSystemPlotsItsSignalsOverEveryRecord()
        Dim oSystem As New CSystemDCC
        Dim oSignals As New CTestSignals
        Dim oPlot As New CSystemPlotBase
        Dim oDP As CDP = BarsDP(New List(Of Single) From {20, 19, 18, 17, 16, 15, 18}, 1)

        SetParameters(oSystem, 5, 4)
        oSystem.CreatePlot(oDP, oSignals, New CIndicatorLib, oPlot)

        Assert.Equal("PlotFullSignals", Assert.Single(oPlot.PlotItems).sMember)
        Assert.Same(oSignals, oPlot.PlotItems(0).oSignals)
        Assert.Equal(2, oSignals.colSignals.Count)
    End Sub

    <Fact>
    Public Sub DoubleBottomSystemGoesLongWhenTheSecondEqualLowIsConfirmed()
        Dim oSystem As New CSystemPATDM
        Dim oSignals As New CTestSignals
        Dim afClose As New List(Of Single) From {100, 100, 100, 100}

        ' Legs of 2 a bar through the turning points: lows 80 and 90, highs 110, 124 and 140
        ' between, and two equal lows of 100 (bars 67 and 107) before the last rise. The
        ' sense-1.5 run confirms the second low of 100 at bar 109.
        For Each fTurn As Single In {80, 110, 90, 124, 100, 140, 100, 116}
            Dim fStep As Single = If(fTurn > afClose(afClose.Count - 1), 2, -2)
            Do Until afClose(afClose.Count - 1) = fTurn
                afClose.Add(afClose(afClose.Count - 1) + fStep)
            Loop
        Next
        Dim oDP As CDP = BarsDP(afClose, 0.5)

        ' Pattern selection 1 (double bottoms at sense 1.5), width sense 66 (2 ATRs), center
        ' symmetry 100, anchor 0, pivot width 0, 3 ATR periods, no peak cross.
        SetParameters(oSystem, 1, 66, 100, 0, 0, 3, 0)
        oSystem.CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, New CIndicatorLib)

        Assert.Equal({Tuple.Create(enuSignals.enuSignalsLong, 109)}, oSignals.colSignals)
    End Sub

    <Fact>
    Public Sub CoreStartRegistersThePluginsInTheProgramFolder()
        Dim sAppPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))

        Directory.CreateDirectory(sAppPath)
        For Each oType As Type In {GetType(CSystemDCC), GetType(CSystemPATDM), GetType(VallaZa.CMeasureTrend)}
            File.Copy(oType.Assembly.Location, Path.Combine(sAppPath, Path.GetFileName(oType.Assembly.Location)))
        Next
        Call New CCoreLib().PreInit(sAppPath, String.Empty)

        Assert.Equal({"VTDChannelSystem70.CSystemDCC", "VTPatternSystemsTwo70.CSystemPATDM", "VTPatternSystemsTwo70.CSystemPATHNS", "VTPatternSystemsTwo70.CSystemPATTBM"}, modSDK.gcolAllSystemObjects.Keys)
        Assert.Equal("CPS", modSDK.gcolAllSystemObjects("VTPatternSystemsTwo70.CSystemPATHNS").MenuCategory)
        Assert.IsAssignableFrom(Of VallaZa.CMeasureVelocity)(modSDK.gcolAllMeasurements("Velocity"))
    End Sub

End Class
