Imports System.IO
Imports FenreTec
Imports VTBase70
Imports VTUtility70
Imports Xunit

Public Class SymbolListTests

    ''' <summary>
    ''' Three symbols of the store with last daily volumes 500, 1500 and 2500, in two static lists
    ''' that share the second; the list of the symbols of both whose last volume is at least 1000
    ''' counts the shared symbol once, and its count is saved in the lists database.
    ''' </summary>
    <Fact>
    Public Sub FundamentalRuleCountsTheSymbolsOfTheStartLists()
        ' One new folder holds the CSV data store, the CDBCD data and the lists database, so the
        ' test does not see data from other runs.
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim asSymbols() As String = {"LOW", "MID", "HIGH"}
        Dim sErrors As String = String.Empty

        ' The shared globals are replaced before SaveData, so the bars go into this test's CSV
        ' folder.
        goGlobals = New CGlobals
        goGlobals.goLoadSave = New CLoadSaveCSV(Path.Combine(sFolder, "CSV"))
        For j As Integer = 0 To asSymbols.Length - 1
            ' Each symbol gets one bar dated today, and its volume is 500 + 1000 * j: LOW 500, MID
            ' 1500, HIGH 2500.
            goGlobals.goLoadSave.SaveData(asSymbols(j), "US", "NYSE", enuSymbolType.enuSymbolTypeStock, asSymbols(j), String.Empty, enuProfileMode.enuEOD, enuPeriodicity.enuPeriodDaily, 1, False, 1, _
                                          {Today}, {10.0!}, {11.0!}, {9.0!}, {10.0!}, {500.0! + 1000 * j}, {0.0!}, 0)
        Next j
        ' These are built after the bars are saved. Both use the same folder, and the lists
        ' database the count is read from belongs to goSymbolListManager.
        goDBCD = New CDBCD(sFolder)
        goSymbolListManager = New CSymbolListManager(sFolder)

        Dim oFirst As CSymbolList = goSymbolListManager.AddList(New CSymbolList("First"), enuListType.enuStaticSymbolList)
        Dim oSecond As CSymbolList = goSymbolListManager.AddList(New CSymbolList("Second"), enuListType.enuStaticSymbolList)
        oFirst.AddStaticSymbol("LOW")
        oFirst.AddStaticSymbol("MID")
        oSecond.AddStaticSymbol("MID")
        oSecond.AddStaticSymbol("HIGH")
        ' Saves each static list's symbols through the manager before the custom list uses them as
        ' start lists.
        goSymbolListManager.SaveStaticSymbols(oFirst)
        goSymbolListManager.SaveStaticSymbols(oSecond)

        Dim oList As CSymbolList = goSymbolListManager.AddList(New CSymbolList("Volume"), enuListType.enuCustomList)
        ' A lower-only range of 1000 on LastVolume drops LOW (500) and keeps MID (1500) and HIGH
        ' (2500).
        Dim oRule As New CCriteriaRule With {.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly, .FieldShortName = "LastVolume", .LowerValue = "1000"}
        ' If the rule does not parse, sErrors becomes the assertion's message.
        Assert.True(goFundamentalScans.ParseScript(oRule, sErrors), sErrors)
        oList.CriteriaRules.Add(oRule)
        ' The start lists together hold LOW, MID, MID and HIGH. MID must be counted once, so the
        ' expected count is 2, not 3.
        oList.AddStartList(oFirst)
        oList.AddStartList(oSecond)

        Assert.True(oList.Evaluate())
        Assert.Equal(2, oFirst.Count)
        Assert.Equal(2, oSecond.Count)
        Assert.Equal(2, oList.Count)
        ' Reads the TotalCount saved in the Lists table for this list's ID, so the count must be
        ' stored as well as held in memory.
        Assert.Equal(2, CInt(goSymbolListManager.DAOSystemLists.OpenRecordset("SELECT [TotalCount] FROM [Lists] WHERE [ListID] = " & oList.ListID).Fields(0).Value))
    End Sub

    <Fact>
    Public Sub TestEditListCountsThroughTheCore()
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore) oCore.mnuTestEditListClick())

        ' The log line must match exactly, including the one passing symbol out of one.
        Assert.Contains("Edit list: 1 of the 1 symbols of Edit list symbols pass [LastVolume] >= 1000", sLog)
        Assert.DoesNotContain("Error", sLog)
    End Sub

End Class
