Imports System.IO
Imports VTCore70
Imports VTUtility70
Imports Xunit

' The program's globals (error log, settings, trade periods) are shared, so tests run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CoreTests

    ''' <summary>
    ''' Starts the core in a new program folder, runs aMember and returns the log.
    ''' </summary>
    Friend Shared Function RunThroughCore(ByVal aMember As Action(Of CCoreLib)) As String
        Dim sAppPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim oCore As New CCoreLib

        Directory.CreateDirectory(sAppPath)
        oCore.PreInit(sAppPath, String.Empty)
        modUtilityMain.gbAutoTesting = True
        aMember(oCore)
        Return File.ReadAllText(Path.Combine(sAppPath, "VisualTrader.log"))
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

End Class
