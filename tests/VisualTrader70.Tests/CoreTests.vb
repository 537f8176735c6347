Imports System.IO
Imports VTCore70
Imports VTUtility70
Imports Xunit

' The program's globals (error log, settings, trade periods) are shared, so tests run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CoreTests

    <Fact>
    Public Sub TestTBOsRoundTripsEveryBarThroughTheCore()
        Dim sAppPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim oCore As New CCoreLib

        Directory.CreateDirectory(sAppPath)
        oCore.PreInit(sAppPath, String.Empty)
        modUtilityMain.gbAutoTesting = True
        oCore.mnuTestTBOsClick()

        Dim sLog As String = File.ReadAllText(Path.Combine(sAppPath, "VisualTrader.log"))
        Assert.Contains("TBOs: 200 bars from", sLog)
        Assert.Contains(", 0 mismatches", sLog)
    End Sub

End Class
