Imports System.IO
Imports VTCore70
Imports Xunit

Public Class TestingTests

    ''' <summary>
    ''' A folder standing where Test > Profiles writes its test profile makes that item log an
    ''' error: the smoke test runs on to the end, fails, names the item and reports it with the
    ''' run time.
    ''' </summary>
    <Fact>
    Public Sub SmokeTestReportsTheItemThatLogsAnError()
        Dim bPassed As Boolean = True
        Dim sDiagnosticMsg As String = Nothing
        Dim fTotalRunTime As Single

        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore)
                                                          Directory.CreateDirectory(CProfile.PathOf("Test Profiles"))
                                                          bPassed = oCore.RunSmokeTest(sDiagnosticMsg, fTotalRunTime)
                                                      End Sub)

        Assert.False(bPassed)
        Assert.Contains("mnuTestProfilesClick: logged an error", sDiagnosticMsg)
        Assert.DoesNotContain("mnuTestTBOsClick", sDiagnosticMsg)
        Assert.True(fTotalRunTime > 0)
        Assert.Matches("Smoke: 16 items run, [1-9]\d* failed, total run time \d+\.\d s", sLog)
        ' The items after the one that failed ran too.
        Assert.Contains("TBOs: 200 bars from", sLog)
    End Sub

    ''' <summary>
    ''' All Short Run also runs the Error Handling items, each of which passes by logging its error.
    ''' </summary>
    <Fact>
    Public Sub AllShortRunPassesTheErrorHandlingItemsThatLogTheirErrors()
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore) oCore.mnuTestAllShortRunClick())

        Assert.Matches("All Short Run: 32 items run, \d+ failed, total run time", sLog)
        Assert.Contains("Error -2: Testing error handling", sLog)
        Assert.DoesNotMatch("mnuTestErrorHandling\w+: (logged|raised)", sLog)
    End Sub

End Class
