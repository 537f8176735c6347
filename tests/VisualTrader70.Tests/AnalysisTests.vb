Imports VTBase70
Imports VTUtility70
Imports VTVotingEngine70
Imports Xunit

Public Class AnalysisTests

    ''' <summary>
    ''' A strategy of the double top and bottom system on the test data set, analysed through the
    ''' symbol's analysis: its current signal is the position the system's own signals hold on the
    ''' last bar (long on data set 1); the symbol's geometry takes it only with the geometry server
    ''' on.
    ''' </summary>
    <Fact>
    Public Sub AnalysisGivesTheStrategysPositionOnTheLastBar()
        Dim nSignal As Integer
        Dim nExpected As Integer
        Dim nGeometryOff, nGeometryOn As Integer

        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                Dim oDP As New CDP
                oDP.Initialize("VOTE", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
                Call New VTCore70.CTesting().CreateDataSet(1, oDP, 300, enuPeriodicity.enuPeriodDaily, 1, False)
                goGlobals.goLoadSave.SaveData("VOTE", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, "VOTE", String.Empty, enuProfileMode.enuRT, enuPeriodicity.enuPeriodDaily, 1, False, oDP.NumRec, oDP.ArrDate, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, oDP.ArrOpenInt, 0)

                ' Double bottoms and tops at pivot sense 1.5, as SystemTests sets them.
                Dim oSystem As New VTPatternSystemsTwo70.CSystemPATDM
                Dim afParameters() As Single = {1, 66, 100, 0, 0, 3, 0}
                oSystem.NumParameters = afParameters.Length
                For j As Integer = 0 To afParameters.Length - 1
                    oSystem.ParameterValue(j) = afParameters(j)
                Next j
                Dim oPeriod As New CPeriod
                oPeriod.Initialize(enuPeriodicity.enuPeriodDaily, 1)
                VTProcess70.goVote.AddStrategy("Double Tops", {oSystem}, oPeriod)
                ' The form the program's start hands notifications to.
                VTProcess70.gfrmThreadSynch = New Windows.Forms.Form
                VTProcess70.goAnalyzeServer.Analyze = True
                VTProcess70.goAnalyzeServer.AnalyzeSignals = True

                Dim oRTData As VTProcess70.CRTData = VTProcess70.goDataServer.GetReference("VOTE", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, Nothing)
                oRTData.AddPCToLoad(enuPeriodicity.enuPeriodDaily, 1, 300)
                oRTData.LoadData(String.Empty, 0)
                Dim oAnalyze As VTProcess70.CAnalyze = VTProcess70.goAnalyzeServer.GetReference("VOTE", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, Nothing)
                oAnalyze.GetDataObject(String.Empty)
                Dim tSettings As New TypeAnalyzeSettings
                goGlobals.GeometryServer = False
                oAnalyze.Analyze(enuPeriodicity.enuPeriodDaily, 1, tSettings, String.Empty)
                nSignal = CType(oAnalyze, IAnalyze).CurrentSignal(enuPeriodicity.enuPeriodDaily, 1)
                ' The geometry follows the signal only while the geometry server is on.
                nGeometryOff = oAnalyze.Geometry.Signal
                goGlobals.GeometryServer = True
                oAnalyze.Revote()
                oAnalyze.Analyze(enuPeriodicity.enuPeriodDaily, 1, tSettings, String.Empty)
                nGeometryOn = oAnalyze.Geometry.Signal

                Dim oLoaded As CDP = CType(oRTData.DP(enuPeriodicity.enuPeriodDaily, 1), CDP)
                Dim oSignals As New CSignals
                oSystem.CreateSignals(0, oLoaded.NumRec - 1, oLoaded, oSignals, VTProcess70.goIndiLib)
                nExpected = oSignals.Positions(oLoaded.NumRec)(oLoaded.NumRec - 1)
            End Sub)

        Assert.DoesNotContain("Error", sLog)
        Assert.Equal(enuSignals.enuSignalsLong, CType(nExpected, enuSignals))
        Assert.Equal(nExpected, nSignal)
        Assert.Equal(0, nGeometryOff)
        Assert.NotEqual(0, nGeometryOn)
    End Sub

    ''' <summary>
    ''' On each record the position most tracks hold wins; a tie is flat.
    ''' </summary>
    <Fact>
    Public Sub VoteTakesTheMajorityAndATieIsFlat()
        Dim oSignals As New CVotingSignals("Test")
        Dim anSig() As Integer = Nothing
        Dim anRec() As Integer = Nothing
        Dim anLong() As Short = Nothing
        Dim anShort() As Short = Nothing

        ' Record 0: long, long, short; record 1: long, short, flat.
        oSignals.AddSystem(enuPeriodicity.enuPeriodDaily, 1, "A", True, False, 0, 1, {enuSignals.enuSignalsLong}, {0})
        oSignals.AddSystem(enuPeriodicity.enuPeriodDaily, 1, "B", True, False, 0, 2, {enuSignals.enuSignalsLong, enuSignals.enuSignalsShort}, {0, 1})
        oSignals.AddSystem(enuPeriodicity.enuPeriodDaily, 1, "C", True, False, 0, 2, {enuSignals.enuSignalsShort, enuSignals.enuSignalsNone}, {0, 1})
        oSignals.Vote(enuPeriodicity.enuPeriodDaily, 1, 2)
        oSignals.VotedSignals(enuPeriodicity.enuPeriodDaily, 1, anSig, anRec, anLong, anShort)

        Assert.Equal({CInt(enuSignals.enuSignalsLong), CInt(enuSignals.enuSignalsNone)}, anSig)
    End Sub

    ''' <summary>
    ''' While the queue is paused (as the genetic-algorithm run pauses it) an analysis asked for
    ''' waits and votes only when the queue resumes.
    ''' </summary>
    <Fact>
    Public Sub APausedQueueRunsTheAnalysisAskedForWhenResumed()
        Dim nPaused, nResumed As Integer

        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                Dim nVotes As Integer
                Dim oDP As New CDP
                oDP.Initialize("VOTE", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
                Call New VTCore70.CTesting().CreateDataSet(1, oDP, 300, enuPeriodicity.enuPeriodDaily, 1, False)
                goGlobals.goLoadSave.SaveData("VOTE", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, "VOTE", String.Empty, enuProfileMode.enuRT, enuPeriodicity.enuPeriodDaily, 1, False, oDP.NumRec, oDP.ArrDate, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, oDP.ArrOpenInt, 0)
                oCore.mnuFileNewClick("Queue")
                AddHandler VTProcess70.goAnalyzeServer.Voted, Sub(oAnalysis, nPeriodicity, nCompression) nVotes += 1

                Dim oAnalyze As VTProcess70.CAnalyze = CType(goWorld, VTCore70.CWorld).SymbolAnalysis(0)
                oAnalyze.Revote()
                CType(oCore, IOTProcessStatus).PauseQueue(True)
                CType(oCore, IOTProcessCallback).QueueAnalysis(oAnalyze, enuPeriodicity.enuPeriodDaily, 1)
                nPaused = nVotes
                CType(oCore, IOTProcessStatus).PauseQueue(False)
                nResumed = nVotes
            End Sub)

        Assert.DoesNotContain("Error", sLog)
        Assert.Equal(0, nPaused)
        Assert.Equal(1, nResumed)
    End Sub

End Class
