Imports System.IO
Imports VTCore70
Imports VTUtility70
Imports Xunit

' The program's globals (error log, settings, trade periods) are shared, so tests run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CoreTests

    ''' <summary>
    ''' Starts the core in a new program folder, runs aMember and returns the log (empty when
    ''' nothing was logged).
    ''' </summary>
    Friend Shared Function RunThroughCore(ByVal aMember As Action(Of CCoreLib)) As String
        Dim sAppPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim oCore As New CCoreLib

        Directory.CreateDirectory(sAppPath)
        oCore.PreInit(sAppPath, String.Empty)
        modUtilityMain.gbAutoTesting = True
        aMember(oCore)
        Dim sLog As String = Path.Combine(sAppPath, "VisualTrader.log")
        Return If(File.Exists(sLog), File.ReadAllText(sLog), String.Empty)
    End Function

    <Fact>
    Public Sub TestTBOsRoundTripsEveryBarThroughTheCore()
        Dim sLog As String = RunThroughCore(Sub(oCore) oCore.mnuTestTBOsClick())

        Assert.Contains("TBOs: 200 bars from", sLog)
        Assert.Contains(", 0 mismatches", sLog)
    End Sub

    <Fact>
    Public Sub TestIndicatorsRunsTheLibraryAndThePlugins()
        Dim sLog As String = RunThroughCore(Sub(oCore) oCore.mnuTestIndicatorsClick())

        Assert.Contains("Indicators: 133 indicators over 300 bars, 0 failed or gave no data", sLog)
    End Sub

    <Fact>
    Public Sub TestDataFeedsLoadsTheStoreAndTakesTicksIntoTheFormingBar()
        Dim sLog As String = RunThroughCore(Sub(oCore)
                                                oCore.mnuTestDataFeedsClick()
                                                oCore.mnuToolsDisconnectClick()
                                            End Sub)
        Dim oTicks As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sLog, "Data feeds: (\d+) ticks received, last (\S+)")

        ' Both periodicities loaded the test data set from the store (a tick may open one more bar)
        ' and their forming bars took the last tick; a second Disconnect while not connected logs no
        ' error.
        Assert.True(CInt(oTicks.Groups(1).Value) >= 3, sLog)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(sLog, "20[01] bars loaded, forming bar [^\r\n]* closes at " & Text.RegularExpressions.Regex.Escape(oTicks.Groups(2).Value)).Count)
        Assert.DoesNotContain("Error", sLog)
    End Sub

End Class
